' Runs the main window of a tray-based tool that lists the programs holding network connections
' and can end them. The window has a borderless, custom-drawn caption with its own close button
' and drag handling, and it attaches a double-click handler and a context menu to the shared tray
' icon. The connections button first takes a snapshot of every process into the hidden lvTemp list
' and collects their icons in ImageList1. It then runs netstat, matches each connection's owning
' PID against that snapshot and fills lvMain. The kill button reads the PID stored in each
' selected lvMain row's Tag and passes it to EndProcess.
Imports System.IO
Imports System.Text
Imports System.Resources
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Net
Imports System.ComponentModel
Imports System.Management

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' the state of the application
    ' if we are currently starting up then
    ' it's pointless to try and display
    ' a change of state via the icon

    ' the processes running right now

    ' Icon Definitions

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' lvTemp works as a PID lookup table filled by btnConnections_Click. Each row's text is
        ' the PID, SubItems(1) repeats it, SubItems(2) holds the short program name and
        ' SubItems(3) holds the full path, whatever the column captions say.
        With lvTemp
            .Columns.Add("PID", 100, HorizontalAlignment.Left)
            .Columns.Add("Title", 45, HorizontalAlignment.Left)
            .Columns.Add("Path", 200, HorizontalAlignment.Left)
            .Columns.Add("Shot Name", 200, HorizontalAlignment.Left)
            .View = View.Details
        End With

        Call gui.adjustforDPI(Me, 800, 530)
        ' With picMain as its parent, picSearch is positioned relative to picMain and drawn on top
        ' of it.
        picSearch.Parent = picMain

        ' The text is kept in DefaultBubbleText so other code can put the bubble back to it.
        DefaultBubbleText = "Click one of the buttons below to begin using Anti Hacker..."
        lblBubble.Text = DefaultBubbleText

        ' make the caption the close button's parent
        picClose.Parent = lblCap

        ' get the close button image
        picClose.Image = Resources.GetImage("close")

        ' set the form title
        SetWindowText(Me.Handle, Application.ProductName)

        ' initialize the application context
        appState = ApplicationState.DOING_SOMETHING

        ' join the tray icon to this window
        AddHandler AppContext.appIcon.DoubleClick, AddressOf iconDblClick
        ' The menu is built in code, so its handlers are attached by AddressOf rather than
        ' Handles. frmMain_Closing detaches them again.
        AppContext.appIcon.ContextMenu = New ContextMenu(New MenuItem() {New MenuItem("Open", AddressOf mnuOpen_Click), New MenuItem("About", AddressOf mnuAbout_Click), New MenuItem("Buy", AddressOf mnuBuy_Click), New MenuItem("Enter License Key", AddressOf mnuUnlock_Click), New MenuItem("Exit", AddressOf mnuExit_Click)})

        ' set the default button span
        If Not myAPI.DemoMode Then
            ' In full mode the key link is hidden and the about link moves to x = 295.
            lnkAbout.Left = 295
            lnkKey.Visible = False
        End If

        Me.WindowState = FormWindowState.Normal 'Autostart in Normal state
        Me.Visible = True 'Show visual display or Splash
    End Sub

    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Without this, the shared tray icon would keep raising events into a closed form, and its
        ' menu items would still point at this form's handlers.
        RemoveHandler AppContext.appIcon.DoubleClick, AddressOf iconDblClick
        AppContext.appIcon.ContextMenu = Nothing
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    Private Sub frmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' make the background look very cool all of a sudden :D
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

    End Sub

    ''' <summary>
    ''' Setting TopMost to True and then straight back to False brings the window to the front
    ''' without leaving it pinned above other windows.
    ''' </summary>
    Private Sub iconDblClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' nothing to show while starting up
        If appState = ApplicationState.STARTING_UP Then Exit Sub

        Me.WindowState = FormWindowState.Normal
        Me.Visible = True
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    ' the end of the world stuff
    Private Sub cmdHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHide.Click
        ' used to lock the application
        If appState = ApplicationState.DOING_SOMETHING Then
            ' set the lock icon to true
            AppContext.setIcon("lock", 0)
            ' This sets the tray icon's tooltip text.
            AppContext.appIcon.Text = "I am locked!"
        End If
    End Sub

    Private Sub lnkKey_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkKey.LinkClicked
        ' The main form is hidden rather than closed, so frmMain_Closing does not run and the tray
        ' icon stays wired to this form.
        Dim f As New key
        Me.Hide()
        f.Show()
    End Sub

    ' close the app
    Private Sub picClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picClose.Click
        ' Application.Exit closes every open form, which raises frmMain_Closing and detaches the
        ' tray handlers.
        Application.Exit()
    End Sub

    ' events to deal with the close button
    Private Sub picClose_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picClose.MouseEnter
        ' Hover shows the "closehot" image, a press shows "closedown", and leaving or releasing
        ' restores "close".
        picClose.Image = Resources.GetImage("closehot")
    End Sub

    Private Sub picClose_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picClose.MouseLeave
        picClose.Image = Resources.GetImage("close")
    End Sub

    Private Sub picClose_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClose.MouseDown
        picClose.Image = Resources.GetImage("closedown")
    End Sub

    Private Sub picClose_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picClose.MouseUp
        picClose.Image = Resources.GetImage("close")
    End Sub

    ' custom paint job
    Private Sub lblCap_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles lblCap.Paint

        With e.Graphics
            ' The caption image is built at the full form width and the caption height. picClose,
            ' a child of lblCap, is drawn over it.
            .DrawImage(gui.captionBar(Me.Width, lblCap.Height), _
            New RectangleF(0, 0, Me.Width, lblCap.Height))
        End With

    End Sub

    ' move the form around the screen
    Private Sub lblCap_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblCap.MouseDown
        ' Releasing capture and sending WM_NCLBUTTONDOWN (&HA1) with HTCAPTION (2) makes Windows
        ' treat the press as a title-bar press, so it drags the borderless form.
        If e.Button = MouseButtons.Left Then
            lblCap.Capture = False
            Dim msg As Message = Message.Create(Me.Handle, &HA1, New IntPtr(2), IntPtr.Zero)
            Me.DefWndProc(msg)
        End If
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WindowState = FormWindowState.Normal 'Autostart in Normal state
        Me.Visible = True 'Show visual display or Splash
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    ' shows the about screen
    Private Sub mnuAbout_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New frmAbout()
        f.ShowDialog()
    End Sub

    ' buy the full version
    Private Sub mnuBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' goes to the webpage that makes you money :D
        Dim order_page As String = "http://www.example-shop.example/order.shtml"

        ' start the web browser
        Try
            ' Process.Start on a URL goes through the shell to the default browser. Any failure to
            ' launch is ignored.
            Process.Start(order_page)
        Catch
        End Try

    End Sub

    Private Sub mnuUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim f As New key
        Me.Hide()
        f.Show()

    End Sub

    ' exits the application
    Private Sub mnuExit_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' ExitThread ends the message loop of the calling thread. End is the fallback if that
            ' throws.
            Application.ExitThread()
        Catch
            End
        End Try
    End Sub

    ''' <summary>
    ''' sCommandText is split on single spaces, and only the first two words are used: the program
    ''' and one argument. For example, "netstat -no" gives FileName "netstat" and Arguments "-no".
    ''' The text must contain at least one space, or sArguments(1) is out of range. Output is read
    ''' one character at a time until Read returns -1 at end of stream, and it builds up in the
    ''' function's implicit return value.
    ''' </summary>
    Public Function RunDosCommand(ByVal sCommandText As String, Optional ByVal iTimeOutSec As Integer = 1) As String
        Dim sArguments As String()
        Dim oStartInfo As New ProcessStartInfo
        Dim oProcess As New Process
        Dim iReadVal As Integer
        Dim oStreamReader As StreamReader
        Dim oStringBuilder As StringBuilder

        sArguments = Split(sCommandText, " ")

        oStartInfo.RedirectStandardOutput = True
        oStartInfo.UseShellExecute = False
        oStartInfo.Arguments = sArguments(1)
        oStartInfo.FileName = sArguments(0)
        oProcess.StartInfo = oStartInfo
        oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        oProcess.StartInfo.CreateNoWindow = True
        oProcess.Start()

        oStreamReader = oProcess.StandardOutput()
        oStringBuilder = New StringBuilder("")
        iReadVal = oStreamReader.Read
        Do While iReadVal <> -1
            RunDosCommand += ChrW(iReadVal)
            oStringBuilder.Append(ChrW(iReadVal))
            iReadVal = oStreamReader.Read
        Loop
        oProcess.Close()
    End Function

    ''' <summary>
    ''' With On Error Resume Next, a failed reverse lookup leaves MyEntry as Nothing, and the
    ''' function returns Nothing instead of throwing.
    ''' </summary>
    Private Function iptohost(ByVal ip As String) As String
        On Error Resume Next
        Dim MyEntry As IPHostEntry = Dns.GetHostByAddress(ip)
        Return MyEntry.HostName
    End Function

    ''' <summary>
    ''' Starts netstat with "-on" and reads its whole standard output, character by character, into
    ''' sOutput.
    ''' </summary>
    Sub myStart()

        Dim sOutput As String
        Dim oProcess As New Process
        Dim oStartInfo As New ProcessStartInfo
        Dim iReadVal As Integer
        Dim oStreamReader As StreamReader
        Dim oStringBuilder As New StringBuilder("")
        oStartInfo.RedirectStandardOutput = True
        oStartInfo.UseShellExecute = False
        oStartInfo.Arguments = " -on"
        oStartInfo.FileName = "netstat"
        oProcess.StartInfo = oStartInfo
        oProcess.Start()

        oStreamReader = oProcess.StandardOutput()
        iReadVal = oStreamReader.Read
        Do While iReadVal <> -1
            sOutput &= ChrW(iReadVal)
            oStringBuilder.Append(ChrW(iReadVal))
            iReadVal = oStreamReader.Read
        Loop
        oProcess.Close()

    End Sub

    ''' <summary>
    ''' Works in two passes. The first pass builds the per-process lookup in lvTemp and the icons in
    ''' ImageList1. The second pass parses "netstat -no" and adds one lvMain row per new remote
    ''' endpoint whose PID is found in lvTemp.
    ''' </summary>
    Private Sub btnConnections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnections.Click
        Dim p As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Item As ListViewItem
        Dim FilePath As String = ""
        Dim wintitle As String = ""
        Dim shortname As String = ""
        Dim iconkeys(500) As String
        Dim TempArray As String() = {}

        Dim connections As String = ""

        Dim startFOUND As Boolean
        Dim pathname As String
        Dim strCompany As String
        Dim filedesc As String
        Dim procFile As String

        lvMain.Items.Clear()
        lvTemp.Items.Clear()
        ClearProgramIcons()

        ' set the headings for the listview
        With lvMain
            .Columns.Clear()
            .Columns.Add("Program", 200, HorizontalAlignment.Left)
            .Columns.Add("Connection IP", 110, HorizontalAlignment.Left)
            .Columns.Add("Port", 50, HorizontalAlignment.Left)
            .Columns.Add("IP Location", 150, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 175, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 350, HorizontalAlignment.Left)
            .View = View.Details
        End With

        Dim pros() As Process = Process.GetProcesses()
        For Each pro As Process In pros
            Try
                ' The values are reset on each pass, so a process whose MainModule cannot be read
                ' shows empty values instead of the previous process's path and name.
                FilePath = ""
                wintitle = ""
                shortname = ""
                ' PID 4 and PID 0 are the System and Idle pseudo-processes. Reading MainModule
                ' throws for them, so the labels set here survive the Catch.
                If pro.ProcessName = "System" Or pro.Id = 4 Then
                    FilePath = "System"
                    shortname = "System"
                End If
                If pro.ProcessName = "Idle" Or pro.Id = 0 Then
                    FilePath = "Idle"
                    shortname = "Idle"
                End If
                FilePath = pro.MainModule.FileName
                FilePath = Replace(FilePath, "\??\", "")
                wintitle = pro.MainWindowTitle
                shortname = pro.MainModule.ModuleName

            Catch
                ' do nothing on errors
            End Try

            ' get the icon of the program
            myicon = ExtractIcon(IntPtr.Zero, FilePath, 0)
            ' ExtractIcon returns a zero handle when the file has no icon. After the icon is
            ' added, the handle is released with DestroyIcon.
            If myicon <> IntPtr.Zero Then
                theicon = Icon.FromHandle(myicon)
                ImageList1.Images.Add(theicon)
                DestroyIcon(myicon)
                ImageList1.Images(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                ' iconkeys maps an ImageList1 index to the path its icon came from, for up to 501
                ' icons. findexenames later uses it with a path to pick a row's image.
                iconkeys(ImageList1.Images.Count - 1) = FilePath
                Item = lvTemp.Items.Add(pro.Id)
                lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            Else
                Item = lvTemp.Items.Add(pro.Id)
                ' For processes without an icon, image 0 is used only when the file's CompanyName
                ' contains the tested vendor name, or when the process is System or Idle.
                If FilePath <> "" And File.Exists(FilePath) Then
                    Dim strProgramName As String = FileVersionInfo.GetVersionInfo(FilePath).CompanyName
                    If InStr(strProgramName, "Microsoft") <> 0 _
                    Or pro.Id = 4 _
                    Or pro.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If

                ElseIf pro.Id = 4 Or pro.Id = 0 Then
                    lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                End If
            End If
            ' In a ListViewItem, SubItems(0) is the item text itself. The PID therefore lands at
            ' index 1, the name at 2 and the path at 3.
            Item.SubItems.Add(pro.Id)

            ' An empty shortname (module unreadable) gives "", so the process name is used
            ' instead; "notepad.exe" gives "notepad".
            Dim strFile As String = Path.GetFileNameWithoutExtension(shortname)
            If strFile = "" Then
                strFile = pro.ProcessName
            End If

            Item.SubItems.Add(strFile)
            Item.SubItems.Add(FilePath)

        Next

        Dim results() As String
        Dim resultsaction() As String
        ' netstat's -n switch prints numeric addresses and -o adds the owning PID. The output is
        ' split on line feeds, so each line keeps a trailing carriage return.
        Dim resultstrings As Object = RunDosCommand("netstat -no", 50)
        results = Split(resultstrings, vbLf)
        ReDim resultsaction(4)
        Dim conn As Integer = 0
        ' Parsing starts at index 3, past the blank line, the "Active Connections" title and the
        ' blank line before the header. The header's token starting with "PID" sets startFOUND,
        ' and tokens are collected only after that.
        For i As Integer = 3 To UBound(results)
            If Len(results(i)) > 0 Then
                Replace(results(i), "   ", "  ")
                Replace(results(i), "   ", "  ")
                ' Columns are split on double spaces, and the empty pieces are skipped after
                ' trimming. For example, "  TCP    a:50000    b:443    ESTABLISHED    1234"
                ' followed by CR gives resultsaction TCP, a:50000, b:443, ESTABLISHED and "1234"
                ' followed by CR.
                TempArray = Split(results(i), "  ")
                k = 0
                For j = 0 To UBound(TempArray)
                    TempArray(j) = Trim(TempArray(j))
                    Replace(TempArray(j), vbLf, "")
                    Replace(TempArray(j), vbCr, "")

                    If startFOUND And TempArray(j) <> "" Then
                        resultsaction(k) = TempArray(j)
                        k = k + 1
                    End If
                    If TempArray(j).StartsWith("PID") Then
                        startFOUND = True
                    End If
                Next
                ' connections is a comma-separated list of the remote endpoints already shown.
                ' Wrapping both sides in commas makes only whole entries match, so ",b:80," is not
                ' found inside ",ab:80,". Each remote endpoint is listed once.
                If startFOUND And resultsaction(0) <> "" And InStr("," & connections, "," & resultsaction(2) & ",") = 0 Then
                    ' Dropping the last character removes the carriage return left by the line
                    ' split, so "1234" plus CR becomes "1234" and can match lvTemp's PID text.
                    resultsaction(4) = Mid(resultsaction(4), 1, (Len(resultsaction(4))) - 1)
                    For p = 0 To lvTemp.Items.Count - 1
                        pathname = lvTemp.Items(p).SubItems(3).Text
                        If resultsaction(4) = lvTemp.Items(p).Text Then
                            strCompany = ""
                            procFile = ""
                            If File.Exists(pathname) Then
                                strCompany = FileVersionInfo.GetVersionInfo(pathname).CompanyName
                                filedesc = FileVersionInfo.GetVersionInfo(pathname).FileDescription
                                If filedesc <> "" Then
                                    ' The display name is the file description with the file name
                                    ' in brackets, for example "Notepad (notepad.exe)". Without a
                                    ' description it is just the file name, and if the file is
                                    ' missing it is the short name from lvTemp.
                                    procFile = filedesc & " (" & Mid(pathname, InStrRev(pathname, "\") + 1) & ")"
                                Else
                                    procFile = Mid(pathname, InStrRev(pathname, "\") + 1)
                                End If
                            End If
                            If procFile = "" Then procFile = lvTemp.Items(p).SubItems(2).Text
                            Item = lvMain.Items.Add(procFile, findexenames(pathname, iconkeys))

                            ' The Tag holds the PID as text. FsButton1_Click reads it back to end
                            ' the process.
                            lvMain.Items(lvMain.Items.Count - 1).Tag = lvTemp.Items(p).SubItems(0).Text

                            ' The port follows the last colon; an IPv6 address such as "[::1]" loses its brackets.
                            TempArray = {Mid(resultsaction(2), 1, InStrRev(resultsaction(2), ":") - 1).Trim("["c, "]"c), Mid(resultsaction(2), InStrRev(resultsaction(2), ":") + 1)}
                            connections = connections & resultsaction(2) & ","
                            Item.SubItems.Add(TempArray(0))
                            Item.SubItems.Add(TempArray(1))
                            Item.SubItems.Add(GetIPLocation(TempArray(0)))
                            Item.SubItems.Add(strCompany)
                            Item.SubItems.Add(lvTemp.Items(p).SubItems(3).Text)
                        End If
                    Next
                End If

                k = 0
            End If
        Next i
    End Sub

    ''' <summary>
    ''' proc is a process name as GetProcessesByName expects it, without the path or ".exe". The
    ''' function returns True if any process has that name. With endprocess set, it kills them in
    ''' order and returns False at the first kill that fails, after showing the error, even though
    ''' earlier ones were already ended.
    ''' </summary>
    Function isProcessRunning(ByVal proc As String, ByVal endprocess As Boolean) As Boolean
        'Returns whether Process is running or not
        Dim aProc As System.Diagnostics.Process()
        Dim i As Integer = 0

        Try
            aProc = System.Diagnostics.Process.GetProcessesByName(proc)

            If aProc.Length >= 1 Then
                'Found
                If endprocess Then
                    For i = 0 To aProc.Length - 1
                        Try
                            aProc(i).Kill()
                        Catch ex As Exception
                            MsgBox("An error occurred while trying to kill the processes." & vbCrLf & ex.ToString)
                            Return False
                        End Try

                    Next
                End If

                Return True
            Else
                'Not Found
                Return False
            End If

        Catch ex As Exception
            'Error.. assume no for now
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub FsButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton1.Click
        Dim file As String
        Dim item As ListViewItem
        ' Each selected row's Tag string is converted to an Integer PID when it is passed to
        ' EndProcess.
        For Each item In lvMain.Items
            If item.Selected = True Then
                file = lvMain.Items(item.Index).SubItems(5).Text
                Call EndProcess(lvMain.Items(item.Index).Tag)
            End If
        Next
    End Sub

    Public Function EndProcess(ByVal iProcID As Integer) As Boolean
        Dim p As Process
        Dim ptr As System.IntPtr
        ' The tool's own process is never ended. Any exception, such as the process having already
        ' exited or access being denied, gives False.
        If Process.GetCurrentProcess.Id = iProcID Then Return False
        Try
            p = Process.GetProcessById(iProcID)
            ptr = p.Handle
            p.Kill()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function FindTextFile(ByVal file As String, ByVal thetext As String) As Boolean
        ' The search is a case-insensitive substring match over the whole file, read into memory
        ' at once. A missing file, or no match, returns the default False.
        Dim details As FileInfo = New FileInfo(file)
        If Not details.Exists Then Exit Function
        ' DoEvents lets the window repaint and handle input before a possibly long read.
        Application.DoEvents()
        Dim reader As StreamReader = System.IO.File.OpenText(file)
        Dim contents As String = reader.ReadToEnd
        reader.Close()

        If InStr(LCase(contents), LCase(thetext)) <> 0 Then Return True
    End Function

    ''' <summary>
    ''' Returns the first line that contains therecord, with a case-sensitive match. A missing file,
    ''' or no such line, returns Nothing.
    ''' </summary>
    Public Function FindRecordFile(ByVal file As String, ByVal therecord As String) As String
        Dim details As FileInfo = New FileInfo(file)
        Dim contents As String
        If Not details.Exists Then Exit Function
        Application.DoEvents()
        Dim reader As StreamReader = System.IO.File.OpenText(file)
        While reader.Peek <> -1
            contents = reader.ReadLine
            If InStr(contents, therecord) <> 0 Then
                reader.Close()
                Return contents
            End If
        End While
        reader.Close()
    End Function

End Class
