Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs stubs/web/server.py for a test class and points the program's web requests at it, as
''' http_proxy does for the program.
''' </summary>
Public Class WebStandIn
    Implements IDisposable

    Private ReadOnly server As Process
    Public ReadOnly Proxy As WebProxy

    Public Sub New()
        ' Walks up parent folders from the test output folder until it reaches the one that holds
        ' stubs.
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root)
        End While
        ' FreePort binds port 0, reads the port the system chose, and releases it so the server
        ' can bind to it.
        Dim port As Integer = FreePort()
        server = Process.Start(New ProcessStartInfo("python3", """" & Path.Combine(root, "stubs", "web", "server.py") & """ " & port) With {.UseShellExecute = False})
        Proxy = New WebProxy("127.0.0.1", port)
        ' Waits up to five seconds, until the server accepts a connection, so tests do not send
        ' requests before it listens.
        UiTest.Pump(Function() Listening(port))
    End Sub

    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function Listening(ByVal port As Integer) As Boolean
        Try
            ' A successful connection is closed at once; only the fact that it was accepted
            ' matters.
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            ' A refused connection means the server is not listening yet, and Pump tries again
            ' after handling messages.
            Return False
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is killed when the class's tests are done, and the wait makes sure it has
        ' exited before the next class starts another one.
        server.Kill()
        server.WaitForExit()
    End Sub

End Class
