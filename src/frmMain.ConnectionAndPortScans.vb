Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    Private Sub phbConnections_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbConnections.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        phbConnections.Enabled = False
        StartSearch()
        lblBubble.Text = ConnectionsBubbleText
        Application.DoEvents()
        appState = ApplicationState.CLICKED_CONNECTION
        Dim i, a, p As Integer
        Dim programpath, programname As String
        Dim strConnections As String
        Dim pCurrentProcessName, strPublisher As String
        Dim objListItem As ListViewItem
        ' This array is indexed by ImageList1 position: each icon added below stores its source
        ' path at the same index, and findexenames receives this array together with a row's path.
        Dim lsttemp(500) As String
        ' lvTemp is rebuilt on each scan as the process table that netstat lines are matched
        ' against by PID.
        lvMain.Items.Clear()
        lvTemp.Items.Clear()
        ClearProgramIcons()
        Application.DoEvents()

        With lvMain
            .Columns.Clear()
            .Columns.Add("Program", 250, HorizontalAlignment.Left)
            .Columns.Add("Connection IP", 110, HorizontalAlignment.Left)
            .Columns.Add("Port", 50, HorizontalAlignment.Left)
            .Columns.Add("IP Location", 160, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 200, HorizontalAlignment.Left)
            ' A width of 0 keeps the program path in every row without showing it.
            .Columns.Add("Program Location", 0, HorizontalAlignment.Left)
            .View = View.Details
        End With
        Application.DoEvents()

        ' Each process gets one lvTemp row: the text and SubItems(1) hold the PID, SubItems(2) the
        ' executable name and SubItems(3) the path. The netstat pass below reads these positions.
        For Each ProgCur As Process In System.Diagnostics.Process.GetProcesses()
            Try ' Get info for current process
                programpath = ""
                programname = ""
                pCurrentProcessName = ""
                ' If MainModule cannot be read, the exception leaves the Try at that line, so
                ' programpath and pCurrentProcessName keep "System", "Idle" or "".
                If ProgCur.ProcessName = "System" Or ProgCur.Id = 4 Then
                    programpath = "System"
                    pCurrentProcessName = "System"
                End If
                If ProgCur.ProcessName = "Idle" Or ProgCur.Id = 0 Then
                    programpath = "Idle"
                    pCurrentProcessName = "Idle"
                End If

                programpath = ProgCur.MainModule.FileName
                ' Strips the \??\ prefix from a path that carries it, so File.Exists and
                ' ExtractIcon receive a plain path.
                programpath = Replace(programpath, "\??\", "")
                programname = ProgCur.MainWindowTitle
                pCurrentProcessName = ProgCur.MainModule.ModuleName
            Catch
            End Try

            ' For a nonzero handle, the icon is copied into a bitmap before DestroyIcon frees the
            ' handle, and lsttemp records the path at the new image's position.
            myicon = ExtractIcon(IntPtr.Zero, programpath, 0)
            If myicon <> 0 Then
                Dim bmpIcon As Bitmap = Icon.FromHandle(myicon).ToBitmap
                ImageList1.Images.Add(bmpIcon)
                DestroyIcon(myicon)
                ImageList1.Images.Item(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                lsttemp(ImageList1.Images.Count - 1) = programpath

                objListItem = lvTemp.Items.Add(ProgCur.Id)
                lvTemp.Items.Item(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            Else
                ' When ExtractIcon returns 0, only rows for PID 0 or 4, or for files whose
                ' publisher contains "Microsoft", get image 0; all other rows are left without an
                ' image.
                objListItem = lvTemp.Items.Add(ProgCur.Id)
                If (programpath <> "") And System.IO.File.Exists(programpath) Then
                    strPublisher = System.Diagnostics.FileVersionInfo.GetVersionInfo(programpath).CompanyName
                    If InStr(strPublisher, "Microsoft") <> 0 Or ProgCur.Id = 4 Or ProgCur.Id = 0 Then
                        lvTemp.Items.Item(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                Else
                    If ProgCur.Id = 4 Or ProgCur.Id = 0 Then
                        lvTemp.Items.Item(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                End If
            End If

            objListItem.SubItems.Add(ProgCur.Id)
            ' For example, the module "tool.exe" gives "tool". If the module was unreadable, the
            ' process name is used instead, and the Try covers a process that has exited in the
            ' meantime.
            Dim strExec As String = System.IO.Path.GetFileNameWithoutExtension(pCurrentProcessName)
            Try
                If strExec = "" Then strExec = ProgCur.ProcessName
            Catch
            End Try
            objListItem.SubItems.Add(strExec)
            objListItem.SubItems.Add(programpath)
        Next

        Dim tempres = RunDosCommand("netstat -no", 50)

        Dim lstOutput() As String = Split(tempres, vbLf)
        Dim lstReturned(4) As String
        Dim CatchNext As Boolean = 0
        ' Parsing starts at line index 3. Each line is split on double spaces and its fields are
        ' trimmed. Nothing is stored until a field starting with "PID", the column header, turns
        ' CatchNext on for the rest of the output.
        For i = 3 To UBound(lstOutput)
            If Len(lstOutput(i)) > 0 Then
                Replace(lstOutput(i), "   ", "  ")
                Replace(lstOutput(i), "   ", "  ")
                Dim pEntry As String() = Split(lstOutput(i), "  ")
                Dim counter As Integer = 0
                For a = 0 To UBound(pEntry)
                    pEntry(a) = Trim(pEntry(a))
                    Replace(pEntry(a), vbLf, "")
                    Replace(pEntry(a), vbCr, "")

                    ' Non-empty fields fill lstReturned in order: protocol, local address, foreign
                    ' address, state and PID. The header line itself stores nothing, because
                    ' CatchNext turns on only at its last field.
                    If CatchNext And pEntry(a) <> "" Then
                        lstReturned(counter) = pEntry(a)
                        counter += 1
                    End If

                    If pEntry(a).StartsWith("PID") Then

                        CatchNext = True
                    End If

                Next
                ' got our processline so dealing with it here
                If CatchNext And lstReturned(0) <> "" And InStr("," & strConnections, "," & lstReturned(2) & ",") = 0 Then
                    lstReturned(4) = Mid(lstReturned(4), 1, Len(lstReturned(4)) - 1)
                    ' Every lvTemp row whose PID text equals the line's PID gets an lvMain row.
                    For a = 0 To lvTemp.Items.Count - 1
                        Dim newprogramloc As String
                        Dim strCompany As String, strprocname As String, strDescription As String
                        newprogramloc = lvTemp.Items.Item(a).SubItems(3).Text
                        If lstReturned(4) = lvTemp.Items.Item(a).Text Then
                            If System.IO.File.Exists(newprogramloc) Then
                                strCompany = System.Diagnostics.FileVersionInfo.GetVersionInfo(newprogramloc).CompanyName
                                strDescription = System.Diagnostics.FileVersionInfo.GetVersionInfo(newprogramloc).FileDescription
                                If strDescription <> "" Then
                                    ' For example, C:\Apps\tool.exe with the description "Tool"
                                    ' gives "Tool (tool.exe)"; without a description it gives just
                                    ' "tool.exe".
                                    strprocname = strDescription & " (" & Mid(newprogramloc, InStrRev(newprogramloc, "\") + 1) & ")"
                                Else
                                    strprocname = Mid(newprogramloc, InStrRev(newprogramloc, "\") + 1)
                                End If
                            End If
                            ' When the file does not exist, the executable name from SubItems(2)
                            ' is used.
                            If strprocname = "" Then strprocname = lvTemp.Items.Item(a).SubItems(2).Text
                            If lvTemp.Items.Item(a).SubItems(3).Text = "Idle" Then strprocname = "Idle" : strCompany = "Microsoft Corporation"
                            If lvTemp.Items.Item(a).SubItems(3).Text = "System" Then strprocname = "System" : strCompany = "Microsoft Corporation"
                            ' Removes this suffix from the display name, so "Host
                            ' (AntiHacker.vshost.exe)" becomes "Host".
                            strprocname = Trim(Replace(strprocname, "(AntiHacker.vshost.exe)", ""))

                            ' The second argument is the ImageList1 position used as the row's
                            ' image, and Tag keeps the PID.
                            objListItem = lvMain.Items.Add(strprocname, findexenames(newprogramloc, lsttemp))
                            lvMain.Items.Item(lvMain.Items.Count - 1).Tag = lvTemp.Items.Item(a).SubItems(0).Text

                            ' The port follows the last colon; an IPv6 address such as "[::1]" loses its brackets.
                            Dim strPort() = {Mid(lstReturned(2), 1, InStrRev(lstReturned(2), ":") - 1).Trim("["c, "]"c), Mid(lstReturned(2), InStrRev(lstReturned(2), ":") + 1)}
                            ' Recording the foreign address here means later netstat lines with
                            ' the same address add no rows.
                            strConnections = strConnections & lstReturned(2) & ","
                            objListItem.SubItems.Add(strPort(0))
                            objListItem.SubItems.Add(strPort(1))
                            ' The columns follow the header order: address, port, location,
                            ' publisher and the hidden path.
                            objListItem.SubItems.Add(GetIPLocation(strPort(0)))
                            objListItem.SubItems.Add(strCompany)
                            objListItem.SubItems.Add(lvTemp.Items.Item(a).SubItems(3).Text)

                            ' These are cleared so the next matching row does not keep this row's
                            ' publisher or name, which are set only when the file exists.
                            strCompany = ""
                            strprocname = ""
                        End If
                    Next
                End If
                counter = 0
            End If
        Next
        StopSearch("Connect Scan Complete.")
        phbConnections.Enabled = True
    End Sub



    Private Sub phbPorts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles phbPorts.Click
        ' Off while the scan runs, since its DoEvents would let a second click start it again inside.
        phbPorts.Enabled = False
        StartSearch()
        lblBubble.Text = PortsBubbleText
        Application.DoEvents()

        lvTemp.Items.Clear()
        ClearProgramIcons()

        Application.DoEvents()

        With lvMain
            ' ListView.Clear removes the old rows and columns together.
            .Clear()
            .Columns.Clear()
            .Columns.Add("Port", 70, HorizontalAlignment.Left)
            .Columns.Add("Port Description", 225, HorizontalAlignment.Left)
            .Columns.Add("Program", 150, HorizontalAlignment.Left)
            .Columns.Add("Program Publisher", 150, HorizontalAlignment.Left)
            .Columns.Add("Risk Level", 159, HorizontalAlignment.Left)
            .Columns.Add("Program Location", 0, HorizontalAlignment.Left)
            .View = View.Details
        End With
        Application.DoEvents()
        appState = ApplicationState.CLICKED_PORT

        ' Each chunk after a "TCP  " marker that is under 200 characters and splits on a double
        ' space into exactly two parts becomes "port:description". Colons in the description
        ' become ";" so each entry has one colon; for example, "80  Web: pages" & vbCrLf gives
        ' "80:Web; pages".
        Dim portlist() = Split(GetPageHTTP("http://www.portlists.example/portlist.txt"), "TCP  ")
        Dim j As Integer
        Dim badportlisttemp As String
        For j = 0 To UBound(portlist)
            If Len(portlist(j)) < 200 Then
                Dim portlist2() = Split(portlist(j), "  ")
                If UBound(portlist2) = 1 Then
                    portlist2(1) = Replace(portlist2(1), ":", ";")
                    portlist2(1) = Replace(portlist2(1), vbLf, "")
                    portlist2(1) = Replace(portlist2(1), vbCr, "")
                    badportlisttemp = badportlisttemp & portlist2(0) & ":" & Trim(portlist2(1)) & "||"
                End If
            End If
        Next
        ' portarray ends with an empty entry after the last "||".
        Dim portarray() = Split(badportlisttemp, "||")

        badportlisttemp = ""
        ' The bad-port list has one "port name" line per entry, split on single spaces. A line
        ' with more than one space is dropped, while "12345 Name" gives "12345:Name".
        Dim badports() = Split(GetPageHTTP("http://www.portlists.example/badports.txt"), vbCrLf)
        For j = 0 To UBound(badports)
            If Len(badports(j)) < 500 Then
                Dim portlist2() = Split(badports(j), " ")
                If UBound(portlist2) = 1 Then
                    badportlisttemp = badportlisttemp & portlist2(0) & ":" & Trim(portlist2(1)) & "||"
                End If
            End If
        Next
        Dim badportarray() = Split(badportlisttemp, "||")

        Dim lsttemp(500) As String
        Dim pCurrentProcessName As String
        Dim programpath As String
        Dim programname As String
        Dim objListItem As ListViewItem
        ' This builds the same process table as the connection scan, except that SubItems(2) holds
        ' the path and SubItems(3) the module name; the rows below read those positions.
        For Each ProgCur As Process In System.Diagnostics.Process.GetProcesses()
            Try ' Get info for current process
                programpath = ""
                programname = ""
                pCurrentProcessName = ""
                If ProgCur.ProcessName = "System" Or ProgCur.Id = 4 Then
                    programpath = "System"
                    pCurrentProcessName = "System"
                End If
                If ProgCur.ProcessName = "Idle" Or ProgCur.Id = 0 Then
                    programpath = "Idle"
                    pCurrentProcessName = "Idle"
                End If

                programpath = ProgCur.MainModule.FileName
                programpath = Replace(programpath, "\??\", "")
                programname = ProgCur.MainWindowTitle
                pCurrentProcessName = ProgCur.MainModule.ModuleName
            Catch
            End Try
            myicon = ExtractIcon(IntPtr.Zero, programpath, 0)
            If myicon <> 0 Then
                Dim bmpIcon As Bitmap = Icon.FromHandle(myicon).ToBitmap
                ImageList1.Images.Add(bmpIcon)
                DestroyIcon(myicon)
                ImageList1.Images.Item(ImageList1.Images.Count - 1).Tag = lvTemp.Items.Count
                lsttemp(ImageList1.Images.Count - 1) = programpath

                objListItem = lvTemp.Items.Add(ProgCur.Id)
                lvTemp.Items.Item(lvTemp.Items.Count - 1).ImageIndex = ImageList1.Images.Count - 1
            Else
                objListItem = lvTemp.Items.Add(ProgCur.Id)
                If (programpath <> "") And System.IO.File.Exists(programpath) Then
                    Dim strPublisher = System.Diagnostics.FileVersionInfo.GetVersionInfo(programpath).CompanyName
                    If InStr(strPublisher, "Microsoft") <> 0 Or ProgCur.Id = 4 Or ProgCur.Id = 0 Then
                        lvTemp.Items.Item(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                Else
                    If ProgCur.Id = 4 Or ProgCur.Id = 0 Then
                        lvTemp.Items.Item(lvTemp.Items.Count - 1).ImageIndex = 0
                    End If
                End If
            End If

            objListItem.SubItems.Add(ProgCur.Id)
            Dim strExec As String = System.IO.Path.GetFileNameWithoutExtension(pCurrentProcessName)
            Try
                If strExec = "" Then strExec = ProgCur.ProcessName
            Catch
            End Try
            objListItem.SubItems.Add(programpath) ' have to kept this as it is used to get the index number incase the process is closed
            objListItem.SubItems.Add(pCurrentProcessName)
        Next

        ' The -a switch also lists listening ports and UDP endpoints, whose lines have no state
        ' field.
        Dim tempres = RunDosCommand("netstat -ano", 50)
        Dim pEntry() As String
        Dim i, a As Integer
        Dim lstReturned(4) As String
        Dim CatchNext As Boolean
        CatchNext = 0
        Dim strCompany, strConnection, strDescription, strprocname, strbadport As String
        Dim arrLine() = Split(tempres, vbLf)
        Dim serviceconnections As String
        For a = 3 To UBound(arrLine)
            Application.DoEvents()
            If Len(arrLine(a)) > 0 Then
                Replace(arrLine(a), "   ", "  ")
                Replace(arrLine(a), "   ", "  ")
                pEntry = Split(arrLine(a), "  ")
                Dim counter As Integer = 0
                ' A UDP line has no state, so its fifth field must not keep the line before's PID.
                Array.Clear(lstReturned, 0, lstReturned.Length)
                For j = 0 To UBound(pEntry)
                    pEntry(j) = Trim(pEntry(j))
                    Replace(pEntry(j), vbLf, "")
                    Replace(pEntry(j), vbCr, "")

                    If CatchNext And pEntry(j) <> "" Then
                        lstReturned(counter) = pEntry(j)
                        counter += 1
                    End If
                    If pEntry(j).StartsWith("PID") Then
                        CatchNext = True
                    End If
                Next
                ' got our processline so dealing with it here
                If CatchNext And lstReturned(0) <> "" And InStr("," & strConnection, "," & lstReturned(1) & ",") = 0 Then


                    If lstReturned(4) = "" Then lstReturned(4) = lstReturned(3)


                    ' Drops the trailing vbCr that Trim leaves behind.
                    lstReturned(4) = Mid(lstReturned(4), 1, Len(lstReturned(4)) - 1)

                    For i = 0 To lvTemp.Items.Count - 1
                        If InStr(lstReturned(1), "]") <> 0 Then
                            ' For a bracketed IPv6 local address, only the text starting two
                            ' characters past "]" is kept: "[::]:135" yields "135", placed behind
                            ' a fixed dotted address so that Split gives exactly two parts.
                            lstReturned(1) = "123.123.123.123:" & Mid(lstReturned(1), InStrRev(lstReturned(1), "]") + 2)

                        End If

                        Dim strPort() = Split(lstReturned(1), ":")

                        strConnection = strConnection & lstReturned(1) & ","

                        Dim newprogramloc As String
                        newprogramloc = lvTemp.Items.Item(i).SubItems(2).Text

                        ' serviceconnections lists each local port once. The ";" on both sides
                        ' prevents partial matches: ";8080;" does not contain ";80;".
                        If lstReturned(4) = lvTemp.Items.Item(i).Text And InStr(";" & serviceconnections, ";" & strPort(1) & ";") = 0 Then
                            serviceconnections = serviceconnections & strPort(1) & ";"
                            objListItem = lvMain.Items.Add(strPort(1), findexenames(newprogramloc, lsttemp))
                            lvMain.Items.Item(lvMain.Items.Count - 1).Tag = lstReturned(4)

                            ' The description column gets findportinarray's result, or "Unknown
                            ' Port" when the result is empty.
                            If findportinarray(strPort(1), portarray) <> "" Then
                                objListItem.SubItems.Add(findportinarray(strPort(1), portarray))
                            Else
                                objListItem.SubItems.Add("Unknown Port")
                            End If


                            If System.IO.File.Exists(newprogramloc) Then
                                strCompany = System.Diagnostics.FileVersionInfo.GetVersionInfo(newprogramloc).CompanyName
                                strDescription = System.Diagnostics.FileVersionInfo.GetVersionInfo(newprogramloc).FileDescription
                                If strDescription <> "" Then
                                    strprocname = strDescription & " (" & Mid(newprogramloc, InStrRev(newprogramloc, "\") + 1) & ")"
                                Else
                                    strprocname = Mid(newprogramloc, InStrRev(newprogramloc, "\") + 1)
                                End If
                            End If

                            Dim serviceCompany As String = strCompany
                            ' Idle and System rows fall back to a fixed publisher only when the
                            ' file gave none.
                            If (lvTemp.Items.Item(i).SubItems(3).Text = "Idle" And serviceCompany = "") Then serviceCompany = "Microsoft Corporation"
                            If (lvTemp.Items.Item(i).SubItems(3).Text = "System" And serviceCompany = "") Then serviceCompany = "Microsoft Corporation"

                            ' strCompany is set only when the file exists, so it is cleared before
                            ' the next match.
                            strCompany = ""


                            ' Renames that module in lvTemp itself, so the shorter name shows in
                            ' this row and in any later row of the same process.
                            If lvTemp.Items.Item(i).SubItems(3).Text = "AntiHacker.vshost.exe" Then
                                lvTemp.Items.Item(i).SubItems(3).Text = "vshost.exe"
                            End If

                            objListItem.SubItems.Add(lvTemp.Items.Item(i).SubItems(3).Text)
                            objListItem.SubItems.Add(serviceCompany)

                            strbadport = findbadportinarray(strPort(1), badportarray)

                            ' Checks run in order and the first match wins. The listed ports or
                            ' publishers give Low Risk even if the port is on the bad-port list;
                            ' then a bad-port hit gives High Risk, Possible Trojan; then a port of
                            ' 53000 or more gives High Risk; anything else is Medium Risk. The
                            ' port string is compared as a number, so for an unlisted publisher
                            ' "8080" ends at Medium and "54321" at High.
                            If strPort(1) = 135 Or strPort(1) = 137 Or strPort(1) = 139 Or strPort(1) = 1900 Or (strPort(1) >= 49152 And strPort(1) <= 49157) Or serviceCompany = "Microsoft Corporation" Or serviceCompany = "Mozilla Corporation" Or serviceCompany = "Example Shield Software" Or serviceCompany = "Example Software Ltd." Then
                                objListItem.SubItems.Add("Low Risk") : lvMain.Items.Item(lvMain.Items.Count - 1).ForeColor = Color.Green
                            Else
                                If strbadport <> "" Then
                                    objListItem.SubItems.Add("High Risk, Possible Trojan") : lvMain.Items.Item(lvMain.Items.Count - 1).ForeColor = Color.Red
                                Else
                                    If (strPort(1) >= 53000 And serviceCompany <> "Microsoft Corporation") Then
                                        objListItem.SubItems.Add("High Risk") : lvMain.Items.Item(lvMain.Items.Count - 1).ForeColor = Color.Red
                                    Else
                                        objListItem.SubItems.Add("Medium Risk") : lvMain.Items.Item(lvMain.Items.Count - 1).ForeColor = Color.Orange
                                    End If
                                End If

                            End If

                            ' The hidden last column receives the path.
                            objListItem.SubItems.Add(newprogramloc)
                        End If

                    Next
                End If
                counter = 0
            End If
        Next
        StopSearch("Port Scan Complete.")
        ' The button is re-enabled only after the whole output has been parsed.
        phbPorts.Enabled = True
    End Sub

End Class
