''' <summary>
''' The program's start: one running copy at a time, the tray icon, the licence check at start,
''' and the form that the program currently shows.
''' </summary>
Public Class AppContext
    Inherits ApplicationContext

    Private Declare Function CreateMutex Lib "kernel32" Alias "CreateMutexA" (ByVal lpMutexAttributes As IntPtr, ByVal bInitialOwner As Boolean, ByVal lpName As String) As IntPtr
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
    Private Const ERROR_ALREADY_EXISTS As Integer = 183
    Private Const HWND_BROADCAST As Integer = &HFFFF

    Public Shared appIcon As New NotifyIcon()
    Private Shared context As New AppContext()

    Public Shared Sub Main()
        ' A copy that is already running holds the mutex: it is brought forward and this one ends.
        CreateMutex(IntPtr.Zero, True, "AntiHacker")
        If Err.LastDllError = ERROR_ALREADY_EXISTS Then
            PostMessage(New IntPtr(HWND_BROADCAST), MessageId, IntPtr.Zero, IntPtr.Zero)
            Exit Sub
        End If

        appIcon.Text = Application.ProductName
        setIcon("AntiHacker64", 0)
        appIcon.Visible = True

        ' Without a stored key the program starts in demo mode.
        If myAPI.ProductKey = "" Then
            SwitchTo(New frmMain(), False)
        Else
            CheckKey(myAPI.ProductKey)
        End If
        If context.MainForm IsNot Nothing Then Application.Run(context)
        appIcon.Visible = False
    End Sub

    ''' <summary>
    ''' Checks the key with the licence server and shows what follows: frmMain when it is
    ''' accepted, badkey when it is refused, and connectionError while the server cannot be
    ''' reached, whose Retry checks again and whose Exit ends the program.
    ''' </summary>
    Public Shared Sub CheckKey(ByVal key As String)
        Do
            Select Case myAPI.Check(key)
                Case KeyCheck.Accepted
                    SwitchTo(New frmMain(), False)
                    Exit Sub
                Case KeyCheck.Refused
                    SwitchTo(New badkey(), False)
                    Exit Sub
            End Select
            Dim f As New connectionError()
            f.lblErrorType.Text = myAPI.LastError
            If f.ShowDialog() <> DialogResult.Retry Then
                Application.Exit()
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Shows the form in the place of the current one. The current form is closed unless
    ''' keepCurrent is True; it is left as it is then.
    ''' </summary>
    Public Shared Sub SwitchTo(ByVal form As Form, ByVal keepCurrent As Boolean)
        Dim current As Form = context.MainForm
        context.MainForm = form
        If current IsNot Nothing AndAlso current IsNot form AndAlso Not keepCurrent Then current.Close()
        form.Show()
    End Sub

    ''' <summary>
    ''' Shows frmMain again, or a new one when the current form is another.
    ''' </summary>
    Public Shared Sub ShowMain()
        Dim main As Form = context.MainForm
        If Not TypeOf main Is frmMain Then main = New frmMain()
        SwitchTo(main, False)
    End Sub

    ''' <summary>
    ''' Sets the tray icon from the image of that name in Resources; each image holds one icon,
    ''' so index is always 0.
    ''' </summary>
    Public Shared Sub setIcon(ByVal name As String, ByVal index As Integer)
        appIcon.Icon = Icon.FromHandle(CType(Resources.GetImage(name), Bitmap).GetHicon())
    End Sub

End Class
