' Builds a report in lvMain from one of two scans. The keylogger scan lists loaded kernel drivers
' and process modules that look suspicious, and rates each one from web search results. The port
' scan lists netstat connections together with the process that owns each one. Both scans first
' fill lvTemp with one row per running process and fill ImageList1 with icons, keeping exenames in
' step with the image list so findexenames can pick an icon for a path. GetPageHTTP supplies every
' web page as text and returns Nothing on failure. Each handler disables its button during the
' scan and re-enables it at the end.
Imports System.Net
Imports System.IO
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub btnKeylogger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnKeylogger.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        btnKeylogger.Enabled = False
        ' Clear listview's items.
        lvMain.Items.Clear()
        lvTemp.Items.Clear()
        ClearProgramIcons()

        Dim item As ListViewItem
        Dim process As Process
        Dim theprocessname As String
        Dim thewindowtitle As String
        Dim themodulename As String
        Dim processes() As Process
        Dim procstatus As Boolean
        ' dontscan holds every module path already reported, joined by ";", so a module loaded by
        ' several processes is listed only once.
        Dim dontscan As String
        dontscan = ";"
        With lvMain
            .Clear()
            .Columns.Clear()
            .Columns.Add("Program Name", 245, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 175, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 400, HorizontalAlignment.Left)
            .Columns.Add("Risk Level", 300, HorizontalAlignment.Left)
            .View = View.Details
        End With
        ' exenames(i) is the executable path whose icon sits at ImageList1 index i; it has 501
        ' slots, indexes 0 to 500.
        Dim exenames(500) As String
        ' Keylogger is 0 for no match, 1 for a DLL matching the hook-function strings, and 2 for
        ' an EXE matching key-state polling plus "Timer"; it is reset to 0 after each report.
        Dim Keylogger As Integer
        Keylogger = 0
        procstatus = False
        Dim ExistsOnGoogle As Boolean
        ExistsOnGoogle = False
        Dim system32dir As String
        system32dir = Environment.SystemDirectory()

        Dim WinDir As String
        WinDir = Environment.GetEnvironmentVariable("WINDIR")
        WinDir = WinDir + "\"
        ' The driver pass runs only when GetKernelModeProcesses() returns True; otherwise only the
        ' process-module scan below runs.
        If GetKernelModeProcesses.GetKernelModeProcesses() Then
            ' Get the list of loaded drivers

            Dim cDrivers As Integer = GetKernelModeProcesses.GetNumDrives()

            ' For each driver, get the drvName, name, and driverPath
            Dim index As Integer
            Dim driverPath As StringBuilder
            Dim drvName As StringBuilder
            Dim name As StringBuilder

            Dim bufSize As Integer = 1024

            Dim founddriver As String
            Dim foundinstall As String
            For index = 0 To (cDrivers - 1)

                Dim BaseAddress As IntPtr = Nothing
                ' Initialize StringBuilders that we send to GetDriverInfo() to receives "name"
                ' for the driver and path to the driver and driver file name
                driverPath = New StringBuilder(bufSize)
                drvName = New StringBuilder(bufSize)
                name = New StringBuilder(bufSize)
                ' Fresh builders are made on each pass so text from the previous driver never
                ' carries over; a driver whose info call returns False gets no row.
                If GetKernelModeProcesses.GetDriverInfo(index, BaseAddress, drvName, driverPath, name) Then
                    founddriver = name.ToString()
                    ' Replace compares case-sensitively by default, so both spellings of each
                    ' prefix are replaced. For example, "\SystemRoot\system32\drivers\foo.sys"
                    ' with WinDir "C:\Windows\" becomes "C:\Windows\system32\drivers\foo.sys".
                    If founddriver.StartsWith("\Windows\") Or founddriver.StartsWith("\WINDOWS\") Then
                        founddriver = Replace(founddriver, "\Windows\", WinDir)
                        founddriver = Replace(founddriver, "\WINDOWS\", WinDir)
                    ElseIf founddriver.StartsWith("\SystemRoot\") Or founddriver.StartsWith("\SYSTEMROOT\") Then
                        founddriver = Replace(founddriver, "\SystemRoot\", WinDir)
                        founddriver = Replace(founddriver, "\SYSTEMROOT\", WinDir)
                    End If
                    ' Strips the "\??\" prefix, so "\??\C:\x\foo.sys" becomes "C:\x\foo.sys".
                    founddriver = Replace(founddriver, "\??\", "")
                    ' foundinstall is the text of the quoted Yahoo query. For drivers under
                    ' system32\drivers it is that folder plus driverPath's text, e.g.
                    ' "system32\drivers\foo.sys"; for any other driver it is the full path.
                    If InStr(LCase(founddriver), "system32\drivers\") Then
                        foundinstall = "system32\drivers\" & driverPath.ToString()
                    Else
                        foundinstall = founddriver
                    End If
                    Application.DoEvents()
                    ' A name with no drive colon, such as "foo.sys", is taken to live in the
                    ' system drivers folder and becomes system32dir & "\drivers\foo.sys".
                    If InStr(founddriver, ":") = 0 Then founddriver = system32dir & "\drivers\" & founddriver
                    ' A driver whose file is missing is listed with publisher "Unknown". Names
                    ' starting with "dump" are left out here, and names starting with "dump_" are
                    ' also left out when the file exists.
                    If Not File.Exists(founddriver) And Not driverPath.ToString.StartsWith("dump") Then
                        item = lvMain.Items.Add(driverPath.ToString, 1)
                        item.SubItems.Add("Unknown")
                        item.SubItems.Add(founddriver)
                        Dim Thesource As String
                        Thesource = GetPageHTTP("http://www.google.com/search?hl=en&q=" & Uri.EscapeDataString(driverPath.ToString))

                        ' A failed fetch returns Nothing, whose Len is 0, so it counts as below
                        ' GoogleFoundThreshhold. A short result page, or one naming any of the
                        ' three listed domains, gives Very High Risk, and Continue For then skips
                        ' the Yahoo check.
                        If Len(Thesource) < GoogleFoundThreshhold Or InStr(Thesource, "symantec.com") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com") Then
                            item.SubItems.Add("Very High Risk")
                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red
                            Continue For
                        End If
                        ' A name under 5 characters, or a Yahoo page at or below
                        ' YahooFoundThreshhold, leaves the row with no risk column.
                        If Len(driverPath.ToString) < 5 Then Continue For
                        Thesource = GetPageHTTP("http://search.yahoo.com/search?p=%22" & Uri.EscapeDataString(foundinstall) & "%22")
                        If Len(Thesource) <= YahooFoundThreshhold Then Continue For
                        ' On the Yahoo page, any of the listed domains gives Confirmed High Risk;
                        ' otherwise the row is rated Low Risk.
                        If InStr(Thesource, "symantec.com") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com") Then
                            item.SubItems.Add("Confirmed High Risk")
                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red
                        Else
                            item.SubItems.Add("Low Risk")
                            lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Green
                        End If

                    Else
                        If driverPath.ToString.StartsWith("dump_") Then Continue For
                        Dim CompanyName1 As String
                        ' An existing driver file is judged by the publisher in its version
                        ' resource. A publisher containing any of the six listed names means no
                        ' row is added. InStr on Nothing returns 0, so a file with no publisher
                        ' passes this filter.
                        CompanyName1 = FileVersionInfo.GetVersionInfo(founddriver).CompanyName
                        If InStr(CompanyName1, "Microsoft") = 0 And InStr(CompanyName1, "Kaspersky") = 0 And InStr(CompanyName1, "Norton") = 0 And InStr(CompanyName1, "Zone") = 0 And InStr(CompanyName1, "McAfee") = 0 And InStr(CompanyName1, "Roxio") = 0 Then
                            item = lvMain.Items.Add(driverPath.ToString, 1)
                            If Len(CompanyName1) >= 2 Then
                                item.SubItems.Add(CompanyName1)
                            Else
                                item.SubItems.Add("Unknown")
                            End If
                            item.SubItems.Add(founddriver)
                            Dim Thesource As String
                            ' The query pairs the driver name with the quoted publisher;
                            ' If(CompanyName1, "") turns a missing publisher into an empty string.
                            Thesource = GetPageHTTP("http://www.google.com/search?hl=en&q=" & Uri.EscapeDataString(driverPath.ToString) & "+%22" & Uri.EscapeDataString(If(CompanyName1, "")) & "%22")

                            ' And binds tighter than Or, so this test is true for a short page,
                            ' for a page with that first domain that also contains "writeup.jsp",
                            ' or for a page with either of the other two domains. The inner test
                            ' repeats only the domain part: a domain hit gives Confirmed High
                            ' Risk, and a short page alone gives Medium Risk.
                            If Len(Thesource) < GoogleFoundThreshhold Or InStr(Thesource, "symantec.com") <> 0 And InStr(Thesource, "writeup.jsp") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com") Then
                                If InStr(Thesource, "symantec.com") <> 0 And InStr(Thesource, "writeup.jsp") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com") Then
                                    item.SubItems.Add("Confirmed High Risk")
                                    lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red
                                Else
                                    item.SubItems.Add("Medium Risk")
                                    lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Orange
                                End If
                            Else
                                ' Apart from the "writeup.jsp" requirement, this is the same Yahoo
                                ' fallback as for missing files, and rows stay unrated under the
                                ' same two conditions.
                                If Len(driverPath.ToString) < 5 Then Continue For
                                Thesource = GetPageHTTP("http://search.yahoo.com/search?p=%22" & Uri.EscapeDataString(foundinstall) & "%22")
                                If Len(Thesource) <= YahooFoundThreshhold Then Continue For
                                If InStr(Thesource, "symantec.com") <> 0 And InStr(Thesource, "writeup.jsp") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com") Then
                                    item.SubItems.Add("Confirmed High Risk")
                                    lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red
                                Else
                                    item.SubItems.Add("Low Risk")
                                    lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Green
                                End If
                            End If

                        End If
                    End If
                End If

            Next
        End If
        ' End kernel-mode processes
        For Each process In Process.GetProcesses()
            Try
                theprocessname = ""
                thewindowtitle = ""
                themodulename = ""
                ' For System (id 4) and Idle (id 0), these names survive when reading MainModule
                ' below throws, because the empty Catch skips the later assignments. For any other
                ' process whose MainModule can't be read, the names stay "".
                If process.ProcessName = "System" Or process.Id = 4 Then
                    theprocessname = "System"
                    themodulename = "System"
                End If
                If process.ProcessName = "Idle" Or process.Id = 0 Then
                    theprocessname = "Idle"
                    themodulename = "Idle"
                End If
                theprocessname = process.MainModule.FileName
                theprocessname = Replace(theprocessname, "\??\", "")
                thewindowtitle = process.MainWindowTitle
                themodulename = process.MainModule.ModuleName
            Catch
            End Try
            ' ExtractIcon returns 0 when it finds no icon, including for an empty path. In that
            ' case the row gets image 0 only for a Microsoft-published executable or for System or
            ' Idle; every other row gets no image.
            myicon = ExtractIcon(IntPtr.Zero, theprocessname, 0)
            If myicon <> 0 Then
                theicon = System.Drawing.Icon.FromHandle(myicon)
                ImageList1.Images.Add(theicon)
                DestroyIcon(myicon)
                ' The image Tag records which lvTemp row the icon belongs to, and exenames stores
                ' the path at the same image index for findexenames.
                ImageList1.Images(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                exenames(ImageList1.Images.Count - 1) = theprocessname
                ' lvTemp row layout used by the port scan: Text is the process id, SubItems(1)
                ' repeats the id, SubItems(2) is the full path and SubItems(3) is the module name.
                item = lvTemp.Items.Add(process.Id)
                lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            Else
                item = lvTemp.Items.Add(process.Id)
                If theprocessname <> "" And System.IO.File.Exists(theprocessname) Then
                    Dim CompanyName1 As String
                    CompanyName1 = FileVersionInfo.GetVersionInfo(theprocessname).CompanyName
                    If InStr(CompanyName1, "Microsoft") <> 0 Or process.Id = 4 Or process.Id = 0 Then lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                Else
                    If process.Id = 4 Or process.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                End If
            End If
            item.SubItems.Add(process.Id)
            Dim exefilename As String = System.IO.Path.GetFileNameWithoutExtension(themodulename)
            If exefilename = "" Then
                exefilename = process.ProcessName
            End If
            item.SubItems.Add(theprocessname)
            item.SubItems.Add(themodulename)
        Next
        ' This second snapshot is taken after the driver pass. A process whose HasExited throws
        ' (as it can for processes this one may not query) is handled like an exited process and
        ' skipped.
        processes = Process.GetProcesses()
        Dim theprocess As Process
        For Each theprocess In processes
            procstatus = False
            Try
                If theprocess.HasExited Then
                    procstatus = True
                End If
            Catch realerror As Exception
                procstatus = True
            End Try
            If Not procstatus AndAlso Not theprocess.HasExited Then
                Try
                    ' If enumerating Modules throws, the outer Catch drops the rest of that
                    ' process's modules.
                    For Each module1 As ProcessModule In theprocess.Modules
                        ' A module whose file or version can't be read is passed over, and the
                        ' process's other modules are still scanned.
                        Try
                        If Not theprocess.HasExited Then

                            Dim modFileName As String
                            Dim actualcompany As String
                            Dim actualdesc As String
                            Dim actualsize As Integer
                            With module1
                                modFileName = Replace(.FileName, "\??\", "")
                                actualcompany = FileVersionInfo.GetVersionInfo(modFileName).CompanyName
                                actualdesc = FileVersionInfo.GetVersionInfo(modFileName).FileDescription
                                actualsize = FileLen(modFileName)
                                ' A module is examined only if it is not yet reported, is under
                                ' 2,500,000 bytes, and has no "Microsoft" in its publisher. If
                                ' FileLen or the version read throws, the per-module Catch skips
                                ' that module.
                                If InStr(dontscan, modFileName) = 0 And actualsize < 2500000 And InStr(actualcompany, "Microsoft") = 0 Then

                                    ' The kind is chosen by substring: ".dll" anywhere in the
                                    ' lowercased path gets the hook tests, otherwise ".exe" gets
                                    ' the polling test, and any other module is never flagged. For
                                    ' example, "C:\x\kb.dll" for which FindTextFile reports
                                    ' "UnhookWindowsHookEx" sets Keylogger = 1.
                                    If InStr(LCase(modFileName), ".dll") Then
                                        If (FindTextFile(.FileName, "CallNextHookEx") And FindTextFile(modFileName, "SetWindowsHookExA")) Or _
                                            FindTextFile(modFileName, "UnhookWindowsHookEx") Or _
                                          (FindTextFile(modFileName, "hook") And FindTextFile(modFileName, "keyboard")) Or _
                                            FindTextFile(modFileName, "keylogger") Then
                                            Keylogger = 1
                                        End If
                                    ElseIf InStr(LCase(modFileName), ".exe") Then

                                        If (FindTextFile(modFileName, "GetAsyncKeyState") Or FindTextFile(modFileName, "GetKeyState")) And FindTextFile(modFileName, "Timer") Then
                                            Keylogger = 2
                                        End If
                                    End If
                                    If Keylogger <> 0 Then
                                        If InStr(dontscan, modFileName) = 0 Then

                                            Dim Thesource As String
                                            ' The search uses the module name only; a domain hit
                                            ' counts only when that name has at least 6
                                            ' characters.
                                            Thesource = GetPageHTTP("http://www.google.com/search?hl=en&q=" & Uri.EscapeDataString(.ModuleName))
                                            If Len(.ModuleName) >= 6 And (InStr(Thesource, "symantec.com") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com")) Then
                                                ExistsOnGoogle = True
                                            End If
                                            item = lvMain.Items.Add(.ModuleName, findexenames(modFileName, exenames))
                                            item.SubItems.Add(actualcompany)
                                            item.SubItems.Add(modFileName)
                                            If ExistsOnGoogle Then
                                                item.SubItems.Add("Confirmed High Risk")
                                                lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red

                                            Else
                                                ' With no domain hit, the length of the Google page
                                                ' picks the rating. Under 8000 characters gives
                                                ' "Unknown Program" in the default colour, and 8000
                                                ' to 9000 inclusive gives Probably Low Risk; for
                                                ' example, a length of 8500 is Probably Low Risk.
                                                ' Over 9000, a Yahoo search on the full path
                                                ' decides.
                                                If Len(Thesource) < 8000 Then
                                                    item.SubItems.Add("Unknown Program")
                                                ElseIf Len(Thesource) > 9000 Then
                                                    Thesource = GetPageHTTP("http://search.yahoo.com/search?p=" & Uri.EscapeDataString(modFileName) & "&fr=yfp-t-501&toggle=1&cop=mss&ei=UTF-8")
                                                    If InStr(Thesource, "symantec.com") <> 0 Or InStr(Thesource, "vil.nai.com") <> 0 Or InStr(Thesource, "sophos.com") <> 0 Then
                                                        ExistsOnGoogle = True
                                                        item.SubItems.Add("Confirmed High Risk")
                                                        lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Red
                                                    ElseIf Len(Thesource) > 50000 Then 'yahoo page length
                                                        item.SubItems.Add("Low Risk")
                                                        lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.Green
                                                    End If
                                                Else
                                                    item.SubItems.Add("Probably Low Risk")
                                                    lvMain.Items(lvMain.Items.Count - 1).ForeColor = Color.DarkSeaGreen
                                                End If
                                            End If

                                            ' Adding the path to dontscan keeps later processes
                                            ' from reporting it again, and the flags are reset so
                                            ' the next module starts clear.
                                            dontscan = dontscan & modFileName & ";"
                                            Keylogger = 0
                                            ExistsOnGoogle = False
                                            actualcompany = ""
                                            modFileName = ""
                                            Application.DoEvents()
                                        End If
                                    End If
                                End If
                            End With
                        End If
                        Catch
                        End Try
                    Next
                Catch RealProblem As Exception
                End Try
            End If
        Next
        btnKeylogger.Enabled = True
    End Sub


    ''' <summary>
    ''' Sends a GET request with an 8000 ms timeout and returns the whole body as a string. Any
    ''' exception ends in the outer empty Catch, so on failure the function returns Nothing.
    ''' </summary>
    Private Function GetPageHTTP(ByVal URL As String) As String
        Try
            Dim webResponse As HttpWebResponse = Nothing
            Dim reader As StreamReader = Nothing
            Try
                ' Create a 'HttpWebRequest' object for the specified url.
                Dim myHttpWebRequest As HttpWebRequest = DirectCast(WebRequest.Create(URL), HttpWebRequest)
                myHttpWebRequest.UserAgent = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.1; SV1)"
                myHttpWebRequest.Timeout = 8000
                webResponse = DirectCast(myHttpWebRequest.GetResponse(), HttpWebResponse)
                reader = New StreamReader(webResponse.GetResponseStream())
                GetPageHTTP = reader.ReadToEnd()
            Catch thewebexception As WebException
                ' An error status still carries a response, which must be closed like any other.
                webResponse = thewebexception.Response
                ' Rethrowing lets Finally close the error response before the outer Catch absorbs
                ' the failure.
                Throw
            Catch thewebexception As Exception
                Throw thewebexception
            Finally
                webResponse.Close()
                reader.Close()
            End Try
        Catch theerror As Exception
        End Try
    End Function

    Private Sub btnPorts_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPorts.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        btnPorts.Enabled = False
        Dim portdetails() As String
        ' The downloaded list is cut at each "TCP  ". Each piece under 200 characters that splits
        ' on a double space into exactly two parts is taken as port and description. For example,
        ' "80  HTTP: web" & vbCrLf becomes "80:HTTP; web||". Colons inside a description become
        ' ";", so ":" separates only the port from its text.
        portdetails = Split(GetPageHTTP("http://www.hide-my-ip.com/portlist.txt"), "TCP  ")
        Dim i As Integer
        Dim q As Integer
        Dim portstolookfor As String
        Dim connectionsshown As String
        For i = 0 To UBound(portdetails)
            If Len(portdetails(i)) < 200 Then
                Dim portdetails2() As String
                portdetails2 = Split(portdetails(i), "  ")
                If UBound(portdetails2) = 1 Then
                    portdetails2(1) = Replace(portdetails2(1), ":", ";")
                    portdetails2(1) = Replace(portdetails2(1), vbLf, "")
                    portdetails2(1) = Replace(portdetails2(1), vbCr, "")
                    portstolookfor = portstolookfor & portdetails2(0) & ":" & Trim(portdetails2(1)) & "||"
                End If
            End If
        Next
        Dim connections() As String
        ' connections holds the "port:description" entries searched by findportinarray; the
        ' trailing "||" leaves one empty last element.
        connections = Split(portstolookfor, "||")
        lvTemp.Items.Clear()
        ClearProgramIcons()
        With lvMain
            .Clear()
            .Columns.Clear()
            .Columns.Add("Port", 70, HorizontalAlignment.Left)
            .Columns.Add("Port Description", 225, HorizontalAlignment.Left)
            .Columns.Add("Program", 170, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 350, HorizontalAlignment.Left)
            .View = View.Details
        End With
        Dim exenames(500) As String
        Dim item As ListViewItem
        Dim thewindowtitle As String
        Dim themodulename As String
        Dim theprocessname As String
        Dim process As Process
        ' This is the same process and icon pass as in the keylogger scan, giving lvTemp rows
        ' whose Text is the process id.
        For Each process In Process.GetProcesses()
            Try
                theprocessname = ""
                thewindowtitle = ""
                themodulename = ""
                If process.ProcessName = "System" Or process.Id = 4 Then
                    theprocessname = "System"
                    themodulename = "System"
                End If
                If process.ProcessName = "Idle" Or process.Id = 0 Then
                    theprocessname = "Idle"
                    themodulename = "Idle"
                End If
                theprocessname = process.MainModule.FileName
                theprocessname = Replace(theprocessname, "\??\", "")
                thewindowtitle = process.MainWindowTitle
                themodulename = process.MainModule.ModuleName
            Catch
            End Try
            myicon = ExtractIcon(IntPtr.Zero, theprocessname, 0)
            If myicon <> 0 Then
                theicon = System.Drawing.Icon.FromHandle(myicon)
                ImageList1.Images.Add(theicon)
                DestroyIcon(myicon)
                ImageList1.Images(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                exenames(ImageList1.Images.Count - 1) = theprocessname
                item = lvTemp.Items.Add(process.Id)
                lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            Else
                item = lvTemp.Items.Add(process.Id)
                If theprocessname <> "" And System.IO.File.Exists(theprocessname) Then
                    Dim CompanyName1 As String
                    CompanyName1 = FileVersionInfo.GetVersionInfo(theprocessname).CompanyName
                    If InStr(CompanyName1, "Microsoft") <> 0 Or process.Id = 4 Or process.Id = 0 Then lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                Else
                    If process.Id = 4 Or process.Id = 0 Then
                        lvTemp.Items(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                End If
            End If
            item.SubItems.Add(process.Id)
            Dim exefilename As String = System.IO.Path.GetFileNameWithoutExtension(themodulename)
            If exefilename = "" Then
                exefilename = process.ProcessName
            End If
            item.SubItems.Add(theprocessname)
            item.SubItems.Add(themodulename)
        Next
        Dim temp As Object

        temp = RunDosCommand("netstat -ano", 50)
        Dim Connections2() As String
        Dim Line() As String
        Dim x As Integer
        Dim investigateit As Boolean
        ' The netstat output is split on line feeds, and rows are read from index 3 on.
        Connections2 = Split(temp, vbLf)
        Dim columns(4) As String
        q = 0
        For x = 3 To UBound(Connections2)
            Application.DoEvents()
            If Len(Connections2(x)) > 0 Then
                Replace(Connections2(x), "   ", "  ")
                Replace(Connections2(x), "   ", "  ")
                ' Splitting on double spaces leaves empty pieces inside wide gaps; the <> "" test
                ' below skips them, so columns fills from 0 to 4 in order.
                Line = Split(Connections2(x), "  ")
                q = 0
                ' Clearing columns on every row stops a value from the previous row filling a slot
                ' this row leaves empty.
                Array.Clear(columns, 0, columns.Length)
                For i = 0 To UBound(Line)
                    Line(i) = Trim(Line(i))
                    Replace(Line(i), vbLf, "")
                    Replace(Line(i), vbCr, "")
                    If investigateit And Line(i) <> "" Then
                        columns(q) = Line(i)
                        q = q + 1
                    End If
                    If Line(i).StartsWith("PID") Then investigateit = True
                Next
                ' A row is used only when it has fields and its local address is not already
                ' in connectionsshown. connectionsshown is a comma list of local addresses.
                If investigateit And columns(0) <> "" And InStr("," & connectionsshown, "," & columns(1) & ",") = 0 Then
                    ' UDP rows have no state field, so their PID lands in columns(3) and
                    ' columns(4) stays empty; the copy puts the PID in columns(4) for both kinds
                    ' of row.
                    If columns(4) = "" Then
                        columns(4) = columns(3)
                    End If
                    ' Drops the last character, which for CRLF output is the carriage return left
                    ' by splitting on line feeds alone; for example, "912" & vbCr becomes "912".
                    columns(4) = Mid(columns(4), 1, Len(columns(4)) - 1)
                    For i = 0 To lvTemp.Items.Count - 1
                        Dim somestuff() As String
                        ' The local address after any "]" of an IPv6 address splits on ":"
                        ' into address and port, so somestuff(1) is the port number.
                        somestuff = Split(Mid(columns(1), InStrRev(columns(1), "]") + 1), ":")
                        connectionsshown = connectionsshown & columns(1) & ","
                        Dim theexe1 As String
                        theexe1 = lvTemp.Items(i).SubItems(2).Text
                        ' A row matches when its PID text equals the process id in the lvTemp row.
                        ' The new row shows the port, its listed description or "Unknown Port",
                        ' the module name from SubItems(3) and the full path from SubItems(2),
                        ' with an icon chosen by findexenames from that path.
                        If columns(4) = lvTemp.Items(i).Text Then
                            item = lvMain.Items.Add(somestuff(1), findexenames(theexe1, exenames))
                            If findportinarray(somestuff(1), connections) <> "" Then
                                item.SubItems.Add(findportinarray(somestuff(1), connections))
                            Else
                                item.SubItems.Add("Unknown Port")
                            End If
                            Dim theprogramversioninfo As String
                            Dim theprogramdesc As String
                            Dim theprogramtogo As String
                            Dim theprogramspecialcheck As String
                            If System.IO.File.Exists(theexe1) Then
                                theprogramversioninfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(theexe1).CompanyName
                                theprogramdesc = System.Diagnostics.FileVersionInfo.GetVersionInfo(theexe1).FileDescription
                                If theprogramdesc <> "" Then
                                    theprogramtogo = theprogramdesc & " (" & Mid(theexe1, InStrRev(theexe1, "\") + 1) & ")"
                                Else
                                    theprogramtogo = Mid(theexe1, InStrRev(theexe1, "\") + 1)
                                End If
                            End If
                            theprogramspecialcheck = theprogramversioninfo
                            item.SubItems.Add(lvTemp.Items(i).SubItems(3).Text)
                            item.SubItems.Add(theexe1)
                        End If
                    Next
                End If
                q = 0
            End If
        Next
        btnPorts.Enabled = True

    End Sub
End Class
