Imports System.Net
Imports System.Net.Sockets
Imports AntiHacker

Public Class WebTests
    Inherits UiTest
    Implements IClassFixture(Of WebStandIn)

    ''' <summary>
    ''' No window is shown here; each test builds its own main window if it needs one.
    ''' </summary>
    Public Sub New(ByVal web As WebStandIn)
        WebRequest.DefaultWebProxy = web.Proxy
    End Sub

    <Fact>
    Public Sub IPLocationGivesCityRegionCountryAndIsCached()
        Dim main As New frmMain()
        ' The first lookup is answered by the web server and stored in the settings under the
        ' address, as the next line checks.
        Assert.Equal("Mountain View, CA, United States", main.GetIPLocation("8.8.8.8"))
        Assert.Equal("Mountain View, CA, United States", myAppSettings.getValue("8.8.8.8"))
        ' An address the server does not know is expected to give Unknown Location.
        Assert.Equal("Unknown Location", main.GetIPLocation("192.0.2.1"))
        ' The second call is answered from the cache.
        Assert.Equal("Unknown Location", main.GetIPLocation("192.0.2.1"))
    End Sub

    <Fact>
    Public Sub PortCheckerRatesTrojanPortAndNamesListedPort()
        ' Both ports are held only while the port scan runs, so the scan sees them as listening.
        Dim trojan As New TcpListener(IPAddress.Loopback, 31337), irc As New TcpListener(IPAddress.Loopback, 6667)
        trojan.Start()
        irc.Start()
        Dim main As New frmMain()
        main.Show()
        Click(main.phbPorts)
        trojan.Stop()
        irc.Stop()
        Dim found As List(Of String()) = Rows(main.lvMain)
        ' One port must be rated as a possible trojan, and the other must be named by its
        ' description in column 1.
        Assert.Contains(found, Function(r) r(0) = "31337" And r(4) = "High Risk, Possible Trojan")
        Assert.Contains(found, Function(r) r(0) = "6667" And r(1) = "IRC; Internet Relay Chat")
    End Sub

    <Fact>
    Public Sub RefusedKeyOpensBadkeyWhoseReactivateOpensVendorPageAndEnds()
        Dim form As New key()
        form.Show()
        form.txtKey.Text = "ABCD-1234"
        ' The web server refuses the key, so the refused-key window opens while the program stays
        ' in demo mode and stores no key.
        Click(form.cmdOK)
        Dim refused As badkey = OpenForm(Of badkey)()
        Assert.True(refused.Visible)
        Assert.True(myAPI.DemoMode)
        Assert.Equal("", myAppSettings.getValue("ProductKey"))
        ' Reactivate asks the opener for the vendor page with the same serial, then disposes the
        ' window.
        Click(refused.cmdReact)
        Assert.Equal("http://www.vendor.example/badkey.cgi?serial=ABCD-1234&hcode=" & vbLf, Opened())
        Assert.True(refused.IsDisposed)
    End Sub

End Class
