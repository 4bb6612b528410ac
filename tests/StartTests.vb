Imports System.IO
Imports AntiHacker

Public Class StartTests
    Inherits UiTest

    ''' <summary>
    ''' CreateMutexA is declared by name so that the test can hold a named mutex as a running copy
    ''' of the program does.
    ''' </summary>
    Private Declare Function CreateMutex Lib "kernel32" Alias "CreateMutexA" (ByVal lpMutexAttributes As IntPtr, ByVal bInitialOwner As Boolean, ByVal lpName As String) As IntPtr
    ' The stand-in's mutex handle is a file descriptor, which close gives back.
    Private Declare Function close Lib "libc" (ByVal handle As IntPtr) As Integer

    <Fact>
    Public Sub StartOpensMainWindowInDemoModeAndCloseButtonEndsIt()
        ' These values are captured inside the step because the main window is disposed by the
        ' time Main returns.
        Dim bubble As String = Nothing, keyLink As Boolean, main As frmMain = Nothing
        ' Clicking picClose ends the main window, which lets Main return to the test.
        WhenShown(Of frmMain)(Sub(f)
                                  main = f
                                  bubble = f.lblBubble.Text
                                  keyLink = f.lnkKey.Visible
                                  Click(f.picClose)
                              End Sub)
        ' Main runs the program's start on the test thread and returns only after the close step
        ' above has ended its window.
        AppContext.Main()
        Assert.Equal(main.DefaultBubbleText, bubble)
        Assert.True(keyLink)
        Assert.True(main.IsDisposed)
        ' The tray icon's text is checked after Main returns.
        Assert.Equal("Anti Hacker", AppContext.appIcon.Text)
    End Sub

    <Fact>
    Public Sub ScanButtonHoverSetsAndLeaveRestoresBubbleText()
        Dim main As New frmMain()
        main.Show()
        ' Hovering over a scan button sets its own bubble text, and leaving it restores the
        ' default text.
        Raise(main.phbPorts, "OnMouseHover", EventArgs.Empty)
        Assert.Equal(main.PortsBubbleText, main.lblBubble.Text)
        Raise(main.phbPorts, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal(main.DefaultBubbleText, main.lblBubble.Text)
    End Sub

    <Fact>
    Public Sub SettingsStoreKeepsValueAcrossNewStore()
        myAppSettings.setValue("8.8.8.8", "Mountain View, CA, United States")
        ' A new store built from the same file must see the value, so setValue writes to disk; a
        ' key never set reads as "".
        Assert.Equal("Mountain View, CA, United States", New AppSettings(settingsFile).getValue("8.8.8.8"))
        Assert.Equal("", New AppSettings(settingsFile).getValue("ProductKey"))
    End Sub

    <Fact>
    Public Sub AboutLinkHidesMainWindowUntilAboutCloses()
        Dim main As New frmMain()
        AppContext.SwitchTo(main, False)
        ' Opening About hides the main window until the About window's OK disposes it.
        Raise(main.lnkAbout, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(main.lnkAbout.Links(0)))
        Dim about As frmAbout = OpenForm(Of frmAbout)()
        Assert.False(main.Visible)
        Assert.True(about.Visible)
        Assert.Equal("Anti Hacker", about.lblProduct.Text)
        Click(about.cmdOK)
        Assert.True(about.IsDisposed)
        Assert.True(main.Visible)
    End Sub

    <Fact>
    Public Sub TrayMenuRunsMainWindowHandlers()
        Dim main As New frmMain()
        main.Show()
        main.Hide()
        ' The tray menu's first item is expected to show the hidden main window again.
        AppContext.appIcon.ContextMenu.MenuItems(0).PerformClick()
        Assert.True(main.Visible)
    End Sub

    <Fact>
    Public Sub SecondStartBringsRunningCopyForward()
        Dim main As New frmMain()
        main.Show()
        main.Hide()
        ' This process holds the program's mutex, as the running copy does.
        Dim mutex As IntPtr = CreateMutex(IntPtr.Zero, True, "AntiHacker")
        ' The second copy is run under mono from the test output folder and must finish within 20
        ' seconds.
        Dim second As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AntiHacker.exe")) With {.UseShellExecute = False})
        Assert.True(second.WaitForExit(20000))
        ' Pump handles messages so that the request from the second copy can show the hidden
        ' window.
        Assert.True(Pump(Function() main.Visible))
        ' Releases the mutex so later tests and starts do not find it held.
        close(mutex)
    End Sub

End Class
