Imports System.Net.Http

' The downloads PDFGenerator sends, through the page: the PDF print, the Word export with
' DocDownload=Y, and the callers' error path when the renderer fails.
Public Class PdfTests

    ' A summary of admission <p>IP (patient <p>PT, named name), whose department prints with a template
    ' file holding body; returns its DS_SLNO. The caller deletes the file (TemplateFile(p)).
    Private Shared Function TemplateSummary(ByVal p As String, ByVal name As String, ByVal body As String) As Long
        ' Patient is seeded before Seed.All so the row keeps this name, because Seed.All's own
        ' Patient insert then hits ON CONFLICT DO NOTHING; the assertions look for the name
        ' upper-cased by the page.
        Seed.Patient(p & "PT", name)
        Seed.All(p)
        IPDischargeTests.Template(p, "DIAGNOSIS", "Final Diagnosis")
        ' The department and speciality codes are the ones Seed.Doctor derives from doctor <p>DR,
        ' so this row ties that doctor's summaries to the file; ON CONFLICT lets a rerun pass when
        ' the mapping already exists.
        Site.Exec("INSERT INTO dept_html_format VALUES (@p0, @p1, @p2) ON CONFLICT DO NOTHING", "D" & p & "DR", "S" & p & "DR", p & ".html")
        ' The page fills the bracketed placeholders, and body is spliced in before [DisDetails],
        ' so a caller can inject extra markup such as the image the renderer-failure test relies
        ' on.
        IO.File.WriteAllText(TemplateFile(p), "<html><body><h2>[RptHeader]</h2><p>Patient: [PatName] ([PatID])</p>" & body & "[DisDetails]</body></html>")
        Return IPDischargeTests.Summary(p, New Dictionary(Of String, Object) From {{"dsc_diagnosis", "Viral fever"}})
    End Function

    ' A summary of admission <p>IP (patient <p>PT, named name) with its diagnosis, laid out without a template file.
    Private Shared Sub PlainSummary(ByVal p As String, ByVal name As String, ByVal diagnosis As String)
        Seed.Patient(p & "PT", name)
        Seed.All(p)
        IPDischargeTests.Template(p, "DIAGNOSIS", "Final Diagnosis")
        IPDischargeTests.Summary(p, New Dictionary(Of String, Object) From {{"dsc_diagnosis", diagnosis}})
    End Sub

    ''' <summary>
    ''' Each test deletes this file in a Finally, so a failed assertion does not leave the template
    ''' behind for later runs.
    ''' </summary>
    Private Shared Function TemplateFile(ByVal p As String) As String
        Return IO.Path.Combine(IPDischargeTests.SiteHtmlFolder(), "DischargeSummaryHtmls", p & ".html")
    End Function

    ' The text of a PDF, by pdftotext (Debian's poppler-utils).
    Private Shared Function PdfText(ByVal pdf As Byte()) As String
        ' pdftotext reads from a path, so the bytes are written to a temp file first, and the
        ' Finally removes it even if the process cannot start.
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(file, pdf)
        Try
            ' The "-" output argument makes pdftotext write the text to standard output;
            ' UseShellExecute must be False for RedirectStandardOutput to be allowed.
            Using proc = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("pdftotext", """" & file & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                ' Standard output is read to the end before WaitForExit, so the child cannot stall
                ' on a full pipe while the test waits for it.
                Dim text = proc.StandardOutput.ReadToEnd()
                proc.WaitForExit()
                Return text
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Function

    ''' <summary>
    ''' The whole first header value is returned, e.g. "inline; filename=DischargeSummary.pdf", so
    ''' the tests check the disposition type and the name together.
    ''' </summary>
    Private Shared Function FileName(ByVal r As HttpResponseMessage) As String
        Return r.Content.Headers.GetValues("Content-Disposition").First()
    End Function

    <Fact>
    Public Sub PdfPrintDownloadsTheTemplateSummaryAsPdfAndCountsThePrint()
        Const p = "PDA"
        Dim ds = TemplateSummary(p, "Zacharias Pdfprint", "")
        Try
            ' A plain GET with Pdfprint=Y and DsSlno asks for the PDF directly, with no postback.
            Dim r = Site.SignedIn(p & "H").Get(Site.PagePath & "?Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR&Pdfprint=Y&DsSlno=" & ds)

            Assert.Equal("application/pdf", r.Content.Headers.ContentType.MediaType)
            Assert.Equal("inline; filename=DischargeSummary.pdf", FileName(r))
            Dim text = PdfText(r.Content.ReadAsByteArrayAsync().Result)
            Assert.Contains("Patient: ZACHARIAS PDFPRINT (PDAPT)", text)
            Assert.Contains("Viral fever", text)
            ' One download leaves the count at 1, which shows that this path records the print by
            ' itself.
            Assert.Equal(1, CInt(Site.Scalar("SELECT dsn_printcount FROM discharge_summary WHERE ds_slno = @p0", ds)))
        Finally
            IO.File.Delete(TemplateFile(p))
        End Try
    End Sub

    <Fact>
    Public Sub PrintButtonPostbackDownloadsTheShownSummaryAsPdf()
        Const p = "PDB"
        PlainSummary(p, "Yolanda Printbutton", "Dengue fever")

        ' btprint is the postback target; the summary has no template file, so the PDF comes from
        ' the page's default layout.
        Dim r = Site.SignedIn(p & "H").PostBack("Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR", "btprint")

        Assert.Equal("application/pdf", r.Content.Headers.ContentType.MediaType)
        Assert.Equal("inline; filename=DischargeSummary.pdf", FileName(r))
        Dim text = PdfText(r.Content.ReadAsByteArrayAsync().Result)
        Assert.Contains("YOLANDA PRINTBUTTON", text)
        Assert.Contains("Dengue fever", text)
    End Sub

    <Fact>
    Public Sub DocDownloadExportSendsTheSummaryAsWordDocument()
        Const p = "PDC"
        PlainSummary(p, "Xavier Worddoc", "Typhoid fever")

        Dim r = Site.SignedIn(p & "H").PostBack("Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR&Export=Y&DocDownload=Y", "btnExport")

        Assert.Equal("application/vnd.ms-word", r.Content.Headers.ContentType.MediaType)
        ' The name carries the patient number: DischargeSummary_ + PDCPT + .doc; with
        ' DocDownload=Y the disposition is checked as attachment.
        Assert.Equal("attachment; filename=DischargeSummary_PDCPT.doc", FileName(r))
        Dim doc = r.Content.ReadAsStringAsync().Result
        Assert.Contains("XAVIER WORDDOC", doc)
        Assert.Contains("Typhoid fever", doc)
    End Sub

    ' wkhtmltopdf refuses file: links (local file access is off) and exits with code 1: the page then
    ' keeps the summary's HTML under Errorlog/ and logs the renderer's error, and shows the summary.
    <Fact>
    Public Sub RendererFailureSavesTheHtmlAndLogsTheError()
        Const p = "PDD"
        TemplateSummary(p, "Walter Failrender", "<img src='file:///etc/hostname'>")
        ' Errorlog sits beside the HTML folder, under that folder's parent directory.
        Dim errorlog = IO.Path.Combine(IO.Path.GetDirectoryName(IPDischargeTests.SiteHtmlFolder()), "Errorlog")
        Dim logFile = IO.Path.Combine(errorlog, "ErrorLog_" & Date.Now.ToString("yyyyMMdd") & ".txt")
        ' The saved files and the log length are snapshotted before the request, so the assertions
        ' see only what this request added, even when earlier runs left files.
        Dim savedBefore = IO.Directory.GetFiles(errorlog, "DIS_*.html")
        Dim logBefore = If(IO.File.Exists(logFile), IO.File.ReadAllText(logFile).Length, 0)
        Try
            Dim r = Site.SignedIn(p & "H").Get(Site.PagePath & "?Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR&Pdfprint=Y")

            ' When rendering fails, the response is the HTML page rather than a PDF.
            Assert.Equal("text/html", r.Content.Headers.ContentType.MediaType)
            Assert.Contains("Patient: WALTER FAILRENDER", r.Content.ReadAsStringAsync().Result)
            Dim saved = IO.Directory.GetFiles(errorlog, "DIS_*.html").Except(savedBefore)
            Assert.Contains(saved, Function(f) IO.File.ReadAllText(f).Contains("Patient: WALTER FAILRENDER"))
            ' Substring from the earlier length reads only the text appended to today's log during
            ' this request.
            Assert.Contains("Exit with code 1 due to network error: ProtocolUnknownError", IO.File.ReadAllText(logFile).Substring(logBefore))
        Finally
            IO.File.Delete(TemplateFile(p))
        End Try
    End Sub

End Class
