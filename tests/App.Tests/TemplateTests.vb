' A department mapped to a print template file, through the page.
Public Class TemplateTests

    <Fact>
    Public Sub TemplateIsFilledAndLaidOutFromItsPrintTables()
        Const p = "G6T"
        Seed.All(p)
        ' The distinctive type description lets the test prove that the DocType field, marked N,
        ' stays hidden.
        Seed.Doctor(p & "AS", p & "H", "Asha " & p, typeDesc:="Junior " & p)
        ' The distinctive qualification lets the test prove that Qualification, marked N in
        ' DisApproval, is hidden; this doctor becomes the preparer below.
        Seed.Doctor(p & "PR", p & "H", "Priya " & p, qual:="FRCS " & p)
        IPDischargeTests.Template(p, "TREATMENT", "Treatment Given", "ADVICE ON DISCHARGE", "Advice Given")
        ' preparedcode makes Priya the doctor shown under [DisApproval].
        Dim ds = IPDischargeTests.Summary(p, New Dictionary(Of String, Object) From {{"treatment", "Rest " & p}, {"preparedcode", p & "PR"}})
        ' With no amounts, the medicine row has three empty cells after the name, as the Calcium
        ' assertion expects.
        IPDischargeTests.MedicineWithoutAmounts(ds)
        ' The assertions expect this row for the admitting doctor to come out bold, and the next
        ' one for Asha plain.
        IPDischargeTests.Panel(ds, p & "DR", p & "DR", 1, "LEFT")
        IPDischargeTests.Panel(ds, p & "DR", p & "AS", 1, "LEFT")
        Dim file = p & ".html"
        Site.Exec("INSERT INTO dept_html_format VALUES (@p0, @p1, @p2)", "D" & p & "DR", "S" & p & "DR", file)
        Dim path = IO.Path.Combine(IPDischargeTests.SiteHtmlFolder(), file)
        ' Each PrintTable line is field|caption|Y or N, with a style after ||. The assertions show
        ' width:61% reaching the panel div, the colours reaching the doctor spans, N hiding a
        ' field, and only the part of the caption before ~ being shown.
        IO.File.WriteAllText(path,
            "<div id='g6head'>[HospName] / [PatName] / [IpNo] / [RptHeader][DuplicatePrint]</div>" & vbLf &
            "[DivDocPanel]" & vbLf & "[DisDetails]" & vbLf & "[DisApproval]" & vbLf &
            "<!--PrintTable DivDocPanel|DOCTORS OF G6T" & vbLf &
            "LeftPanel||Y||width:61%" & vbLf & "Doctor||Y||color:#a1a1a1" & vbLf & "break||Y" & vbLf & "DocType||N" & vbLf & "-->" & vbLf &
            "<!--PrintTable DisApproval|Horizontal" & vbLf &
            "Caption|Made by G6T~Checked by G6T|Y" & vbLf & "Doctor||Y||color:#b2b2b2" & vbLf & "Qualification||N" & vbLf & "-->" & vbLf &
            "<!--PrintTable AdviceOnDischarge" & vbLf & "Medicine|Medicine|Y" & vbLf & "Dosage|Dose|Y" & vbLf & "Period|Days|Y" & vbLf & "Quantity|Qty|Y" & vbLf & "-->")
        Dim web = Site.SignedIn(p & "H")
        Dim query = "Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR"
        Dim html, again As String
        Try
            ' Carriage returns are stripped so the vbLf-joined expected fragments match regardless
            ' of the page's line endings.
            html = web.Page(query).Replace(vbCr, "")
            ' one copy printed through the page's print link (page method SavePrintcount)
            web.Client.PostAsync(Site.PagePath & "/SavePrintcount", New Net.Http.StringContent("{""dsslno"":""" & ds & """}", Text.Encoding.UTF8, "application/json")).Wait()
            ' The page is loaded a second time after one print was counted, to catch the duplicate
            ' marker.
            again = web.Page(query)
        Finally
            ' The file can go before the assertions, because they only use the HTML already
            ' captured.
            IO.File.Delete(path)
        End Try

        ' The placeholders are filled.
        Assert.Contains("<div id='g6head'>Hospital G6TH / PATIENT G6TPT / G6TIP / DISCHARGE SUMMARY</div>", html)
        Assert.Contains("Rest " & p, html)
        Assert.Contains("<td style=''>Calcium (Shelcal) </td>" & vbLf & "<td style=''></td>" & vbLf & "<td style=''></td>" & vbLf & "<td style=''></td>" & vbLf & "      </tr>", html)
        ' [DivDocPanel]: caption, panel style and the visible fields in order; DocType is hidden.
        Assert.Contains("<div id='DstopPanel' style='font-weight:bold;margin-top:20px;' >DOCTORS OF G6T</div>", html)
        Assert.Contains("<div id='divDsDrPanel' style='width:61%'>", html)
        Assert.Contains("<span style='color:#a1a1a1' ><b>Dr. Dr G6TDR </b></span>" & vbLf & " <br/>", html)
        Assert.Contains("<span style='color:#a1a1a1'>Dr. Asha G6T </span>" & vbLf & " <br/>", html)
        Assert.DoesNotContain("Junior G6T", html)
        ' [DisApproval]: horizontal layout, the caption's first part, the doctor; Qualification is hidden.
        Assert.Contains("<div id='Divprepared' style='width:40%;float:left;'>", html)
        Assert.Contains("<b>Made by G6T</b>", html)
        Assert.Contains("<span style='color:#b2b2b2' ><b> Dr.Priya G6T </b></span>", html)
        Assert.DoesNotContain("FRCS G6T", html)
        ' The definitions stay in their comments: each block is laid out once.
        Assert.Single(Text.RegularExpressions.Regex.Matches(html, "id='divDsDrPanel'"))
        ' The definition block is still in the output as written, yet Assert.Single above shows it
        ' was laid out only once.
        Assert.Contains("<!--PrintTable DisApproval|Horizontal" & vbLf & "Caption|", html)
        ' "(Duplicate)" once a copy was printed.
        Assert.DoesNotContain("(Duplicate)", html)
        ' again keeps its carriage returns, but this fragment has no line break, so it still
        ' matches.
        Assert.Contains("DISCHARGE SUMMARY(Duplicate)</div>", again)
    End Sub

End Class
