Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports AntiHacker

''' <summary>
''' Tests run one at a time and build their forms directly on the test thread, so each Click runs
''' the form's handler to completion before the next line, while steps queued with WhenShown are
''' taken from the base class's timer as windows appear.
''' </summary>
Public Class LicenceTests
    Inherits UiTest

    <Fact>
    Public Sub KeyWithoutServerShowsConnectionErrorWhoseRetryChecksAgain()
        Dim errors As New List(Of String)
        ' Steps are taken in queue order: the first connection error window clicks Retry, which
        ' makes the key form try the same key again and show a second error window, and the second
        ' step clicks Exit there; so exactly two error texts are expected.
        WhenShown(Of connectionError)(Sub(f)
                                          errors.Add(f.lblErrorType.Text)
                                          Click(f.cmdRetry)
                                      End Sub)
        WhenShown(Of connectionError)(Sub(f)
                                          errors.Add(f.lblErrorType.Text)
                                          Click(f.cmdExit)
                                      End Sub)
        ' The base constructor cleared the default proxy, so the request goes straight to the
        ' licence host by name and both attempts are expected to report a failed lookup.
        Dim form As New key()
        form.Show()
        form.txtKey.Text = "ABCD-1234"
        Click(form.cmdOK)
        Assert.Equal({"DNS Resolve Failed", "DNS Resolve Failed"}, errors)
        ' After Exit the key form is gone, the program stays in demo mode, and no key is written,
        ' so the stored value reads as an empty string.
        Assert.True(form.IsDisposed)
        Assert.True(myAPI.DemoMode)
        Assert.Equal("", myAppSettings.getValue("ProductKey"))
    End Sub

    <Fact>
    Public Sub AcceptedKeyIsStoredAndOpensMainWindowInFullMode()
        ' The test's own licence server, which accepts the key.
        Dim server As New TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim request As String = Nothing
        Dim answer As Threading.Tasks.Task = Threading.Tasks.Task.Run(
            Sub()
                ' Only one connection is accepted, so the key form must send a single request; the
                ' task ends after one reply.
                Using client As TcpClient = server.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    Dim reader As New StreamReader(stream)
                    request = reader.ReadLine()
                    ' Headers are skipped up to the blank line; a closed stream returns Nothing,
                    ' which VB also treats as equal to "", so the loop ends there too.
                    While reader.ReadLine() <> ""
                    End While
                    ' The Content-Length of 8 matches the eight ASCII bytes of the body that
                    ' follows the blank line.
                    Dim reply As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: 8" & vbCrLf & vbCrLf & "ACCEPTED")
                    stream.Write(reply, 0, reply.Length)
                End Using
            End Sub)
        ' Sending through a proxy puts the full absolute address in the request line, which is why
        ' the captured line compared below holds the whole address and not only a path.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", CType(server.LocalEndpoint, IPEndPoint).Port)
        Dim form As New key()
        form.Show()
        form.txtKey.Text = "ABCD-1234"
        Click(form.cmdOK)
        ' Stopping the listener only ends listening; the connection already accepted is handled by
        ' the task.
        server.Stop()
        Assert.Equal("GET http://www.vendor.example/activate.cgi?serial=ABCD-1234&hcode= HTTP/1.1", request)
        Dim main As frmMain = OpenForm(Of frmMain)()
        Assert.True(main.Visible)
        Assert.False(main.lnkKey.Visible)
        Assert.False(myAPI.DemoMode)
        ' A new store read from the same file shows that the key was written to disk, not only
        ' kept in memory.
        Assert.Equal("ABCD-1234", New AppSettings(settingsFile).getValue("ProductKey"))
    End Sub

    <Fact>
    Public Sub KeyLinkOpensKeyFormWhoseCancelGoesBack()
        Dim main As New frmMain()
        AppContext.SwitchTo(main, False)
        ' OnLinkClicked is raised with the label's first link, as a user's click on it does.
        Raise(main.lnkKey, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(main.lnkKey.Links(0)))
        Dim form As key = OpenForm(Of key)()
        ' While the key form is open the main window is hidden; Cancel disposes the key form and
        ' shows the main window again.
        Assert.False(main.Visible)
        Click(form.cmdCancel)
        Assert.True(form.IsDisposed)
        Assert.True(main.Visible)
    End Sub

    <Fact>
    Public Sub BadkeyChangeKeyOpensKeyFormInItsPlace()
        Dim refused As New badkey()
        AppContext.SwitchTo(refused, False)
        ' Change Key disposes the refused-key window and opens a visible key form in its place.
        Click(refused.cmdChange)
        Assert.True(refused.IsDisposed)
        Assert.True(OpenForm(Of key)().Visible)
    End Sub

End Class
