' Builds the suspicious-program list in the main form and handles the buttons that act on whatever
' list lvMain shows. The programs scan runs in two passes. The first walks every process to
' collect icons into ImageList1 and hidden rows into lvTemp, with lvpath kept at the same index as
' each image. The second walks every module of every process, scores each not-yet-listed non-DLL
' file (and any module of this program's own process) from version info, size, window title and
' two web searches, then adds a colored row to lvMain. The other buttons pick the path column by
' appState, so they depend on the view that last filled lvMain having set it.
Option Explicit On 
Imports System
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Net.Dns
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading.Thread
Imports System.Security.Principal
Imports System.Runtime.InteropServices

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'properties dialog

    Public Shared Sub ShowPropertiesDialog(ByVal Path As String)
        ' Runs the shell's "properties" verb through ShellExecuteEx, with SEE_MASK_INVOKEIDLIST so
        ' the verb goes through the item's shell menu, which opens the standard Properties sheet.
        ' A path that is neither an existing file nor an existing folder does nothing.
        If (System.IO.File.Exists(Path) = True) Or (System.IO.Directory.Exists(Path) = True) Then
            Dim SEI As New SHELLEXECUTEINFO
            ' cbSize must hold the marshaled size of the structure, or ShellExecuteEx rejects the
            ' call.
            SEI.cbSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(SHELLEXECUTEINFO))
            SEI.lpFile = Path
            SEI.nShow = SW_SHOW
            SEI.fMask = SEE_MASK_INVOKEIDLIST
            SEI.lpVerb = "properties"
            ShellExecuteEX(SEI)
        End If
    End Sub
    'search

