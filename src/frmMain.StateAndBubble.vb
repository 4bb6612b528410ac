' Part of the main form that handles the hover bubble, the About link, text casing and the
' scan-progress display. Each hover over one of the four picture buttons puts its own text in
' lblBubble, and leaving restores the default. StartSearch and StopSearch update the shared
' progress label, and animateSearch cycles picMain through numbered frames without ever returning.
Imports System.Resources
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Runtime.Remoting
Imports System.Management

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sequential layout makes the fields marshal in declaration order, matching the Win32
    ''' SHELLEXECUTEINFO layout. cbSize must hold the marshaled size before the structure is passed
    ''' to native code.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Class SHELLEXECUTEINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public hwnd As Integer
        <MarshalAs(UnmanagedType.LPWStr), VBFixedString(255)> Public lpVerb As String = ""
        <MarshalAs(UnmanagedType.LPWStr), VBFixedString(255)> Public lpFile As String = ""
        <MarshalAs(UnmanagedType.LPWStr), VBFixedString(255)> Public lpParameters As String = ""
        <MarshalAs(UnmanagedType.LPWStr), VBFixedString(255)> Public lpDirectory As String = ""
        Public nShow As Integer
        Public hInstApp As Integer
        Public lpIDList As Integer
        Public lpClass As String
        Public hkeyClass As Integer
        Public dwHotKey As Integer
        Public hIcon As Integer
        Public hProcess As Integer
    End Class

    ''' <summary>
    ''' STARTING_UP is -1 so that it stays distinct from the idle value 0 and from the four click
    ''' states 1 to 4.
    ''' </summary>
    Private Enum ApplicationState As Integer
        STARTING_UP = -1
        DOING_SOMETHING = 0
        CLICKED_KEYLOGGER = 1
        CLICKED_CONNECTION = 2
        CLICKED_PORT = 3
        CLICKED_PROGRAMS = 4
    End Enum

    Private Sub lnkAbout_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAbout.LinkClicked
        Dim myFrmAbout As New frmAbout()
        ' The main form is only hidden, not closed, so it keeps its state and can be shown again.
        Me.Hide()
        myFrmAbout.Show()
    End Sub

    Private Sub phbPrograms_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbPrograms.MouseHover
        lblBubble.Text = ProgramsBubbleText
    End Sub
    Private Sub phbPrograms_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbPrograms.MouseLeave
        lblBubble.Text = DefaultBubbleText
    End Sub

    Private Sub phbPorts_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbPorts.MouseHover
        lblBubble.Text = PortsBubbleText
    End Sub
    Private Sub phbPorts_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbPorts.MouseLeave
        lblBubble.Text = DefaultBubbleText
    End Sub
    Private Sub phbConnections_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbConnections.MouseHover
        lblBubble.Text = ConnectionsBubbleText
    End Sub
    Private Sub phbConnections_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbConnections.MouseLeave
        lblBubble.Text = DefaultBubbleText
    End Sub
    Private Sub phbKeylogger_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbKeylogger.MouseHover
        lblBubble.Text = KeyloggerBubbleText
    End Sub

    Private Sub phbKeylogger_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbKeylogger.MouseLeave
        lblBubble.Text = DefaultBubbleText
    End Sub
    ''' <summary>
    ''' Lowercases the input, then capitalises the first character and every character that follows
    ''' a space, so "HELLO big WORLD" becomes "Hello Big World". An empty input leaves tmpstring
    ''' unassigned, so the function returns Nothing.
    ''' </summary>
    Private Function PrettyCase(ByVal thestring As String) As String

        thestring = LCase(thestring)
        Dim thelength As Integer
        Dim i As Integer
        Dim tmpstring As String
        Dim onechar As String

        thelength = Len(thestring)
        For i = 1 To thelength
            ' onechar holds the previous character. On the first pass it is still Nothing, which
            ' VB treats as equal to "", so the first letter is uppercased.
            If onechar = " " Or onechar = "" Then
                tmpstring = tmpstring & UCase(Mid(thestring, i, 1))
            Else
                tmpstring = tmpstring & Mid(thestring, i, 1)
            End If
            onechar = Mid(thestring, i, 1)
        Next

        Return tmpstring
    End Function

    ''' <summary>
    ''' Shows the frames Ani1 to Ani10 in an endless GoTo loop, with 250 ms pauses. It never
    ''' returns, so it blocks whichever thread calls it.
    ''' </summary>
    Private Sub animateSearch()
        BEGINLOOP:
        picMain.Image = My.Resources.Ani1
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani2
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani3
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani4
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani5
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani6
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani7
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani8
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani9
        Threading.Thread.Sleep(250)
        picMain.Image = My.Resources.Ani10
        GoTo BEGINLOOP
    End Sub

    Public Function StartSearch()
        lblProgress.Text = "Scan in progress... please wait."
        ' Making the label visible here matters because StopSearch only changes its text, so the
        ' label stays visible after a scan ends.
        lblProgress.Visible = True
    End Function

    Public Function StopSearch(ByVal displaystr As String)
        lblProgress.Text = displaystr
    End Function

    Private Sub lblBubble_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBubble.Click

    End Sub
End Class
