' Resolves an IP address to a readable location string for the main form, first from a
' settings-backed cache keyed by the address text, then by scraping a chain of web lookup services
' in a fixed order. Each later service is fetched only while some part (country, region or city)
' is still empty, and its reply is parsed by searching for fixed markers and cutting at fixed
' character offsets. The three parts end up joined into one string that is written back to the
' same cache, so a second call for that address makes no requests.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''String is IP

    Public Function GetIPLocation(ByVal theip As String) As String
        ' Local addresses return at once, before the cache is read or written.
        If theip = "127.0.0.1" Or theip.StartsWith("10.0.0.") Then Return "Local Computer"
        Dim cached As String = globals.myAppSettings.getValue(theip)
        ' These strings start as Nothing, which VB's = and <> treat as equal to "", so a part no
        ' source ever sets still counts as empty in every test below.
        Dim pcountry, pregion, Area, tmp, page As String
        If cached <> "" Then
            ' The cached text is the result as it was first returned, in whichever of its forms.
            Return cached
        End If

        page = GetPageHTTP("http://www.ip-adress.com/?_iq_=" & theip)
        If InStr(page, theip) <> 0 And InStr(page, ".png") <> 0 And Len(page) > 1000 And InStr(page, "address city:</font></th>") > 0 Then
            tmp = Mid(page, InStr(page, "address city:</font></th>"), 150)
            ' InStr points at the "s" of size="2"; adding 9 skips that attribute and the closing >
            ' so the value starts at its first character.
            tmp = Mid(tmp, 9 + InStr(tmp, "size=""2"""), 50)
            tmp = Trim(Mid(tmp, 1, InStr(tmp, "</font></td>") - 1))
            Area = tmp

            ' A reply without the state label leaves the region empty.
            If InStr(page, "address state:</font></th>") > 0 Then
                tmp = Mid(page, InStr(page, "address state:</font></th>"), 150)
                tmp = Mid(tmp, 9 + InStr(tmp, "size=""2"""), 50)
                tmp = Trim(Mid(tmp, 1, InStr(tmp, "</font></td>") - 1))
                pregion = tmp
            End If

            tmp = Mid(page, InStr(page, "IP country:</font></th>"), 300)
            ' The country text begins ten characters after the start of the image marker, and runs
            ' up to the next closing font tag.
            tmp = Mid(tmp, 10 + InStr(tmp, ".png"">"), 75)
            tmp = Trim(Mid(tmp, 1, InStr(tmp, "</font>") - 1))
            pcountry = tmp

            ' Values holding "&" are dropped, leaving them empty so later sources get a chance to
            ' fill them.
            If InStr(Area, "&") <> 0 Then Area = ""
            If InStr(pregion, "&") <> 0 Then pregion = ""

            ' Anything up to and including the first ">" is cut, keeping only the text after a
            ' leftover tag.
            If InStr(pcountry, ">") <> 0 Then pcountry = Mid(pcountry, InStr(pcountry, ">") + 1)
        End If

        ' The page is fetched if any part is missing, but it is only parsed when the country is
        ' still empty.
        If pcountry = "" Or pregion = "" Or Area = "" Then page = GetPageHTTP("http://api.hostip.info/get_html.php?ip=" & theip)
        If pcountry = "" And Len(page) > 5 And InStr(page, "Country: ") <> 0 Then
            ' The reply is read as starting with the label, so from character 9 on is the value:
            ' "Country: UNITED STATES (US)" gives "UNITED STATES" after cutting at "(" and
            ' trimming.
            tmp = Mid(page, 9)
            tmp = Trim(Mid(tmp, 1, InStr(tmp, "(") - 1))
            If pcountry = "" Then pcountry = PrettyCase(tmp)

            ' The city line ends at its line break; the reply goes on with the address.
            tmp = Split(Mid(page, InStr(page, "City: ") + 6), vbLf)(0)
            Area = tmp
            If InStr(LCase(Area), "unknown") <> 0 Then Area = ""
            ' "Springfield, IL" gives city "Springfield" and region "IL"; the +2 skips the comma
            ' and its space.
            If InStr(tmp, ",") > 0 Then Area = Mid(tmp, 1, InStr(tmp, ",") - 1) : pregion = Mid(tmp, InStr(tmp, ",") + 2) : If InStr(LCase(pregion), "unknown") <> 0 Then pregion = ""
        End If

        If pcountry = "" Or Area = "" Then page = GetPageHTTP("http://www.ip2location.com/free.asp?ipaddresses=" & theip)
        If pcountry = "" And Len(page) > 1000 And InStr(page, "/images/country/") <> 0 And InStr(page, "</td><td nowrap align=center>") <> 0 Then
            tmp = Mid(page, InStr(page, "</td><td nowrap align=center>"))
            ' Because tmp begins with the separator, cells(0) is empty and cells(1) holds the
            ' first cell.
            Dim cells() As String = Split(tmp, "</td><td nowrap align=center>")
            ' Cells are read at indexes 2 for country, 4 for region and 5 for city. A reply with
            ' fewer than six cells is passed over.
            If UBound(cells) >= 5 Then
                pregion = StrConv(cells(4), VbStrConv.ProperCase)
                Area = StrConv(cells(5), VbStrConv.ProperCase)
                pcountry = StrConv(cells(2), VbStrConv.ProperCase)
            End If
        End If

        If pcountry = "" Then page = GetPageHTTP("http://www.dnsstuff.com/tools/ipall.ch?%26ip%3D" & theip)
        If pcountry = "" And Len(page) > 1000 And InStr(page, "Country (per IP registrar):     ") <> 0 Then
            tmp = Mid(page, InStr(page, "Country (per IP registrar):     "), 200)
            ' The value runs to the end of its line; its first word is the country.
            tmp = Trim(Split(Mid(tmp, 30), vbNewLine)(0))
            ' A space is appended so a single-word value is still found whole.
            tmp = Trim(Mid(tmp, 1, InStr(tmp & " ", " ") - 1))

            pcountry = tmp
            tmp = Mid(page, InStr(page, "City (per outside source):      "), 200)
            tmp = Trim(Mid(tmp, 30, InStr(tmp, "[") - 1))
            ' A line break is appended so the region cut always finds an end.
            If InStr(tmp, ",") > 0 Then Area = Mid(tmp, 1, InStr(tmp, ",") - 1) : pregion = Mid(tmp, InStr(tmp, ",") + 2) : pregion = Mid(pregion, 1, InStr(pregion & vbNewLine, vbNewLine) - 1)
        End If

        If pcountry = "" Or Area = "" Then page = GetPageHTTP("http://www.ip2location.com/free.asp?ipaddresses=" & theip)
        If pcountry = "" And Len(page) > 1000 And InStr(page, "/images/country/") <> 0 And InStr(page, "value=""") <> 0 Then
            tmp = Mid(page, InStr(page, "<td nowrap align=center>"))
            tmp = Mid(tmp, InStr(tmp, "value=""", ), 200)
            ' Skips the seven characters of value=" to reach the attribute's text, which ends at
            ' the next quote.
            tmp = Mid(tmp, 8)
            tmp = Mid(tmp, 1, InStr(tmp, """") - 1)
            If pcountry = "" Then pcountry = tmp

            tmp = Mid(page, InStr(page, ">City</td>"), 200)
            tmp = Mid(tmp, InStr(tmp, "value=""", ), 200)
            tmp = Mid(tmp, 8)
            tmp = Mid(tmp, 1, InStr(tmp, """") - 1)
            Area = tmp
            If InStr(tmp, ",") > 0 Then Area = Mid(tmp, 1, InStr(tmp, ",") - 1) : pregion = Mid(tmp, InStr(tmp, ",") + 2) : pregion = Mid(pregion, 1, InStr(pregion, vbNewLine))

            tmp = Mid(page, InStr(page, ">Region</td>"), 200)
            tmp = Mid(tmp, InStr(tmp, "value=""", ), 200)
            tmp = Mid(tmp, 8)
            tmp = Mid(tmp, 1, InStr(tmp, """") - 1)
            ' The Region field replaces any region taken from the city text above.
            pregion = tmp
        End If

        If pcountry = "" Or Area = "" Then page = GetPageHTTP("http://www.geobytes.com/IpLocator.htm?GetLocation&ipaddress=" & theip)
        If pcountry = "" And Len(page) > 1000 And InStr(page, ">Country</td>") <> 0 Then
            tmp = Mid(page, InStr(page, ">Country</td>"), 200)
            tmp = Mid(tmp, InStr(tmp, "value=""", ), 200)
            tmp = Mid(tmp, 8)
            tmp = Mid(tmp, 1, InStr(tmp, """") - 1)
            If pcountry = "" Then pcountry = tmp

            tmp = Mid(page, InStr(page, ">City</td>"), 200)
            tmp = Mid(tmp, InStr(tmp, "value=""", ), 200)
            tmp = Mid(tmp, 8)
            tmp = Mid(tmp, 1, InStr(tmp, """") - 1)
            Area = tmp
            If InStr(tmp, ",") > 0 Then Area = Mid(tmp, 1, InStr(tmp, ",") - 1) : pregion = Mid(tmp, InStr(tmp, ",") + 2) : pregion = Mid(pregion, 1, InStr(pregion, vbNewLine))

            tmp = Mid(page, InStr(page, ">Region</td>"), 200)
            tmp = Mid(tmp, InStr(tmp, "value=""", ), 200)
            tmp = Mid(tmp, 8)
            tmp = Mid(tmp, 1, InStr(tmp, """") - 1)
            pregion = tmp
        End If

        ' A last pass drops any part still holding "&", whichever source set it.
        If InStr(Area, "&") <> 0 Then Area = ""
        If InStr(pcountry, "&") <> 0 Then pcountry = ""
        If InStr(pregion, "&") <> 0 Then pregion = ""


        If Area = "" And pregion = "" And pcountry = "" Then
            GetIPLocation = "Unknown Location"
        ElseIf Area = "" And pregion = "" And pcountry <> "" Then
            GetIPLocation = "Unknown City, " & pcountry
        ElseIf Area = "" And pregion <> "" And pcountry <> "" Then
            GetIPLocation = "Unknown City, " & pregion & ", " & pcountry
        ElseIf Area <> "" And pregion = "" And pcountry <> "" Then
            GetIPLocation = Area & ", " & pcountry

        Else
            ' Every combination not matched above, including ones with an empty country, falls
            ' here and joins all three parts.
            GetIPLocation = Area & ", " & pregion & ", " & pcountry
        End If

        ' The result is stored even when it is "Unknown Location", and the cache check returns any
        ' non-empty entry, so a failed lookup is not retried for that address.
        If Len(theip) >= 5 And Len(theip) <= 15 Then globals.myAppSettings.setValue(theip, GetIPLocation)
        Return GetIPLocation
    End Function

End Class
