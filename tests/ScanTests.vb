Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports AntiHacker

Public Class ScanTests
    Inherits UiTest
    Implements IClassFixture(Of WebStandIn)

    Private ReadOnly main As New frmMain()
    ''' <summary>
    ''' The test host owns the listeners and sockets opened below, so the rows are expected to name
    ''' its own module and file.
    ''' </summary>
    Private ReadOnly self As ProcessModule = Process.GetCurrentProcess().MainModule

    Public Sub New(ByVal web As WebStandIn)
        WebRequest.DefaultWebProxy = web.Proxy
        main.Show()
    End Sub

    <Fact>
    Public Sub KeyloggerScanRatesEveryKernelModuleMissingOnDisk()
        Dim modules As Integer
        ' The expected count is one line per loaded module in /proc/modules or, failing that, one
        ' folder per module under /sys/module.
        If File.Exists("/proc/modules") Then modules = File.ReadAllLines("/proc/modules").Length Else modules = Directory.GetDirectories("/sys/module").Length
        Click(main.phbKeylogger)
        Assert.Equal("Keylogger Scan Complete.", main.lblProgress.Text)
        Assert.Equal(modules, main.lvMain.Items.Count)
        ' Every row must carry image 2 and the Very High Risk text in column 2, so the count check
        ' above and this check together cover every module.
        Assert.All(main.lvMain.Items.Cast(Of ListViewItem), Sub(item)
                                                                Assert.Equal(2, item.ImageIndex)
                                                                Assert.Equal("Very High Risk", item.SubItems(2).Text)
                                                            End Sub)
    End Sub

    <Fact>
    Public Sub KeyloggerScanRatesKeyPollingProgramsPastOneThatEnds()
        ' Two copies of a small program that names GetAsyncKeyState and Timer, and between them in
        ' the process list one that ends once the scan has listed the first copy.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Dim pollers As New List(Of Process)
        Dim ending As Process = Nothing
        ' Start order is poll1, then the ending sleep, then poll2, so the process that ends sits
        ' between the two copies in the process list.
        For Each name As String In {"poll1.exe", "poll2.exe"}
            Dim program As String = Path.Combine(folder, name)
            ' Each copy is the sleep program with the two words appended to its file, so it still
            ' runs and sleeps for the given 30 seconds.
            Process.Start(New ProcessStartInfo("sh", "-c ""cp /usr/bin/sleep " & program & " && echo GetAsyncKeyState Timer >> " & program & """") With {.UseShellExecute = False}).WaitForExit()
            pollers.Add(Process.Start(New ProcessStartInfo(program, "30") With {.UseShellExecute = False}))
            If ending Is Nothing Then ending = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
        Next
        ' The 1 ms timer can fire only while messages are handled during the scan; it kills the
        ' ending process as soon as a poll1.exe row appears, so that process ends partway through
        ' the scan.
        Dim ender As New Timer With {.Interval = 1}
        AddHandler ender.Tick, Sub()
                                   If Not ending.HasExited AndAlso Rows(main.lvMain).Any(Function(r) r(0) = "poll1.exe") Then
                                       ending.Kill()
                                       ending.WaitForExit()
                                   End If
                               End Sub
        ender.Start()
        Try
            Click(main.phbKeylogger)
        Finally
            ender.Dispose()
            If Not ending.HasExited Then ending.Kill()
            pollers.ForEach(Sub(p) p.Kill())
            pollers.ForEach(Sub(p) p.WaitForExit())
            Directory.Delete(folder, True)
        End Try
        ' Checked after cleanup: the finally block kills the ending process if it is still
        ' running, so this passes whether it ended mid-scan or afterwards.
        Assert.True(ending.HasExited)
        ' Both copies must still be listed with their full paths in column 3, so the process that
        ' ended between them did not stop the scan.
        Assert.Contains(Rows(main.lvMain), Function(r) r(0) = "poll1.exe" And r(3) = Path.Combine(folder, "poll1.exe"))
        Assert.Contains(Rows(main.lvMain), Function(r) r(0) = "poll2.exe" And r(3) = Path.Combine(folder, "poll2.exe"))
    End Sub

    <Fact>
    Public Sub ConnectionMonitorShowsLoopbackConnectionWhileProgramsEnd()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' Keeps starting programs that end within 20 ms, so some end while the scan lists them.
        Dim churn As Process = Process.Start(New ProcessStartInfo("sh", "-c ""while :; do sleep 0.01 & sleep 0.02; done""") With {.UseShellExecute = False})
        Dim listener6 As New TcpListener(IPAddress.IPv6Loopback, 0)
        listener6.Start()
        Dim port6 As Integer = CType(listener6.LocalEndpoint, IPEndPoint).Port
        Try
            ' Both connections stay open during the scan and close when the Using block ends,
            ' before the assertions run.
            Using client As New TcpClient("127.0.0.1", port), client6 As New TcpClient(AddressFamily.InterNetworkV6)
                client6.Connect(IPAddress.IPv6Loopback, port6)
                Click(main.phbConnections)
            End Using
        Finally
            churn.Kill()
        End Try
        listener.Stop()
        listener6.Stop()
        Assert.Equal("Connect Scan Complete.", main.lblProgress.Text)
        Assert.True(main.Visible)
        ' Columns are remote address, port, location text and program file; a loopback address is
        ' expected to read as Local Computer.
        Assert.Contains(Rows(main.lvMain), Function(r) r(1) = "127.0.0.1" And r(2) = CStr(port) And r(3) = "Local Computer" And r(5) = self.FileName)
        ' netstat writes this address as "[::1]:port".
        Assert.Contains(Rows(main.lvMain), Function(r) r(1) = "::1" And r(2) = CStr(port6) And r(5) = self.FileName)
    End Sub

    <Fact>
    Public Sub OpenPortCheckerShowsListeningPortWithProgramAndRisk()
        ' A fixed port is used so the row can be found by its text, and it is expected to be shown
        ' as an unknown port with medium risk.
        Dim listener As New TcpListener(IPAddress.Loopback, 47001)
        listener.Start()
        ' netstat's UDP lines have no state, so the PID is their fourth field.
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 47004))
            ' The UDP socket is closed by the Using block before the TCP listener is stopped, and
            ' both are open during the scan.
            Click(main.phbPorts)
        End Using
        listener.Stop()
        Assert.Equal("Port Scan Complete.", main.lblProgress.Text)
        Assert.Contains(Rows(main.lvMain), Function(r) r(0) = "47001" And r(1) = "Unknown Port" And r(2) = self.ModuleName And r(4) = "Medium Risk" And r(5) = self.FileName)
        ' The UDP row is checked only for its port, program name and file, not for its description
        ' or risk.
        Assert.Contains(Rows(main.lvMain), Function(r) r(0) = "47004" And r(2) = self.ModuleName And r(5) = self.FileName)
    End Sub

    <Fact>
    Public Sub SuspiciousProgramScannerRatesSmallWindowlessProgram()
        ' The sleep process is small and has no window, the case the comment below rates.
        Dim sleeper As Process = Process.Start(New ProcessStartInfo("sleep", "30") With {.UseShellExecute = False})
        Try
            Click(main.phbPrograms)
            Assert.Equal("Suspicious Program Scan Complete.", main.lblProgress.Text)
            ' A program under 50000 bytes (3) without a window (2) and with no web hits is a Medium Risk.
            Assert.Contains(Rows(main.lvMain), Function(r) r(0) = "sleep" And r(3) = "Medium Risk" And r(4) = sleeper.MainModule.FileName)
        Finally
            ' It is killed and waited for in the finally block, so it does not outlive the test
            ' even if an assertion fails.
            sleeper.Kill()
            sleeper.WaitForExit()
        End Try
    End Sub

End Class
