' Rates the modules loaded by running processes for risk and lists them with their icons, and also
' offers port-name lookups. The scan button first builds lvTemp with one row per process and puts
' each process icon into ImageList1. It records the file path behind each icon in itemsArr, at the
' same index as the image. A second pass walks every live process's modules and scores each file
' that is not a DLL and not from one of the listed companies, using file size, window title and
' two web searches. It then adds a row to lvMain whose image is found by matching the module path
' against itemsArr.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Environment
Imports System.Management
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Principal
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form
#Region "Accessing Icons"
	'Add System.Drawing instance to get the current icon for the file

    ''' <summary>
    ''' Drops the program icons that an earlier scan added, so that a scan's icons start again
    ''' after the designer's images and their indexes stay within its 501-slot path array.
    ''' </summary>
    Private Sub ClearProgramIcons()
        ' Removing at the fixed index designerImages repeatedly takes off the first program icon
        ' each time; with 5 designer images and 12 in all, seven removals leave the 5.
        Do While ImageList1.Images.Count > designerImages
            ImageList1.Images.RemoveAt(designerImages)
        Loop
    End Sub
#End Region


    ''' <summary>
    ''' This is a linear search that returns the first matching index; an unmatched path also yields
    ''' 0, so its row shows image 0.
    ''' </summary>
    Function findexenames(ByVal theexenames As String, ByVal exenames As System.Array) As Integer
        Dim i As Integer
        For i = 0 To UBound(exenames)
            If exenames.GetValue(i) = theexenames Then
                Return i
            End If
        Next i
        Return 0
    End Function


    ''' <summary>
    ''' Entries have the form "port:name", and the colon in the prefix stops "80" from matching
    ''' "8080:...". Only the text between the first and second colon is returned, and an entry with
    ''' an empty name is passed over in favour of later entries.
    ''' </summary>
    Function findportinarray(ByVal theport As String, ByVal allportdata As System.Array) As String
        Dim tmpstring(1) As String
        For i = 0 To UBound(allportdata)
            If allportdata.GetValue(i).ToString.StartsWith(theport & ":") Then
                tmpstring = Split(allportdata.GetValue(i), ":")
                If tmpstring(1) <> "" Then
                    Return tmpstring(1)
                End If
            End If
        Next i
        Return "Unknown Port"
    End Function

    ''' <summary>
    ''' This matches the same way as findportinarray but returns "" when nothing matches, so callers
    ''' can test for an empty result instead of a label.
    ''' </summary>
    Function findbadportinarray(ByVal theport As String, ByVal badportdata As System.Array) As String
        Dim tmpstring(1) As String
        For i = 0 To UBound(badportdata)
            If badportdata.GetValue(i).ToString.StartsWith(theport & ":") Then
                tmpstring = Split(badportdata.GetValue(i), ":")
                If tmpstring(1) <> "" Then
                    Return tmpstring(1)
                End If
            End If
        Next i
        Return ""
    End Function

    Private Sub lvMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvMain.MouseDown

        ' Only a right click opens the menu; the selection test has no body, so the menu opens at
        ' the click point whatever is selected.
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If lvMain.SelectedItems.Count = 1 Then


        End If


        mnuOptions.Show(CType(sender, Control), New Point(e.X, e.Y))


    End Sub

    ''suspicious scan
    Private Sub btnSuspicious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSuspicious.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        btnSuspicious.Enabled = False
        lvMain.Items.Clear()
        Dim thename As String
        lvTemp.Items.Clear()
        ClearProgramIcons()
        With lvMain
            ' Clear removes the remaining columns as well as the items, so the columns are rebuilt
            ' for this view.
            .Clear()
            .Columns.Clear()
            .Columns.Add("Program Name", 245, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 175, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 400, HorizontalAlignment.Left)
            .Columns.Add("Risk Level", 300, HorizontalAlignment.Left)
            .View = View.Details
        End With
        ' Indexed by ImageList1 image index: each slot holds the path whose icon sits at that
        ' index, read back by findexenames.
        Dim itemsArr(500) As String

        For Each theprocess As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses()
            Dim apath As String = ""
            Dim awindowtitle As String = ""
            Dim anameitem As String = ""
            Try
                ' MainModule throws for System and Idle, so these placeholders survive in the
                ' Catch; other processes that throw keep apath and anameitem as "".
                If theprocess.ProcessName = "System" Or theprocess.Id = 4 Then
                    apath = "System"
                    anameitem = "System"
                End If

                If theprocess.ProcessName = "Idle" Or theprocess.Id = 0 Then
                    apath = "Idle"
                    anameitem = "Idle"
                End If

                apath = theprocess.MainModule.FileName
                ' This strips the native "\??\" prefix so that File.Exists and the icon lookup get
                ' a plain Win32 path.
                apath = Replace(apath, "\??\", "")

                awindowtitle = theprocess.MainWindowTitle
                anameitem = theprocess.MainModule.ModuleName
            Catch
            End Try

            ' A zero handle means no icon came back, and these processes get image 0 or no image
            ' instead of a new list entry.
            myicon = ExtractIcon(IntPtr.Zero, apath, 0)

            Dim lv As ListViewItem
            If myicon = IntPtr.Zero Then

                lv = lvTemp.Items.Add(theprocess.Id)

                If apath <> "" And System.IO.File.Exists(apath) Then


                    Dim theversion As String
                    theversion = FileVersionInfo.GetVersionInfo(apath).CompanyName

                    ' Files whose company name contains "Microsoft", and PIDs 4 and 0, are marked
                    ' with image 0.
                    If InStr(theversion, "Microsoft") <> 0 Or theprocess.Id = 4 Or theprocess.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If

                Else
                    If theprocess.Id = 4 Or theprocess.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If

                End If


            Else
                theicon = System.Drawing.Icon.FromHandle(myicon)
                ImageList1.Images.Add(theicon)
                DestroyIcon(myicon)
                ' The Tag is set before the row is added, so lvTemp.Items.Count equals the index
                ' of the row this image belongs to.
                ImageList1.Images.Item(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                ' The path is stored at the new image's index, which keeps itemsArr aligned with
                ' ImageList1 for the later lookup.
                itemsArr(ImageList1.Images.Count - 1) = apath
                lv = lvTemp.Items.Add(theprocess.Id)

                lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            End If

            With lv
                ' lvTemp rows hold the PID as text, then the PID, path and module name as
                ' subitems.
                .SubItems.Add(theprocess.Id)
                thename = System.IO.Path.GetFileNameWithoutExtension(anameitem)
                If thename = "" Then thename = theprocess.ProcessName
                .SubItems.Add(apath)
                .SubItems.Add(anameitem)
            End With

        Next theprocess

        Dim allfiles As String
        ' This is a semicolon-delimited list of files already shown, searched with InStr so each
        ' path is listed once per scan.
        allfiles = ";"
        Dim x2 As Integer = 0
        Dim aprocessexited As Boolean = False
        Dim ishidden As Boolean = False
        Dim ExistsOnYahoo As Boolean = False
        Dim ExistsOnGoogle As Boolean = False
        For Each prc As Process In System.Diagnostics.Process.GetProcesses
            aprocessexited = False
            Try
                ' HasExited throws for processes the caller may not query, and such processes are
                ' treated as exited and skipped.
                If prc.HasExited Then aprocessexited = True
            Catch ex As Exception
                aprocessexited = True
            End Try
            If aprocessexited = False AndAlso prc.HasExited = False Then


                Dim lvItem As System.Windows.Forms.ListViewItem


                Dim m As ProcessModule
                ' An exception on reading the modules ends the scan of this process; one on a
                ' module passes over that module alone. Other processes still get scanned.
                Try
                    For Each m In prc.Modules
                        Try
                        If prc.HasExited = False Then
                            With m
                                ' Each module can involve two blocking web requests, so DoEvents
                                ' keeps the form painting between them.
                                Application.DoEvents()
                                ExistsOnYahoo = False
                                ExistsOnGoogle = False
                                Dim riskfactor As Integer = 0

                                Dim thepath As String
                                Dim thecompanyname As String
                                Dim thefiledescription As String
                                thepath = Replace(.FileName, "\??\", "")
                                thecompanyname = FileVersionInfo.GetVersionInfo(thepath).CompanyName

                                ' Modules from these companies score 0 and are never listed,
                                ' because listing happens only in the ElseIf branch below, which
                                ' also skips any path containing ".dll".
                                If InStr(thecompanyname, "Microsoft") <> 0 Or InStr(thecompanyname, "Mozilla") <> 0 Or InStr(thecompanyname, "Norton") <> 0 Or InStr(thecompanyname, "Yahoo") <> 0 Then  'well known companies
                                    riskfactor = 0

                                ElseIf InStr(LCase(thepath), ".dll") = 0 Then  'its not a dll

                                    ' Having any of these version fields adds 1.
                                    If FileVersionInfo.GetVersionInfo(thepath).ProductVersion <> "" Or FileVersionInfo.GetVersionInfo(thepath).Comments <> "" Or FileVersionInfo.GetVersionInfo(thepath).FileDescription <> "" Then

                                        riskfactor = 1

                                    End If

                                    thefiledescription = FileVersionInfo.GetVersionInfo(thepath).FileDescription


                                    Dim lengthofasm As Integer
                                    lengthofasm = FileLen(thepath)
                                    ' The size penalty and the window-title penalty apply to every
                                    ' module of the process alike. For example, a 40000-byte file
                                    ' with no version info in a windowless process scores 3 + 2 =
                                    ' 5, which is Medium Risk if neither search hits.
                                    If lengthofasm < 50000 Then

                                        riskfactor = riskfactor + 3
                                    End If
                                    'doesnt have a main window
                                    If prc.MainWindowTitle = "" Then
                                        riskfactor = riskfactor + 2
                                    End If

                                    If InStr(allfiles, thepath) = 0 Then 'checks for duplication

                                        Dim companyQuery As String = ""
                                        ' "+%22...%22" adds the company name as a quoted phrase to
                                        ' the query.
                                        If thecompanyname <> "" Then companyQuery = "+%22" & Uri.EscapeDataString(thecompanyname) & "%22"

                                        Dim pagetext As String
                                        pagetext = GetPageHTTP("http://www.google.com/search?num=50&hl=en&q=" & Uri.EscapeDataString(.ModuleName) & companyQuery)
                                        If InStr(pagetext, "symantec.com") <> 0 Or InStr(pagetext, "vil.nai.com") <> 0 Or InStr(pagetext, "sophos.com") <> 0 Then
                                            ExistsOnGoogle = True

                                            ' Symantec together with either other domain adds 7;
                                            ' any other combination of hits, such as sophos.com
                                            ' alone, adds 2.
                                            If InStr(pagetext, "symantec.com") <> 0 And InStr(pagetext, "vil.nai.com") <> 0 Then
                                                riskfactor = riskfactor + 7


                                            ElseIf InStr(pagetext, "symantec.com") <> 0 And InStr(pagetext, "sophos.com") <> 0 Then
                                                riskfactor = riskfactor + 7


                                            Else
                                                riskfactor = riskfactor + 2
                                            End If

                                        End If

                                        ' The second search is skipped once the score reaches 10.
                                        ' For example, 1 + 3 + 2 + 7 = 13 after the first search
                                        ' leaves ExistsOnYahoo False, so that module can reach
                                        ' Caution Risk at most.
                                        If riskfactor < 10 Then
                                            pagetext = GetPageHTTP("http://search.yahoo.com/search?p=" & Uri.EscapeDataString(thepath) & "&fr=yfp-t-501&toggle=1&cop=mss&ei=UTF-8")
                                            If InStr(pagetext, "symantec.com") <> 0 Or InStr(pagetext, "vil.nai.com") <> 0 Or InStr(pagetext, "sophos.com") <> 0 Then
                                                ExistsOnYahoo = True
                                                riskfactor = riskfactor + 7
                                            End If
                                        End If


                                        'show

                                        lvItem = lvMain.Items.Add(.ModuleName, findexenames(thepath, itemsArr))


                                        lvItem.SubItems.Add(thecompanyname)
                                        lvItem.SubItems.Add(thepath)


                                        ' The second search adds 7 whenever ExistsOnYahoo is set,
                                        ' so High Risk in practice needs hits in both searches and
                                        ' a file smaller than 3000000 bytes.
                                        If riskfactor >= 7 And ExistsOnYahoo = True And ExistsOnGoogle = True And lengthofasm < 3000000 Then
                                            lvItem.SubItems.Add("High Risk")
                                            ' Items.Count - 1 is the row just added by Items.Add
                                            ' above.
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red

                                        ElseIf riskfactor >= 7 Then
                                            ' Scores of 7 and up that miss the High Risk test land
                                            ' here; scores of 4 to 6 give Medium and anything
                                            ' lower gives Low.
                                            lvItem.SubItems.Add("Caution Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.OrangeRed

                                        ElseIf riskfactor >= 4 Then
                                            lvItem.SubItems.Add("Medium Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Orange


                                        Else
                                            lvItem.SubItems.Add("Low Risk")
                                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Green


                                        End If

                                        ' Only files that reached a row are recorded, so a file
                                        ' skipped by the company or ".dll" tests is tested again
                                        ' in each process that loads it.
                                        allfiles = allfiles & thepath & ";"
                                        ishidden = False
                                        thecompanyname = ""
                                        thepath = ""
                                        Application.DoEvents()

                                    End If


                                End If
                            End With
                        End If
                        Catch
                        End Try
                    Next
                Catch ehh As Exception

                End Try

            End If
        Next prc
        ' The button comes back on only after both passes have finished.
        btnSuspicious.Enabled = True
    End Sub

    
End Class