#Region "Clicks"

    ''' <summary>
    ''' Runs entirely on the UI thread. The DoEvents calls keep the window painting during the slow
    ''' web lookups, but they also let other buttons act on lvMain while rows are still being added.
    ''' </summary>
    Private Sub phbPrograms_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phbPrograms.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        phbPrograms.Enabled = False
        StartSearch()
        lblBubble.Text = ProgramsBubbleText
        Application.DoEvents()
        ' Set before any rows exist, so the info, search and close buttons read the path from
        ' SubItems(4), the Program Location column.
        appState = ApplicationState.CLICKED_PROGRAMS
        Dim start As Integer
        lvMain.Items.Clear()
        lvTemp.Items.Clear()
        ClearProgramIcons()
        Application.DoEvents()

        Dim peTopItem As ListViewItem

        With lvMain
            .Clear()
            .Columns.Clear()
            .Columns.Add("Program Name", 130, HorizontalAlignment.Left)
            .Columns.Add("Program Description", 245, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 200, HorizontalAlignment.Left)
            .Columns.Add("Risk Level", 180, HorizontalAlignment.Left)
            ' Width 0 hides this column, but it still holds the full path that the info and search
            ' buttons read.
            .Columns.Add("Program Location", 0, HorizontalAlignment.Left)
            .View = View.Details
        End With
        Application.DoEvents()
        Dim pathtemp As String
        Dim apppath As String
        Dim apptitle As String
        Dim appmodule As String
        Dim appshortname As String
        Dim lvpath() As String
        ReDim lvpath(500)

        For Each p As Process In Process.GetProcesses

            Try
                apppath = ""
                apptitle = ""
                appmodule = ""
                If p.ProcessName = "System" Or p.Id = 4 Then
                    apppath = "System"
                    appmodule = "System"
                End If
                If p.ProcessName = "Idle" Or p.Id = 0 Then
                    apppath = "Idle"
                    appmodule = "Idle"
                End If
                apppath = p.MainModule.FileName
                ' Removes the "\??\" prefix that some paths carry, so the file checks and icon
                ' extraction get a normal path.
                apppath = Replace(apppath, "\??\", "")
                apptitle = p.MainWindowTitle
                appmodule = p.MainModule.ModuleName

            Catch
            End Try
            ' A non-zero handle means an icon was found in the file. Placeholder paths such as
            ' "System" are passed in as well.
            myicon = ExtractIcon(IntPtr.Zero, apppath, 0)
            If myicon <> 0 Then
                Dim mybit As Bitmap
                ' ToBitmap makes a copy that stays in ImageList1, so the icon handle can be
                ' destroyed right after.
                mybit = Icon.FromHandle(myicon).ToBitmap
                ImageList1.Images.Add(mybit)
                DestroyIcon(myicon)
                ' The image's Tag records which lvTemp row it belongs to. That row is the one
                ' added just below.
                ImageList1.Images(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                ' lvpath holds each path at the same index as its image in ImageList1, and is later
                ' passed to findexenames together with a path.
                lvpath(ImageList1.Images.Count - 1) = apppath

                peTopItem = lvTemp.Items.Add(CStr(p.Id))
                lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            Else
                ' Without an icon, the row gets the shared image 0 only when the publisher
                ' contains "Microsoft" or the PID is 4 or 0. Other rows get no image index.
                peTopItem = lvTemp.Items.Add(CStr(p.Id))
                If apppath <> "" And File.Exists(apppath) = True Then
                    Dim tempString As String
                    tempString = FileVersionInfo.GetVersionInfo(apppath).CompanyName
                    If InStr(tempString, "Microsoft") <> 0 Or p.Id = 4 Or p.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                Else
                    If p.Id = 4 Or p.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                End If
            End If
            peTopItem.SubItems.Add(CStr(p.Id))
            appshortname = Path.GetFileNameWithoutExtension(appmodule)
            If appshortname = "" Then
                Try
                    appshortname = p.ProcessName
                Catch
                End Try
            End If
            peTopItem.SubItems.Add(apppath)
            peTopItem.SubItems.Add(appmodule)


        Next
        Dim paths As String
        paths = ";"


        Dim proc As Integer
        proc = 0

        Dim skip As Boolean
        skip = False
        Dim copySearch As Boolean
        copySearch = False
        Dim ExistsOnYahoo As Boolean
        ExistsOnYahoo = False
        Dim ExistsOnGoogle As Boolean
        ExistsOnGoogle = False

        Dim risk As Integer
        Dim appcompany As String
        Dim progDesc As String
        Dim temp2 As String
        ' A module without a file (Mono lists its assemblies as "[In Memory] name") ends this
        ' loop, as it ends the module loops below.
        Try
            ' Collects this program's own modules whose publisher is outside the listed names into
            ' temp2. If any module's version info cannot be read, collection stops at that point.
            For Each mod1 As ProcessModule In Process.GetCurrentProcess.Modules
                pathtemp = Replace(mod1.FileName, "\??\", "")
                appcompany = FileVersionInfo.GetVersionInfo(pathtemp).CompanyName
                If InStr(appcompany, "Microsoft") = 0 And InStr(appcompany, "My Privacy Tools") = 0 And InStr(appcompany, "Hide-My-IP.com") = 0 And mod1.ModuleName <> "fsButton.dll" Then
                    temp2 = temp2 + mod1.FileName + ";"
                End If
            Next
        Catch ex As Exception
        End Try

        Dim pros() As Process
        ' A single snapshot. Processes started after this point are not scanned.
        pros = Process.GetProcesses
        For Each prc As Process In pros
            skip = False
            ' HasExited throws for processes this account cannot open, so those are skipped as
            ' well.
            Try
                If prc.HasExited = True Then skip = True
            Catch ex As Exception
                skip = True
            End Try
            If skip = False Then
                If prc.HasExited = False Then
                    Dim Row As ListViewItem

                    ' Reading Modules can throw for protected processes. The rest of that process
                    ' is then dropped, but rows already added for it stay. A module that can't be
                    ' read is passed over alone.
                    Try
                        For Each mod1 As ProcessModule In prc.Modules
                            Try

                            ' Checked again for each module, because the process may exit during
                            ' the slow web lookups for earlier modules.
                            If prc.HasExited = False Then
                                With mod1
                                    Application.DoEvents()
                                    ExistsOnYahoo = False
                                    ExistsOnGoogle = False
                                    risk = 0
                                    pathtemp = Replace(mod1.FileName, "\??\", "")
                                    ' GetVersionInfo throws if the file is missing. The inner
                                    ' Catch then passes over just this module.
                                    appcompany = FileVersionInfo.GetVersionInfo(pathtemp).CompanyName
                                    ' Only for modules loaded into this program's own process.
                                    If Process.GetCurrentProcess.Id = prc.Id Then
                                        If InStr(appcompany, "Microsoft") <> 0 Or _
                                                mod1.ModuleName = "fsButton.dll" Or appcompany = "My Privacy Tools, Inc." Or appcompany = "Hide-My-IP.com" Then
                                        Else
                                            'add it to the temp string
                                            temp2 = temp2 + mod1.ModuleName + ";"
                                        End If
                                    End If


                                    ' Modules whose publisher or name matches this list get risk 0
                                    ' and never get a row.
                                    If InStr(appcompany, "Microsoft") <> 0 Or _
                                        InStr(appcompany, "Mozilla") <> 0 Or InStr(appcompany, "Norton") <> 0 Or InStr(appcompany, "Yahoo") <> 0 _
                                        Or mod1.ModuleName = "fsButton.dll" Or appcompany = "My Privacy Tools, Inc." Or appcompany = "Hide-My-IP.com" _
                                              Or InStr(mod1.ModuleName, "SOUNDMAN") <> 0 Then
                                        risk = 0
                                    ElseIf InStr(LCase(pathtemp), ".dll") = 0 Or Process.GetCurrentProcess.Id = prc.Id Then

                                        Dim filesize As Integer

                                        ' Having any version text sets the base to 1. A file with
                                        ' none starts from 0.
                                        If FileVersionInfo.GetVersionInfo(pathtemp).ProductVersion <> "" Or FileVersionInfo.GetVersionInfo(pathtemp).Comments _
                                                <> "" Or FileVersionInfo.GetVersionInfo(pathtemp).FileDescription <> "" Then
                                            risk = 1
                                        End If
                                        progDesc = FileVersionInfo.GetVersionInfo(pathtemp).FileDescription

                                        filesize = FileLen(pathtemp)
                                        ' For example, a 40,000-byte file with version info and no
                                        ' window scores 1 + 3 + 2 = 6. That is the most these
                                        ' local checks can give, so reaching 7 always takes a
                                        ' search hit.
                                        If filesize < 50000 Then risk = risk + 3

                                        If prc.MainWindowTitle = "" Then
                                            risk = risk + 2
                                        End If

                                        ' The first module seen with a given path is scored. Later
                                        ' ones with the same path, from any process, are passed
                                        ' over.
                                        If InStr(paths, pathtemp) = 0 And appcompany <> "Hide-My-IP.com" Then

                                            Dim companyQuery As String = ""
                                            Dim findstring As String
                                            Dim pagetext As String

                                            If appcompany <> "" Then
                                                ' %22 is an encoded double quote, and "+" is a space
                                                ' in the query string. The publisher is therefore
                                                ' searched as an exact phrase after the module name.
                                                companyQuery = "+%22" + Uri.EscapeDataString(appcompany) + "%22"
                                            End If
                                            pagetext = GetPageHTTP("http://www.google.com/search?num=50&hl=en&q=" + _
                                                                        Uri.EscapeDataString(mod1.ModuleName) + companyQuery)


                                            ' The page text is only searched for the three domain
                                            ' strings, so any page containing them counts as a
                                            ' hit.
                                            If InStr(pagetext, "symantec.com") <> 0 Or _
                                            InStr(pagetext, "vil.nai.com") <> 0 Or _
                                            InStr(pagetext, "sophos.com") <> 0 Then

                                                ExistsOnGoogle = True


                                                ' Symantec together with either of the other two
                                                ' adds 7. One site alone, or the nai and sophos pair
                                                ' without symantec, adds 2.
                                                If InStr(pagetext, "symantec.com") <> 0 And _
                                                InStr(pagetext, "vil.nai.com") <> 0 Then
                                                    risk = risk + 7
                                                ElseIf InStr(pagetext, "symantec.com") <> 0 And _
                                                InStr(pagetext, "sophos.com") <> 0 Then
                                                    risk = risk + 7
                                                Else
                                                    risk = risk + 2
                                                End If

                                            End If

                                            ' For example, 6 from local checks plus 2 from the
                                            ' first search gives 8. That is below 10, so the
                                            ' second search runs. It queries the full path rather
                                            ' than the module name.
                                            If risk < 10 Then
                                                pagetext = GetPageHTTP("http://search.yahoo.com/search?" +
                                                                       "p=" + Uri.EscapeDataString(pathtemp) + "&fr=yfp-t-501&toggle=1&cop=mss&ei=UTF-8")


                                                If InStr(pagetext, "symantec.com") <> 0 Or _
                                                InStr(pagetext, "vil.nai.com") <> 0 Or _
                                                InStr(pagetext, "sophos.com") <> 0 Then
                                                    ExistsOnYahoo = True

                                                    risk = risk + 7
                                                End If

                                            End If
                                            ' findexenames gets the path and the lvpath array, and
                                            ' its result becomes the row's image index.
                                            Row = lvMain.Items.Add(mod1.ModuleName, findexenames(pathtemp, lvpath))
                                            ' The process ID in Tag is what phbClose uses to end
                                            ' the process and to remove that process's rows.
                                            lvMain.Items(lvMain.Items.Count - 1).Tag = prc.Id
                                            Row.SubItems.Add(progDesc)
                                            Row.SubItems.Add(appcompany)
                                            ' High Risk needs three things at once: a risk of at
                                            ' least 7, hits from both searches, and a file under
                                            ' 3,000,000 bytes. The second search runs only while
                                            ' risk is below 10. So a score of 1+3+2+7 = 13 from
                                            ' the first search alone leaves ExistsOnYahoo False, and the
                                            ' row ends at Caution.
                                            If risk >= 7 And ExistsOnYahoo = True And ExistsOnGoogle = True And filesize < 3000000 Then
                                                Row.SubItems.Add("High Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red
                                            ElseIf risk >= 7 Then
                                                Row.SubItems.Add("Caution")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.OrangeRed
                                            ElseIf risk >= 4 Or (risk < 4 And appcompany = "") Then
                                                Row.SubItems.Add("Medium Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Orange
                                            ElseIf risk <= 1 Then
                                                Row.SubItems.Add("Low Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Green
                                            Else
                                                Row.SubItems.Add("Low Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Green
                                            End If
                                            Row.SubItems.Add(pathtemp)
                                            ' Recorded only after the row is added, so a file that
                                            ' failed part way through scoring can be tried again
                                            ' from another process.
                                            paths = paths + pathtemp + ";"
                                            copySearch = False
                                            ' Both values are set again for each module, so
                                            ' clearing them here does not change later rows.
                                            appcompany = ""
                                            pathtemp = ""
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
            End If
        Next
        StopSearch("Suspicious Program Scan Complete.")
        ' Re-enabled only after StopSearch, so the scan cannot be restarted while rows are still
        ' being added.
        phbPrograms.Enabled = True
    End Sub

    Private Sub phbFileInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phbFileInfo.Click
        Dim total As Integer
        total = 0
        Dim Item As ListViewItem
        Dim Row2 As ListViewItem
        Dim temp As String
        ' Counts all rows, not selected ones. An empty list gets the first message, and a list
        ' with nothing selected falls through to the message at the end.
        For Each Item In lvMain.Items
            total += 1
        Next
        If total = 0 Then
            MsgBox("Please select an item to view more information.", MsgBoxStyle.Information, "Please Select An Item")
            Exit Sub
        End If

        ' The path column depends on the view: 3 for keylogger, 5 for connection and port, 4 for
        ' programs. The first selected row decides the result and ends the handler.
        For Each Row2 In lvMain.Items
            If appState = ApplicationState.CLICKED_KEYLOGGER Then
                temp = lvMain.Items(Row2.Index).SubItems(3).Text
            End If
            If appState = ApplicationState.CLICKED_CONNECTION Then
                temp = lvMain.Items(Row2.Index).SubItems(5).Text
            End If
            If appState = ApplicationState.CLICKED_PORT Then
                temp = lvMain.Items(Row2.Index).SubItems(5).Text
            End If
            If appState = ApplicationState.CLICKED_PROGRAMS Then
                temp = lvMain.Items(Row2.Index).SubItems(4).Text
            End If
            ' The System and Idle messages apply only in the connection and port views. In the
            ' programs view, those placeholders fall to the final "unable" message.
            If Row2.Selected = True And (temp = "System" Or temp = "Idle") And appState = ApplicationState.CLICKED_CONNECTION Then
                MsgBox("This connection is made directly by the Windows operating system.", MsgBoxStyle.Information, "Connection made by Windows")
                Exit Sub
            ElseIf Row2.Selected = True And (temp = "System" Or temp = "Idle") And appState = ApplicationState.CLICKED_PORT Then
                MsgBox("This port is opened directly by the Windows operating system.", MsgBoxStyle.Information, "Port opened by Windows")
                Exit Sub
            ElseIf Row2.Selected = True And InStr(temp, ":\") <> 0 Then
                ShowPropertiesDialog(temp)
                Exit Sub
            ElseIf Row2.Selected = True Then
                MsgBox("Unable to find more information about this item.", MsgBoxStyle.Information, "Unable to find more information")
                Exit Sub
            End If
        Next
        MsgBox("Please selectan item to view more information.", MsgBoxStyle.Information, "Please Select An Item")
        Exit Sub
    End Sub

    Private Sub phbCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phbCopy.Click
        Dim i As Integer
        Dim column As Integer
        Dim total As Integer
        total = 0
        Dim Item As ListViewItem
        Dim Row2 As ListViewItem
        Dim temp As String
        For Each Item In lvMain.Items
            total += 1
        Next
        If total = 0 Then
            MsgBox("There are no items to copy.", MsgBoxStyle.Information, "No Items To Copy")
            Exit Sub
        End If
        ' When this loop ends, i equals Columns.Count. With 5 columns, i is 5 and the row loop
        ' copies columns 0 to 4.
        For i = 0 To lvMain.Columns.Count - 1
            temp += lvMain.Columns(i).Text + ControlChars.Tab
        Next
        temp += ControlChars.NewLine
        For Each Row2 In lvMain.Items
            For column = 0 To i - 1
                ' Each row has the same shape as the header: tab-separated, with a trailing tab,
                ' one line per row.
                temp += lvMain.Items(Row2.Index).SubItems(column).Text + ControlChars.Tab
            Next
            temp = temp + ControlChars.NewLine
        Next
        Clipboard.SetText(temp)
        MsgBox("The current list of items has been copied to the clipboard. You may press Control-V to paste these items into a document or E-mail.", MsgBoxStyle.Information, "Items Copied")
        Exit Sub
    End Sub

    Private Sub phbSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phbSearch.Click
        Dim total As Integer
        total = 0
        Dim Item As ListViewItem
        Dim Row2 As ListViewItem
        Dim temp As String
        For Each Item In lvMain.Items
            ' Unlike the info button, this counts selected rows, and it needs exactly one.
            If Item.Selected = True Then total += 1
        Next
        If total <> 1 Then
            MsgBox("Please select one item to search online for more information.", MsgBoxStyle.Information, "Please Select One Item")
            Exit Sub
        End If
        For Each Row2 In lvMain.Items
            If appState = ApplicationState.CLICKED_KEYLOGGER Then
                temp = lvMain.Items(Row2.Index).SubItems(3).Text
            End If
            If appState = ApplicationState.CLICKED_CONNECTION Then
                temp = lvMain.Items(Row2.Index).SubItems(5).Text
            End If
            If appState = ApplicationState.CLICKED_PORT Then
                temp = lvMain.Items(Row2.Index).SubItems(5).Text
            End If
            If appState = ApplicationState.CLICKED_PROGRAMS Then
                temp = lvMain.Items(Row2.Index).SubItems(4).Text
            End If
            If Row2.Selected = True And appState = ApplicationState.CLICKED_PORT Then
                ' In the port view, the query is "port N" in quotes, where N is the first column.
                Process.Start("http://www.google.com/search?hl=en&q=%22port " + lvMain.Items(Row2.Index).SubItems(0).Text + "%22")
                Exit Sub
            ElseIf Row2.Selected = True And (InStr(temp, "\Users") <> 0 Or InStr(temp, "\Documents and") <> 0) Then
                Process.Start("http://www.google.com/search?hl=en&q=%22" + lvMain.Items(Row2.Index).SubItems(0).Text + "%22")
                Exit Sub
            Else
                ' A driver path is cut down to its file name after "\drivers\". For example,
                ' C:\Windows\System32\drivers\abc.sys becomes "\drivers\\abc.sys", because Mid
                ' starts at the last backslash.
                If InStr(LCase(temp), "\drivers\") <> 0 Then temp = "\drivers\" + Mid(temp, InStrRev(temp, "\"))
                ' The path-based search is opened only for the selected row. Rows that are not
                ' selected just pass through the loop.
                If Row2.Selected = True And (InStr(temp, ":\") <> 0 Or InStr(LCase(temp), "\drivers\") <> 0) Then
                    Process.Start("http://www.google.com/search?hl=en&q=%22" + temp + "%22")
                    Exit Sub
                End If
            End If
        Next
        Exit Sub
    End Sub

    Private Sub phbClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phbClose.Click
        Dim total As Integer
        Dim removedone As Boolean
        removedone = False
        Dim remProc As String
        total = 0
        Dim Item As ListViewItem
        Dim Row3 As ListViewItem
        Dim Row2 As ListViewItem
        For Each Item In lvMain.Items
            If Item.Selected = True Then total += 1
        Next
        ' Exactly one selected row is required.
        If total <> 1 Then
            MsgBox("Please select at least one program to close.", MsgBoxStyle.Information, "Please Select A Program")
            Exit Sub
        End If
        For Each Row3 In lvMain.Items
            ' The Tag > 0 test passes over rows with no process ID stored and PID 0.
            If Row3.Selected = True And lvMain.Items(Row3.Index).Tag > 0 Then
                ' EndProcess decides success. Only then is the row removed and its PID kept in
                ' remProc for the next loop.
                If EndProcess(lvMain.Items(Row3.Index).Tag) = True Then
                    remProc = CStr(lvMain.Items(Row3.Index).Tag)
                    lvMain.Items(Row3.Index).Remove()
                    removedone = True
                End If
            End If
        Next
        ' Removes the other rows that share the ended process's ID, such as its other listed
        ' modules.
        For Each Row2 In lvMain.Items
            If remProc = lvMain.Items(Row2.Index).Tag And removedone = True Then
                lvMain.Items(Row2.Index).Remove()
            End If
        Next

        Exit Sub

    End Sub

    Private Sub phbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phbSave.Click
        Dim total As Integer
        total = 0
        Dim i As Integer
        Dim column As Integer
        Dim f2temp As String


        Dim objSave As SaveFileDialog
        objSave = New SaveFileDialog
        Dim Item, Row2 As ListViewItem
        For Each Item In lvMain.Items
            total = total + 1
        Next

        If total = 0 Then
            MsgBox("There are no items to save.", MsgBoxStyle.Information, "No Items To Save")
            Exit Sub
        End If

        ' The dialog opens in the program's own folder, and only an OK result continues.
        objSave.InitialDirectory = Application.StartupPath
        objSave.Filter = "Text Files (*.txt)|*.txt|All files (*.*)|*.*"
        Dim result As DialogResult = objSave.ShowDialog()
        If result <> DialogResult.OK Then Exit Sub

        ' Builds the same tab-separated text as the copy button, including the header line.
        For i = 0 To lvMain.Columns.Count - 1
            f2temp = f2temp + lvMain.Columns(i).Text + ControlChars.Tab
        Next
        f2temp = f2temp + ControlChars.NewLine
        For Each Row2 In lvMain.Items
            For column = 0 To i - 1
                f2temp = f2temp + lvMain.Items(Row2.Index).SubItems(column).Text + ControlChars.Tab
            Next
            f2temp = f2temp + ControlChars.NewLine
        Next

        Try
            ' CreateText replaces a file that the user chose to overwrite.
            Dim file As StreamWriter = System.IO.File.CreateText(objSave.FileName)
            file.Write(f2temp)
            file.Flush()
            file.Close()
        Catch ex As Exception
            MsgBox("The items could not be saved." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Items Not Saved")
        End Try
        Exit Sub
    End Sub
#End Region

    ''' <summary>
    ''' Returns the text after the last backslash. For example, "C:\a\b.exe" gives "b.exe". A path
    ''' with no backslash, or one ending in a backslash, gives "".
    ''' </summary>
    Private Function GetFileName(ByVal thepath As String) As String
        Try
            If InStrRev(thepath, "\") <> 0 Then
                Return Mid(thepath, 1 + InStrRev(thepath, "\"))
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If appState = ApplicationState.CLICKED_PORT Then
        End If
    End Sub

    ''' <summary>
    ''' Moves picSearch back and forth along a fixed row. Traced from SearchLocation 0, it steps up
    ''' by 2 until it passes 16, then steps down while the picture moves left, so Left swings
    ''' between about 4 and 22.
    ''' </summary>
    Private Sub tmrSearch_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSearch.Tick
        Dim temp As Integer
        temp = picSearch.Left
        picSearch.Left = SearchLocation + 4
        picSearch.Top = 18
        ' Comparing the old Left with the new one tells which way the picture is moving, so it
        ' keeps heading left until SearchLocation drops below 2.
        If (SearchLocation > 16 Or temp > picSearch.Left) And SearchLocation >= 2 Then
            SearchLocation -= 2
        Else
            SearchLocation += 2
        End If
        picSearch.Visible = True
    End Sub

    Private Sub PictureHoverButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureHoverButton1.Click
        Try
            ' Opens HELP.chm from the program folder with its default handler. A missing file or
            ' failed launch is ignored.
            Process.Start(Application.StartupPath & "\HELP.chm")
        Catch ex As Exception
        End Try
    End Sub

End Class
