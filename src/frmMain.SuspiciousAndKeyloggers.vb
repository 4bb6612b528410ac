' Two scans of running code fill lvMain with rated rows. One rates the non-DLL modules of each
' live process by file traits and by web search hits. The other lists kernel drivers whose image
' file can't be found, and modules whose content suggests keyboard hooking or key polling. Before
' rating, each scan rebuilds lvTemp with one row per process ID and loads ImageList1 with process
' icons, recording in a local lvpath array which path each image index came from, so that
' findexenames can later pick a row icon for a module path. Pages fetched by GetPageHTTP are
' searched as plain text for three fixed domain names, and a ";"-joined string of listed paths
' keeps each file to one row per scan.
Imports System.Text
Imports System.IO
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
#Region "Declarations"


    '============ Starting Stuff ===============

#End Region

    'Suspicious Applications Search starts here

#Region "Suspicious Applications"


    ''' <summary>
    ''' Works in two passes over separate process snapshots. The first pass only builds icons and
    ''' lvTemp rows. The second scores modules and writes the lvMain rows, in the column order set
    ''' up below: name, publisher, location, then risk.
    ''' </summary>
    Private Sub lblSus_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        lvMain.Items.Clear()
        lvTemp.Items.Clear()
        ClearProgramIcons()
        Dim myProcess As Process
        Dim amFile As String
        Dim mCompany As String
        Dim mCompanyQuery As String
        Dim mWindowTitle As String
        '======= List Icon Stuff ============
        Dim fullpath As String
        Dim item As ListViewItem
        '===================================
        With lvMain
            ' Clear removes both the items and the columns, so the four columns added next are the
            ' only ones and each row's subitems must follow their order.
            .Clear()
            Call .Columns.Clear()
            .Columns.Add("Program Name", 245, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 175, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 400, HorizontalAlignment.Left)
            .Columns.Add("Risk Level", 300, HorizontalAlignment.Left)
            .View = View.Details
        End With
        ' Slot i holds the path whose icon became ImageList1 image i. VB sizes the array by its
        ' upper bound, so there are 501 slots, 0 to 500. The slot index comes from ImageList1's
        ' count, so slots for images already in the list before this scan stay Nothing.
        Dim lvpath(500) As String

        Dim mModuleName As String
        For Each myProcess In Process.GetProcesses
            Try
                ' Reset for each process. Without this, a process whose MainModule throws would
                ' carry the previous process's path and module name into its lvTemp row.
                fullpath = ""
                mWindowTitle = ""
                mModuleName = ""
                ' If MainModule throws below (access denied, or the System and Idle
                ' pseudo-processes), the Catch keeps whatever fullpath and mModuleName hold. That is
                ' "System" or "Idle" here and "" for any other process.
                If myProcess.ProcessName = "System" Or myProcess.Id = 4 Then
                    fullpath = "System"
                    mModuleName = "System"
                End If


                If myProcess.ProcessName = "Idle" Or myProcess.Id = 0 Then
                    fullpath = "Idle"
                    mModuleName = "Idle"
                End If
                fullpath = myProcess.MainModule.FileName
                ' Strips the native "\??\" prefix that some module paths carry, so the path reads
                ' as an ordinary drive path for the icon and File calls below.
                fullpath = Replace(fullpath, "\??\", "")
                mWindowTitle = myProcess.MainWindowTitle
                mModuleName = myProcess.MainModule.ModuleName
            Catch
            End Try

            ' Takes the first icon, index 0, from fullpath. A zero handle sends the process to the
            ' Else branch, where it gets a row without its own icon.
            myicon = ExtractIcon(IntPtr.Zero, fullpath, 0)
            If Not myicon.Equals(IntPtr.Zero) Then
                theicon = Icon.FromHandle(myicon)
                Me.ImageList1.Images.Add((theicon))
                ' The handle is freed only after the Icon has been added to the list. Freeing it
                ' first would leave theicon wrapping a destroyed handle.
                DestroyIcon(myicon)
                ' lvTemp's count is read before the row is added, so the tag equals the index of
                ' the lvTemp row added on the next lines.
                ImageList1.Images(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                lvpath(Me.ImageList1.Images.Count - 1) = fullpath
                item = Me.lvTemp.Items.Add(CStr(myProcess.Id))
                Me.lvTemp.Items(Me.lvTemp.Items.Count - 1).ImageIndex = Me.ImageList1.Images.Count - 1

            Else
                item = Me.lvTemp.Items.Add(CStr(myProcess.Id))
                ' `fullpath = "" = False` reads as (fullpath = "") = False, so this branch needs a
                ' non-empty path that exists on disk. Image 0 goes to rows whose publisher
                ' contains "Microsoft" and to IDs 4 and 0. Other rows stay without an image.
                If fullpath = "" = False And File.Exists(fullpath) = True Then
                    Dim mFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(fullpath)
                    Dim CompName As String = mFileVersionInfo.CompanyName
                    If InStr(CompName, "Microsoft") <> 0 Or myProcess.Id = 4 Or myProcess.Id = 0 Then

                        Me.lvTemp.Items(Me.lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                ElseIf myProcess.Id = 4 Or myProcess.Id = 0 Then
                    Me.lvTemp.Items(Me.lvTemp.Items.Count - 1).ImageIndex = 0
                End If
            End If
            ' Each lvTemp row holds the process ID twice (text and first subitem), then the path,
            ' then the module name.
            item.SubItems.Add(CStr(myProcess.Id))
            Dim filen As String = System.IO.Path.GetFileNameWithoutExtension(mModuleName)
            If filen = "" Then
                filen = myProcess.ProcessName
            End If
            item.SubItems.Add(fullpath)
            item.SubItems.Add(mModuleName)
        Next
        Dim tempString As String = ";"
        Dim tCount As Integer = 0
        Dim mBadProcesses As Boolean = False
        Dim Bad_UserProgram2 As Boolean = False
        Dim ExistsOnYahoo As Boolean = False
        Dim ExistsOnGoogle As Boolean = False
        Dim Processes() As Process
        ' A fresh snapshot taken after the icon pass. Processes started or ended in between can
        ' differ from the rows in lvTemp.
        Processes = Process.GetProcesses
        For Each PR As Process In Processes
            mBadProcesses = False
            Try
                ' HasExited throws for a process this program can't open. Such a process is
                ' skipped the same way as one that has exited.
                If PR.HasExited = True Then
                    mBadProcesses = True
                End If
            Catch ex As Exception
                mBadProcesses = True
            End Try
            If mBadProcesses = False AndAlso PR.HasExited = False Then
                Try
                    ' The outer Try skips a process whose Modules can't be read; the inner one
                    ' passes over a module that fails (a missing file, a failed lookup) and goes
                    ' on with the process's next module.
                    For Each mModule As ProcessModule In PR.Modules
                        Try
                        If PR.HasExited = False Then
                            With mModule
                                ' Runs once per module. Each module can cost two web requests, so
                                ' the form is pumped here to keep it painting.
                                Application.DoEvents()
                                ExistsOnYahoo = False
                                ExistsOnGoogle = False
                                Dim mScore As Integer = 0
                                amFile = Replace(.FileName, "\??\", "")
                                mCompany = FileVersionInfo.GetVersionInfo(amFile).CompanyName
                                ' A publisher containing any of these four names scores 0, and no
                                ' row is written for the module, because all scoring and row code
                                ' sits in the ElseIf branch. A Nothing CompanyName makes InStr
                                ' return 0, so that module goes on to be scored.
                                If InStr(mCompany, "Microsoft") <> 0 Or InStr(mCompany, "Mozilla") <> 0 Or InStr(mCompany, "Norton") <> 0 Or InStr(mCompany, "Yahoo") <> 0 Then
                                    mScore = 0
                                ElseIf InStr(LCase(amFile), ".dll") = 0 Then
                                    ' `Not x = ""` is Not (x = ""), and VB compares Nothing as
                                    ' equal to "". So 1 point is added only when at least one of
                                    ' the three version fields has text. Each field triggers its
                                    ' own GetVersionInfo call.
                                    If Not FileVersionInfo.GetVersionInfo(amFile).ProductVersion = "" Or Not FileVersionInfo.GetVersionInfo(amFile).Comments = "" Or Not FileVersionInfo.GetVersionInfo(amFile).FileDescription = "" Then
                                        mScore += 1
                                    End If
                                    Dim mDescription As String = FileVersionInfo.GetVersionInfo(amFile).FileDescription
                                    ' FileLen returns a Long, and CInt throws OverflowException
                                    ' for files of 2 GB or more. The inner Catch then passes over
                                    ' this module.
                                    Dim mFileLen As Integer = CInt(FileLen(amFile))
                                    ' Example: a 40,960-byte file gets 3 here, while a 50,000-byte
                                    ' file gets nothing.
                                    If mFileLen < 50000 Then
                                        mScore += 3
                                    End If
                                    ' The title belongs to the whole process, so every module of a
                                    ' windowless process gets these 2 points.
                                    If PR.MainWindowTitle = "" Then
                                        mScore += 2
                                    End If

                                    ' A substring test against the ";"-joined list of paths, so
                                    ' the web queries and the row happen once per path per scan. A
                                    ' path that occurs inside an entry already listed also counts
                                    ' as seen.
                                    If InStr(tempString, amFile) = 0 Then
                                        mCompanyQuery = ""
                                        If mCompany <> "" Then
                                            ' Example: publisher "Acme Tools" becomes
                                            ' "+%22Acme%20Tools%22". The escaped quotes make it
                                            ' one phrase, and the "+" joins it to the module name
                                            ' as a second term.
                                            mCompanyQuery = "+%22" + Uri.EscapeDataString(mCompany) + "%22"
                                        End If
                                        ' Searches on the module name, not the path, and asks for
                                        ' 50 results on one page.
                                        Dim strData As String = GetPageHTTP("http://www.google.com/search?num=50&hl=en&q=" + Uri.EscapeDataString(.ModuleName) + mCompanyQuery)
                                        If InStr(strData, "symantec.com") <> 0 Or InStr(strData, "vil.nai.com") <> 0 Or InStr(strData, "sophos.com") <> 0 Then
                                            ExistsOnGoogle = True
                                            ' The first listed domain together with either of the
                                            ' other two adds 7. One domain alone, or the second
                                            ' and third without the first, adds 2.
                                            If InStr(strData, "symantec.com") <> 0 And InStr(strData, "vil.nai.com") <> 0 Then
                                                mScore += 7
                                            ElseIf InStr(strData, "symantec.com") <> 0 And InStr(strData, "sophos.com") <> 0 Then


                                                mScore += 7
                                            Else
                                                mScore += 2
                                            End If
                                        End If
                                        If mScore < 10 Then
                                            ' Searches on the full path and only while the score
                                            ' is under 10. A hit on any of the three domains adds
                                            ' 7 and sets ExistsOnYahoo.
                                            strData = GetPageHTTP("http://search.yahoo.com/search?p=" + Uri.EscapeDataString(amFile) + "&fr=yfp-t-501&toggle=1&cop=mss&ei=UTF-8")
                                            If InStr(strData, "symantec.com") <> 0 Or InStr(strData, "vil.nai.com") <> 0 Or InStr(strData, "sophos.com") <> 0 Then
                                                ExistsOnYahoo = True
                                                mScore += 7
                                            End If

                                        End If

                                        ' findexenames receives the module path and the lvpath
                                        ' map, and its Integer result is used as the row's image
                                        ' index.
                                        Dim item2 As ListViewItem = lvMain.Items.Add(.ModuleName, findexenames(amFile, lvpath))
                                        item2.SubItems.Add(mCompany)
                                        item2.SubItems.Add(amFile)
                                        ' High Risk needs both ExistsOnYahoo and ExistsOnGoogle. The
                                        ' Yahoo query only runs while mScore is below 10, so a
                                        ' Google hit worth 7 on a file that already scored 3 or
                                        ' more (3+7=10) can never reach High. Example: small file
                                        ' (+3), no window (+2) and one Google site (+2) make 7; a
                                        ' Yahoo hit (+7) makes 14, and if the file is under
                                        ' 3,000,000 bytes the row is High.
                                        If mScore >= 7 And ExistsOnYahoo = True And ExistsOnGoogle = True And mFileLen < 3000000 Then
                                            item2.SubItems.Add("High Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                                        ElseIf mScore >= 7 Then
                                            item2.SubItems.Add("Caution Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.OrangeRed
                                        ElseIf mScore >= 4 Then
                                            item2.SubItems.Add("Medium Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Orange
                                        Else
                                            item2.SubItems.Add("Low Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Green
                                        End If
                                        ' The path is recorded only after its row is written,
                                        ' between ";" delimiters, so a module that fails earlier
                                        ' can be tried again from another process.
                                        tempString = tempString + amFile + ";"
                                        Bad_UserProgram2 = False
                                        mCompany = ""
                                        amFile = ""
                                        Application.DoEvents()

                                    End If
                                End If
                            End With
                        End If
                        Catch
                        End Try
                    Next
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

#End Region

    'Keyloggers and Backdoors starts here

#Region "Keyloggers and Backdoors"
    ''' <summary>
    ''' Lists kernel drivers whose file is missing, then process modules flagged for keyboard hooks
    ''' or key polling, each with a risk level. The method is bracketed by StartSearch and
    ''' StopSearch. Module rows carry their process ID in Tag.
    ''' </summary>
    Private Sub phbKeylogger_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbKeylogger.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        phbKeylogger.Enabled = False
        StartSearch()

        lblBubble.Text = KeyloggerBubbleText
        Application.DoEvents()
        appState = ApplicationState.CLICKED_KEYLOGGER

        lvMain.Items.Clear()
        lvTemp.Items.Clear()
        ClearProgramIcons()
        Application.DoEvents()
        Dim myProcess As Process
        Dim mModuleName As String
        Dim mDescription As String
        Dim mCompany As String
        Dim mWindowTitle As String
        '======= List Icon Stuff ============
        Dim fullpath As String
        Dim item As ListViewItem
        '===================================
        With lvMain
            .Clear()
            Call .Columns.Clear()
            ' The column order here is name, publisher, risk, location. That differs from the
            ' other scan, so every row adds its risk cell before the path.
            .Columns.Add("Program Name", 130, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 175, HorizontalAlignment.Left)
            .Columns.Add("Risk Level", 150, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 300, HorizontalAlignment.Left)
            .View = View.Details
        End With
        Application.DoEvents()
        Dim lvpath(500) As String
        Dim i As Integer

        '=====Begin Backdoor and Keyloggers Here =======================================
        Dim tempString As String = ";"

        ' 0 means no match, 1 means a DLL hook match and 2 means an EXE key-state or hook match.
        ' Any nonzero value writes a row. mScore lives for the whole method and is reset after
        ' each row and in the module Catch.
        Dim Keylogger As Integer = 0
        Dim mBadProcesses As Boolean = False
        Dim ExistsOnGoogle As Boolean = False
        Dim mScore As Integer = 0
        Dim strSystemDir As String = System.Environment.SystemDirectory
        Dim strWinDir As String = System.Environment.GetEnvironmentVariable("WINDIR")
        ' The trailing backslash keeps the separator when a "\Windows\" or "\SystemRoot\" prefix
        ' is replaced. Example: with WINDIR "C:\WINDOWS", "\SystemRoot\system32\drivers\a.sys"
        ' becomes "C:\WINDOWS\system32\drivers\a.sys".
        strWinDir = strWinDir & "\"
        Dim strFileName As String
        Dim strFileName2 As String
        ' Drivers are listed only when GetKernelModeProcesses returns True. They are read by index
        ' from 0 to GetNumDrives minus 1, and a driver whose GetDriverInfo returns False is passed
        ' over.
        If GetKernelModeProcesses.GetKernelModeProcesses = True Then
            Dim numberDrivers As Integer = GetKernelModeProcesses.GetNumDrives()
            ' Each of the three StringBuilders is given a capacity of 1024 characters for
            ' GetDriverInfo to fill.
            Dim bufferSize As Integer = 1024
            For i = 0 To numberDrivers - 1
                Dim pBase As New IntPtr
                Dim driverId As New StringBuilder(bufferSize)
                Dim driverName As New StringBuilder(bufferSize)
                Dim fileName As New StringBuilder(bufferSize)
                If GetKernelModeProcesses.GetDriverInfo(i, pBase, driverId, driverName, fileName) = True Then
                    strFileName = fileName.ToString()
                    ' Only these two spellings of each prefix are rewritten. A path in any other
                    ' casing keeps its prefix.
                    If strFileName.StartsWith("\Windows\") Or strFileName.StartsWith("\WINDOWS\") Then
                        strFileName = Replace(strFileName, "\Windows\", strWinDir)
                        strFileName = Replace(strFileName, "\WINDOWS\", strWinDir)
                    ElseIf strFileName.StartsWith("\SystemRoot\") Or strFileName.StartsWith("\SYSTEMROOT\") Then
                        strFileName = Replace(strFileName, "\SystemRoot\", strWinDir)
                        strFileName = Replace(strFileName, "\SYSTEMROOT\", strWinDir)
                    End If
                    strFileName = Replace(strFileName, "\??\", "")
                    ' The InStr result counts as True when nonzero. Drivers under system32\drivers
                    ' get the short form "system32\drivers\<name>" for the quoted Yahoo query
                    ' below, and all others use the full path.
                    If InStr(LCase(strFileName), "system32\drivers\") Then
                        strFileName2 = "system32\drivers\" & driverName.ToString
                    Else
                        strFileName2 = strFileName
                    End If
                    Application.DoEvents()
                    ' A path without ":" has no drive, so it is taken as relative to the drivers
                    ' folder. Example: "a.sys" becomes the system directory plus "\drivers\a.sys".
                    If InStr(strFileName, ":") = 0 Then
                        strFileName = strSystemDir & "\drivers\" & strFileName
                    End If
                    ' Only drivers whose file isn't found get a row, and names starting with
                    ' "dump" are left out. These rows use a fixed image index of 2 and an empty
                    ' publisher cell.
                    If Not File.Exists(strFileName) And Not driverName.ToString.StartsWith("dump") Then
                        Dim item3 As ListViewItem = lvMain.Items.Add(driverName.ToString, 2)
                        item3.SubItems.Add("")
                        Dim strData As String = GetPageHTTP("http://www.google.com/search?hl=en&q=" + Uri.EscapeDataString(driverName.ToString))
                        ' A Google page shorter than GoogleFoundThreshhold, or one naming any of
                        ' the three domains, makes the driver Very High. The last InStr counts as
                        ' True whenever its result is nonzero.
                        If Len(strData) < GoogleFoundThreshhold Or InStr(strData, "symantec.com") <> 0 Or InStr(strData, "vil.nai.com") <> 0 Or InStr(strData, "sophos.com") Then
                            item3.SubItems.Add("Very High Risk")
                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                        Else
                            ' Driver names under 5 characters get no Yahoo query and stay unrated.
                            If Len(driverName.ToString) < 5 Then

                            Else
                                ' A quoted exact-phrase query on the short or full path. A page no
                                ' longer than YahooFoundThreshhold leaves the driver unrated.
                                strData = GetPageHTTP("http://search.yahoo.com/search?p=%22" + Uri.EscapeDataString(strFileName2) + "%22")
                                If Len(strData) > YahooFoundThreshhold Then
                                    If InStr(strData, "symantec.com") <> 0 Or InStr(strData, "vil.nai.com") <> 0 Or InStr(strData, "sophos.com") Then
                                        item3.SubItems.Add("High Risk")
                                        lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                                    Else
                                        item3.SubItems.Add("Low Risk")
                                        lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Green
                                    End If
                                End If
                            End If
                        End If
                        ' A driver left unrated gets an empty risk cell, so the path stays in its
                        ' own column.
                        If item3.SubItems.Count < 3 Then item3.SubItems.Add("")
                        item3.SubItems.Add(strFileName)
                    End If
                End If
            Next
        End If
        For Each myProcess In Process.GetProcesses
            Try
                fullpath = ""
                mWindowTitle = ""
                mModuleName = ""
                If myProcess.ProcessName = "System" Or myProcess.Id = 4 Then
                    fullpath = "System"
                    mModuleName = "System"
                End If
                If myProcess.ProcessName = "Idle" Or myProcess.Id = 0 Then
                    fullpath = "Idle"
                    mModuleName = "Idle"
                End If
                fullpath = myProcess.MainModule.FileName

                fullpath = Replace(fullpath, "\??\", "")
                mWindowTitle = myProcess.MainWindowTitle
                mModuleName = myProcess.MainModule.ModuleName
            Catch

            End Try

            myicon = ExtractIcon(IntPtr.Zero, fullpath, 0)
            If Not myicon.Equals(IntPtr.Zero) Then
                ' The icon is copied into a Bitmap before it is added, so the stored image doesn't
                ' depend on the handle destroyed right after.
                Dim mIcondraw As Drawing.Bitmap = Icon.FromHandle(myicon).ToBitmap

                Me.ImageList1.Images.Add((mIcondraw))
                DestroyIcon(myicon)
                ImageList1.Images(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count

                lvpath(Me.ImageList1.Images.Count - 1) = fullpath
                item = Me.lvTemp.Items.Add(CStr(myProcess.Id))
                Me.lvTemp.Items(Me.lvTemp.Items.Count - 1).ImageIndex = Me.ImageList1.Images.Count - 1

            Else
                item = Me.lvTemp.Items.Add(CStr(myProcess.Id))

                If fullpath = "" = False And File.Exists(fullpath) = True Then
                    Dim mFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(fullpath)
                    Dim CompName As String = mFileVersionInfo.CompanyName
                    If InStr(CompName, "Microsoft") <> 0 Or myProcess.Id = 4 Or myProcess.Id = 0 Then
                        Me.lvTemp.Items(Me.lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                ElseIf myProcess.Id = 4 Or myProcess.Id = 0 Then
                    Me.lvTemp.Items(Me.lvTemp.Items.Count - 1).ImageIndex = 0
                End If
            End If
            item.SubItems.Add(CStr(myProcess.Id))
            Dim filen As String = System.IO.Path.GetFileNameWithoutExtension(mModuleName)
            If filen = "" Then
                ' ProcessName can throw once the process has ended. filen then stays "".
                Try
                    filen = myProcess.ProcessName
                Catch
                End Try
            End If

            item.SubItems.Add(fullpath)
            item.SubItems.Add(mModuleName)
        Next

        Dim Processes() As Process
        Processes = Process.GetProcesses
        For Each PR As Process In Processes
            mBadProcesses = False
            Try
                If PR.HasExited = True Then
                    mBadProcesses = True
                End If
            Catch ex As Exception
                mBadProcesses = True
            End Try
            If mBadProcesses = False AndAlso PR.HasExited = False Then
                Try
                    For Each mModule As ProcessModule In PR.Modules
                        ' A module that fails (a directory listing or file read) is passed over,
                        ' and the process's next module starts from no score.
                        Try

                        If PR.HasExited = False Then
                            With mModule
                                strFileName = Replace(.FileName, "\??\", "")
                                ' Trim turns a Nothing publisher into "", so the length test
                                ' further down treats a missing publisher the same as an empty
                                ' one.
                                mCompany = Trim(FileVersionInfo.GetVersionInfo(strFileName).CompanyName)
                                mDescription = FileVersionInfo.GetVersionInfo(strFileName).FileDescription
                                ' A file of 2 GB or more overflows CInt. The Catch below then
                                ' resets the state, and the module is passed over.
                                Dim mFileLen As Integer = CInt(FileLen(strFileName))


                                ' A module is checked only if its path is unseen, its file is
                                ' under 2,500,000 bytes, its publisher contains none of three
                                ' names, and its module name doesn't contain "SOUNDMAN".
                                If InStr(tempString, strFileName) = 0 And mFileLen < 2500000 And InStr(mCompany, "Microsoft") = 0 And InStr(mCompany, "My Privacy Tools") = 0 And InStr(mCompany, "Hide-My-IP.com") = 0 And InStr(.ModuleName, "SOUNDMAN") = 0 Then

                                    ' InStr counts as True when nonzero, so any path containing
                                    ' ".dll" takes the DLL branch. A path containing ".exe" takes
                                    ' the EXE branch, and any other path gets no row.
                                    If (InStr(LCase(strFileName), ".dll")) Then
                                        ' A DLL is flagged when FindTextFile reports both the
                                        ' next-hook and set-hook names, or the unhook name, or
                                        ' "hook" with "keyboard", or "keylogger". Only a flagged
                                        ' DLL is scored.
                                        If (FindTextFile(.FileName, "CallNextHookEx") = True And FindTextFile(strFileName, "SetWindowsHookExA") = True) Or FindTextFile(strFileName, "UnhookWindowsHookEx") = True Or ((FindTextFile(strFileName, "hook")) = True And FindTextFile(strFileName, "keyboard") = True) Or FindTextFile(strFileName, "keylogger") = True Then
                                            Keylogger = 1
                                            ' The score adds 1 for each of three API names, 3 for
                                            ' hook with keyboard, 2 for "keylogger", 3 for
                                            ' "taskmgr.exe" and 3 for a publisher under 2
                                            ' characters. Example: a DLL matched only on
                                            ' UnhookWindowsHookEx and with no publisher scores
                                            ' 1+3=4.
                                            If FindTextFile(.FileName, "ZwQuerySystemInformation") = True Then
                                                mScore += 1
                                            End If
                                            If FindTextFile(.FileName, "SetWindowsHookExA") = True Then
                                                mScore += 1

                                            End If
                                            If FindTextFile(.FileName, "UnhookWindowsHookEx") = True Then
                                                mScore += 1

                                            End If
                                            If (FindTextFile(strFileName, "hook")) = True And FindTextFile(strFileName, "keyboard") = True Then
                                                mScore += 3

                                            End If
                                            If FindTextFile(strFileName, "keylogger") = True Then
                                                mScore += 2

                                            End If
                                            If FindTextFile(strFileName, "taskmgr.exe") Then
                                                mScore += 3
                                            End If
                                            If Len(mCompany) < 2 Then
                                                mScore += 3
                                            End If
                                            ' Mid up to the last backslash gives the folder with
                                            ' its trailing "\", so "C:\WINDOWS\x\a.dll" gives
                                            ' "C:\WINDOWS\x\". The 2 points need both fewer files
                                            ' there than SEE_MASK_INVOKEIDLIST and a path inside
                                            ' the Windows folder, compared in lowercase.
                                            Dim newDir As New DirectoryInfo(Mid(strFileName, 1, InStrRev(strFileName, "\")))
                                            If newDir.GetFiles("*.*").GetLength(0) < SEE_MASK_INVOKEIDLIST And InStr(LCase(strFileName), LCase(strWinDir)) <> 0 Then
                                                mScore += 2
                                            End If
                                        End If
                                    ElseIf (InStr(LCase(strFileName), ".exe")) Then
                                        ' EXE scores are set, not added: 5 for a key-state name
                                        ' with "Timer", and 8 for "keylogger", or "keyboard" with
                                        ' InstallHook or SetHook. When both tests match, the
                                        ' second one wins with 8.
                                        If (FindTextFile(strFileName, "GetAsyncKeyState") = True Or FindTextFile(strFileName, "GetKeyState")) And FindTextFile(strFileName, "Timer") Then
                                            mScore = 5
                                            Keylogger = 2
                                        End If
                                        If FindTextFile(strFileName, "keylogger") = True Or (FindTextFile(strFileName, "keyboard") And (FindTextFile(strFileName, "InstallHook") Or FindTextFile(strFileName, "SetHook"))) Then
                                            mScore = 8
                                            Keylogger = 2
                                        End If
                                    End If
                                    If Keylogger <> 0 And InStr(tempString, strFileName) = 0 Then
                                        Dim mdata As String = GetPageHTTP("http://www.google.com/search?hl=en&q=" + Uri.EscapeDataString(.ModuleName))

                                        ' A Google hit counts only for module names of at least 6
                                        ' characters. For example, "ab.exe" just qualifies, since
                                        ' ModuleName includes the extension.
                                        If Len(.ModuleName) >= 6 And (InStr(mdata, "symantec.com") <> 0 Or InStr(mdata, "vil.nai.com") <> 0 Or InStr(mdata, "sophos.com")) Then
                                            ExistsOnGoogle = True
                                        End If
                                        Dim item2 As ListViewItem = lvMain.Items.Add(.ModuleName, findexenames(strFileName, lvpath))
                                        ' The Tag holds the owning process ID. Driver rows get no
                                        ' Tag.
                                        lvMain.Items(lvMain.Items.Count - 1).Tag = PR.Id
                                        item2.SubItems.Add(mCompany)
                                        ' Any publisher containing "Microsoft" was excluded above,
                                        ' so the "Microsoft Corporation" test always passes and
                                        ' any Google hit rates at least High. Example: an EXE
                                        ' scoring 5 with no hit is Medium on a short page, and
                                        ' goes to a Yahoo query on a longer one. It is Low on a
                                        ' page exactly GoogleFoundThreshhold long.
                                        If mScore >= 8 And ExistsOnGoogle = True Then
                                            item2.SubItems.Add("Very High Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                                        ElseIf ExistsOnGoogle = True And mCompany <> "Microsoft Corporation" Then
                                            item2.SubItems.Add("High Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                                        ElseIf mScore >= 6 Then
                                            item2.SubItems.Add("High Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                                        ElseIf Len(mdata) < GoogleFoundThreshhold And mScore >= 3 Then
                                            item2.SubItems.Add("Medium Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.OrangeRed
                                        ElseIf Len(mdata) > GoogleFoundThreshhold Then
                                            ' Searches on the full path and looks only for
                                            ' "symantec" in the result. ExistsOnGoogle is set here
                                            ' and then cleared with the other state after the row.
                                            mdata = GetPageHTTP("http://search.yahoo.com/search?p=" + Uri.EscapeDataString(strFileName) + "&fr=yfp-t-501&toggle=1&cop=mss&ei=UTF-8")
                                            If InStr(mdata, "symantec") <> 0 Then
                                                ExistsOnGoogle = True
                                                item2.SubItems.Add("High Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Red
                                            Else
                                                item2.SubItems.Add("Low Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Green
                                            End If

                                        Else
                                            item2.SubItems.Add("Low Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = System.Drawing.Color.Green
                                        End If
                                        item2.SubItems.Add(strFileName)
                                        ' The path is recorded and the per-module state is
                                        ' cleared, so the next module starts with no score or
                                        ' flags.
                                        tempString = tempString + strFileName + ";"
                                        Keylogger = 0
                                        mScore = 0
                                        ExistsOnGoogle = False
                                        mCompany = ""
                                        strFileName = ""
                                        Application.DoEvents()
                                    End If
                                End If

                            End With
                        End If
                        Catch
                            ' Clears the state a failing module may have set, so its score or
                            ' flags don't carry over to the next module.
                            Keylogger = 0
                            mScore = 0
                            ExistsOnGoogle = False
                        End Try
                    Next
                Catch ex As Exception
                End Try
            End If
        Next

        ' StopSearch gets the completion message, and the button is turned back on only after both
        ' the driver and the module loops have finished.
        StopSearch("Keylogger Scan Complete.")
        phbKeylogger.Enabled = True
    End Sub




#End Region

End Class
