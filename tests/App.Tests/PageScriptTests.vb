' The page's static markup and script (the string resource) and the postback its Export link makes
' (Word download). The Print link's page method is tested in DischargeSummaryBLLTests.
Public Class PageScriptTests

    ' A summary of admission <prefix>IP for the seeded patient <prefix>PT; returns its DS_SLNO.
    Private Shared Function Summary(ByVal prefix As String) As Long
        Seed.All(prefix)
        Return CLng(Site.Scalar("INSERT INTO discharge_summary (ip_no, pt_no, do_code, dsc_mhcode, dsc_diagnosis) " &
                                "VALUES (@p0, @p1, @p2, @p3, 'Acute gastritis') RETURNING ds_slno",
                                prefix & "IP", prefix & "PT", prefix & "DR", prefix & "H"))
    End Function

    <Fact>
    Public Sub PageHoldsJQueryAndTheFunctionsItsLinksCall()
        Dim html = Site.SignedIn("PSAH").Page("Pt_No=PSAPT&IpNo=PSAIP&DoCode=PSADR")

        Assert.Contains("<script src=""../jqueryui/js/jquery.min.js""", html)
        Assert.Contains("<script src=""../jqueryui/js/jquery-ui.min.js""", html)
        For Each f In {"PrintDSpdf()", "PrintDigitalBill()", "printcount()", "ShowDigitalBillDialog(type, ipNo, doCode, email, mobile, ptNo, url)",
                       "LoadLabResults(ptNo, ipNo, doCode, dsSlno, admitDate, type, fromDate, toDate, opIp, callFrom)", "AddSelectClass()"}
            Assert.Contains("function " & f & " {", html)
        Next
        ' The containers the server's scripts address.
        For Each id In {"id=""topbar""", "class=""TitleDisplay""", "id=""PGBorder""", "id=""DivPageToolBar""", "id=""divprintpdfformat"""}
            Assert.Contains(id, html)
        Next
        ' The libraries are served where the tags point.
        Dim s = Site.SignedIn("PSAH")
        Assert.Equal(Net.HttpStatusCode.OK, s.Get("/jqueryui/js/jquery.min.js").StatusCode)
        Assert.Equal(Net.HttpStatusCode.OK, s.Get("/jqueryui/js/jquery-ui.min.js").StatusCode)
    End Sub

    <Fact>
    Public Sub ExportPostbackDownloadsTheSummaryAsDoc()
        Summary("PSC")
        Dim s = Site.SignedIn("PSCH")
        Dim query = "Pt_No=PSCPT&IpNo=PSCIP&DoCode=PSCDR&Export=Y"
        ' The postback the Export link makes ($('#btnExport').click() → __doPostBack('btnExport','')).
        Dim r = s.PostBack(query, "btnExport")

        Assert.Equal("application/vnd.ms-word", r.Content.Headers.ContentType.MediaType)
        Assert.Contains("filename=DischargeSummary_PSCPT.doc", r.Content.Headers.GetValues("Content-Disposition").First())
        Dim doc = r.Content.ReadAsStringAsync().Result
        Assert.StartsWith("<div id=""DivDischarge""", doc)
        Assert.Contains("PATIENT PSCPT", doc)
    End Sub

End Class
