Imports Cylaza.Sysatro.CAS.Domain

' Who may see a summary through the page, and the GenFunction rules the page rests on.
Public Class GenFunctionTests

    ' A summary of admission <p>IP whose treatment section reads "Rest <p>"; returns the page query.
    Private Shared Function SummaryQuery(ByVal p As String) As String
        Seed.All(p)
        IPDischargeTests.Template(p, "TREATMENT", "Treatment Given")
        IPDischargeTests.Summary(p, New Dictionary(Of String, Object) From {{"treatment", "Rest " & p}})
        Return "Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR"
    End Function

    <Fact>
    Public Sub UnsignedVisitGoesToSignInAndBackToTheSummary()
        Const p = "G6S"
        Dim url = Site.PagePath & "?" & SummaryQuery(p)
        Dim web As New Site()
        Dim r = web.Get(url)
        Assert.Equal("/Login.aspx", r.RequestMessage.RequestUri.AbsolutePath)
        Dim returnUrl = System.Web.HttpUtility.ParseQueryString(r.RequestMessage.RequestUri.Query)("ReturnUrl")
        Assert.Equal(url, returnUrl)
        Assert.DoesNotContain("Rest " & p, r.Content.ReadAsStringAsync().Result)

        r = web.Post("/Login.aspx", New Dictionary(Of String, String) From {{"UserCode", p & "U"}, {"UserName", "Tester"}, {"HoCode", p & "H"}, {"ReturnUrl", returnUrl}})
        Assert.Equal(url, r.RequestMessage.RequestUri.PathAndQuery)
        Assert.Contains("Rest " & p, r.Content.ReadAsStringAsync().Result)
    End Sub

    ' The token signs in the hospital's default portal user, whose own access right opens a summary older
    ' than the hospital's DS-access-from date; a hospital with no portal user gets no summary.
    <Fact>
    Public Sub DsApiTokenSignsThePortalUserInAndAWrongOneFails()
        Const p = "G6A"
        Seed.Hospital(p & "H", dsAccessFrom:=New Date(2030, 1, 1))
        Seed.Hospital(p & "X")
        Seed.Hospital(p & "Y")
        Dim query = SummaryQuery(p)
        Site.Exec("INSERT INTO users VALUES (@p0, 'Portal user')", p & "U")
        Site.Exec("INSERT INTO portal_settings VALUES (@p0, @p1), (@p2, @p1)", p & "H", p & "U", p & "Y")
        HospitalAndPatientTests.Right(p & "H", p & "U")
        ' What another system sends: the hex HMAC-SHA256 of the IP number under the key "ElAPISession".
        Dim token As String
        Using h As New Security.Cryptography.HMACSHA256(Text.Encoding.UTF8.GetBytes("ElAPISession"))
            token = String.Concat(h.ComputeHash(Text.Encoding.UTF8.GetBytes(p & "IP")).Select(Function(b) b.ToString("x2")))
        End Using
        Dim api = "Page=DSAPI&HoCode=" & p & "H&" & query & "&Session="

        Dim web As New Site()
        Assert.Contains("Rest " & p, web.Page(api & token))
        Assert.Contains("Rest " & p, web.Page(query))   ' the session now holds the portal user
        Assert.DoesNotContain("Rest " & p, New Site().Page("Page=DSAPI&HoCode=" & p & "X&" & query & "&Session=" & token))
        ' The token is for an admission of hospital H: it signs in no other hospital's portal user.
        Assert.Contains("Authentication failed", New Site().Page("Page=DSAPI&HoCode=" & p & "Y&" & query & "&Session=" & token))

        Dim other As New Site()
        Dim html = other.Page(api & token.Substring(1) & "0")
        Assert.Contains("Authentication failed", html)
        Assert.DoesNotContain("Rest " & p, html)
        Assert.Equal("/Login.aspx", other.Get(Site.PagePath & "?" & query).RequestMessage.RequestUri.AbsolutePath)
    End Sub

    <Fact>
    Public Sub DateStringsIgnoreTheServerCulture()
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' German writes "." for "/" and has no AM/PM designator: the page's formats must not follow it.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim g As New GenFunction
            Dim d As New Date(2024, 3, 5, 14, 7, 9)
            Assert.Equal("05/03/2024", g.GetDateString(d, "dd/MM/yyyy"))
            Assert.Equal("05/03/2024 02:07:09 PM", g.GetDateString(d, "dd/MM/yyyy hh:mm:ss tt"))
            Assert.Equal("05/03/2024 09:7:00 AM", g.GetDateString(New Date(2024, 3, 5, 9, 7, 0), "dd/MM/yyyy hh:m:ss tt"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub HmacOfAKnownInput()
        Dim g As New GenFunction
        ' RFC 4231 test case 2: key "Jefe".
        Assert.Equal("5bdcc146bf60754e6a042426089575c75a003f089d2739839dec58b964ec3843", g.GetHMACSHA256("what do ya want for nothing?", "Jefe", True))
        ' The Page=DSAPI token of IP number IP-G1 (openssl dgst -sha256 -hmac ElAPISession).
        Assert.Equal("44a700b3f9a99f7853e881811d76ee2a3754dec290c6a4d177f04216a1db99a1", g.GetHMACSHA256("IP-G1", "ElAPISession", True))
    End Sub

    <Fact>
    Public Sub GenderWordOfTheStoredCode()
        Dim g As New GenFunction
        Assert.Equal("Male", g.GetGender("M"))
        Assert.Equal("Female", g.GetGender("f"))
        Assert.Equal("X", g.GetGender("X"))
    End Sub

    <Fact>
    Public Sub TemplateParsing()
        Dim g As New GenFunction
        Dim html = "<div>[HospName]</div>" & vbLf &
            "<!--PrintTable AdviceOnDischarge|background:#eee|width:100%|height:20px|font-weight:bold|padding:2px" & vbLf &
            "  Sl#|No.|Y|width:5%|text-align:right" & vbCrLf &
            "Medicine|Medicine" & vbLf &
            "" & vbLf &
            "Route|Route|N" & vbLf &
            "-->" & vbLf &
            "<!--PrintTable DisApproval|Horizontal-->[DisApproval]"
        Dim list = g.GetPrintTable(html)
        Assert.Equal(2, list.PrintTables.Count)
        Assert.Null(list.GetPrintTable("[DivDocPanel]"))
        Assert.Null(list.GetPrintTable("AdviceOnDischarge"))

        Dim t = list.GetPrintTable("[AdviceOnDischarge]")
        Assert.Equal({"background:#eee", "width:100%", "height:20px", "font-weight:bold", "padding:2px"},
                     {t.HeaderRowStyle, t.TableStyle, t.ItemRowStyle, t.HeaderDefaultCellStyle, t.ItemDefaultCellStyle})
        Assert.Equal({"Sl#", "Medicine", "Route"}, t.Fields.Select(Function(f) f.Id).ToArray())
        Assert.Equal({True, True, False}, t.Fields.Select(Function(f) f.Visible).ToArray())
        Dim sl = t.Fields(0)
        Assert.Equal({"No.", "width:5%", "text-align:right"}, {sl.Title, sl.HeaderStyle, sl.ItemStyle})
        Assert.Equal({"", ""}, {t.Fields(1).HeaderStyle, t.Fields(1).ItemStyle})

        Dim a = list.GetPrintTable("[DisApproval]")
        Assert.Equal("Horizontal", a.HeaderRowStyle)
        Assert.Equal("", a.TableStyle)
        Assert.Empty(a.Fields)

        Assert.Empty(g.GetPrintTable("<p>no print tables</p>").PrintTables)
    End Sub

End Class
