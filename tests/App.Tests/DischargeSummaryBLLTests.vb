' DischargeSummaryBLL through the page: previous discharges, the print count, the
' section template, units / referring doctor / footer / attached files, and the summary chosen by its serials.
' Each test uses its own prefix for every code it inserts; IPDischargeTests.Summary / Template insert the rows.
Public Class DischargeSummaryBLLTests

    ''' <summary>
    ''' cols alternates column name and value, so Summary(p, "dsc_diagnosis", "Gastritis") gives
    ''' {dsc_diagnosis: Gastritis}. An odd count fails at cols(i + 1), and a repeated name keeps its
    ''' last value.
    ''' </summary>
    Private Shared Function Summary(ByVal p As String, ByVal ParamArray cols() As Object) As Long
        Dim d As New Dictionary(Of String, Object)
        For i = 0 To cols.Length - 1 Step 2
            d(CStr(cols(i))) = cols(i + 1)
        Next
        Return IPDischargeTests.Summary(p, d)
    End Function

    ''' <summary>
    ''' The default view's query, without CallFrom, for the prefix's patient, admission and doctor.
    ''' </summary>
    Private Shared Function Url(ByVal p As String) As String
        Return "Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR"
    End Function

    <Fact>
    Public Sub PreviousDischargesListTheNewestFirstAndLoadIt()
        Const p = "DSW"
        Seed.All(p, New Date(2023, 1, 10))
        IPDischargeTests.Template(p, "DIAGNOSIS", "Final Diagnosis")
        Summary(p, "dsc_diagnosis", "Old fracture")
        ' A newer admission with another doctor in another hospital.
        Seed.Hospital(p & "2H", "Second Clinic")
        Seed.Doctor(p & "2DR", p & "2H", "Yolanda New")
        ' A newer admission in another hospital, expected first in the list and loaded by default.
        Seed.Admission(p & "2IP", p & "PT", p & "2DR", p & "2H", New Date(2024, 2, 1))
        IPDischargeTests.Template(p & "2", "DIAGNOSIS", "Final Diagnosis")
        Site.Exec("INSERT INTO discharge_summary (ip_no, pt_no, do_code, dsc_mhcode, dsc_diagnosis) VALUES (@p0, @p1, @p2, @p3, 'Newer asthma')",
                  p & "2IP", p & "PT", p & "2DR", p & "2H")
        ' The current admission (not yet released) is not a previous discharge.
        Seed.Admission(p & "3IP", p & "PT", p & "DR", p & "H", New Date(2024, 6, 1))
        ' With no release date, this admission does not count as a previous discharge, even though
        ' it has a summary.
        Site.Exec("UPDATE inpatient SET ipd_releasedate = NULL WHERE ip_no = @p0", p & "3IP")
        Site.Exec("INSERT INTO discharge_summary (ip_no, pt_no, do_code, dsc_mhcode, dsc_diagnosis) VALUES (@p0, @p1, @p2, @p3, 'Current stay')",
                  p & "3IP", p & "PT", p & "DR", p & "H")
        Dim web = Site.SignedIn(p & "H")

        ' WEDISCH is given no IpNo; the page must choose the admission itself.
        Dim html = web.Page("CallFrom=WEDISCH&Pt_No=" & p & "PT&DoCode=" & p & "DR")

        ' IndexOf returns -1 when the marker is missing, and Substring then throws, so a missing
        ' list fails the test here.
        Dim list = html.Substring(html.IndexOf("id='tblPrevDisch'"))
        list = list.Substring(0, list.IndexOf("</ul>"))
        ' Without (?s), "." does not cross line breaks, so both items must sit on one line. The
        ' newest admission comes first and is marked MenuActive.
        Assert.Matches("<li class='MenuActive'\s+data-ipno=""" & p & "2IP"".*data-disdate=""06/02/2024"".*Dr. Yolanda New.*Second Clinic.*" &
                       "<li\s+data-ipno=""" & p & "IP"".*data-admdate=""10/01/2023"".*Dr. Dr " & p & "DR", list)
        Assert.DoesNotContain(p & "3IP", list)
        ' Only the newest discharge is loaded: its diagnosis, doctor and hospital show, and the
        ' older diagnosis does not.
        Assert.Contains("Newer asthma", html)
        Assert.DoesNotContain("Old fracture", html)
        Assert.Matches("id=""spnDoctor""[^>]*>Dr. Yolanda New<", html)
        Assert.Matches("id=""SpnHospital""[^>]*>Second Clinic<", html)

        html = web.Page("CallFrom=WEDISCH&Pt_No=" & p & "NONE&DoCode=" & p & "DR")
        Assert.Contains("There is no previous discharge summary available.", html)
        ' Only the text up to the first </ul> is checked, and it must contain no list item.
        Assert.DoesNotContain("<li", html.Substring(html.IndexOf("id='tblPrevDisch'")).Split({"</ul>"}, StringSplitOptions.None)(0))
    End Sub

    ' Each print through the page method counts one more copy; an unknown summary fails.
    <Fact>
    Public Sub EveryPrintCountsOneMoreCopy()
        Const p = "DSP"
        Seed.All(p)
        Dim ds = Summary(p, "dsc_diagnosis", "Gastritis")
        Dim web = Site.SignedIn(p & "H")
        web.Page(Url(p))
        ' Viewing the page alone leaves the count at 0.
        Assert.Equal(0, CInt(Site.Scalar("SELECT dsn_printcount FROM discharge_summary WHERE ds_slno = @p0", ds)))
        For n = 1 To 2
            ' The JSON body carries the serial as a string. The reply is wrapped as {"d":...} and
            ' holds the string "True", and the count rises to 1, then 2.
            Dim r = web.Client.PostAsync(Site.PagePath & "/SavePrintcount", New Net.Http.StringContent("{""dsslno"":""" & ds & """}", Text.Encoding.UTF8, "application/json")).Result
            Assert.Equal("{""d"":""True""}", r.Content.ReadAsStringAsync().Result)
            Assert.Equal(n, CInt(Site.Scalar("SELECT dsn_printcount FROM discharge_summary WHERE ds_slno = @p0", ds)))
        Next
        ' Serial -1 matches no summary, so the method answers "Failed".
        Dim bad = web.Client.PostAsync(Site.PagePath & "/SavePrintcount", New Net.Http.StringContent("{""dsslno"":""-1""}", Text.Encoding.UTF8, "application/json")).Result
        Assert.Equal("{""d"":""Failed""}", bad.Content.ReadAsStringAsync().Result)
    End Sub

    ' The department's sections in print order (not the order entered); a death section only on a death
    ' summary; a hospital's own section prints its summary column, or on a new-style summary its note.
    <Fact>
    Public Sub SectionTemplatePrintsInOrderWithDeathSectionsOnlyWhenDead()
        Const p = "DST"
        Seed.All(p)
        Dim dp = "D" & p & "DR"
        ' dtc_new "Y" marks a hospital's own section, tied to a summary column through
        ' dtc_dbcolumnname; dtc_mortality "Y" limits a section to death summaries.
        Dim ins = "INSERT INTO discharge_template (dp_code, dtc_desc, dtc_displaydescrpt, dtc_new, dtc_dbcolumnname, dtc_printorder, dtc_mortality) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) RETURNING slno"
        ' The sections are inserted in print order 3, 1, 2, 4, so correct output proves they are
        ' sorted by dtc_printorder.
        Site.Scalar(ins, dp, "TREATMENT", "Zeta Treatment", "N", Nothing, 3, "N")
        Site.Scalar(ins, dp, "COURSE IN HOSPITAL", "Alpha Course", "N", Nothing, 1, "N")
        Dim own = CInt(Site.Scalar(ins, dp, "EVENTS", "Beta Events", "Y", "discussion", 2, "N"))
        Site.Scalar(ins, dp, "LAST HOURS", "Omega Last Hours", "Y", "xrayfind", 4, "Y")
        Dim ds = Summary(p, "dsc_course", "Course text", "treatment", "Treatment text", "discussion", "Events text", "xrayfind", "Last hours text")
        Dim web = Site.SignedIn(p & "H")

        Dim html = web.Page(Url(p))
        ' (?s) lets "." span lines; the expected order 1, 2, 3 is Alpha, Beta, Zeta.
        Assert.Matches("(?s)Alpha Course.*Course text.*Beta Events.*Events text.*Zeta Treatment.*Treatment text", html)
        Assert.DoesNotContain("Omega Last Hours", html)

        ' Setting a death registration date turns the summary into a death summary, which brings
        ' in the mortality section.
        Site.Exec("UPDATE discharge_summary SET deathregdate = '2024-03-04 05:00' WHERE ds_slno = @p0", ds)
        html = web.Page(Url(p))
        Assert.Matches("(?s)Zeta Treatment.*Omega Last Hours.*Last hours text", html)

        ' With entrymode 'N', the own section prints its discharge_note instead of the discussion
        ' column. The note is stored HTML-encoded and expected as real markup.
        Site.Exec("UPDATE discharge_summary SET deathregdate = NULL, entrymode = 'N' WHERE ds_slno = @p0", ds)
        Site.Exec("INSERT INTO discharge_note (ds_slno, dtn_slno, dsc_description) VALUES (@p0, @p1, '&lt;b&gt;Note of events&lt;/b&gt;')", ds, own)
        html = web.Page(Url(p))
        Assert.Matches("(?s)Beta Events.*<b>Note of events</b>", html)
        Assert.DoesNotContain("Events text", html)
    End Sub

    ' The doctor's unit under the department heading with its head, OP days and staff; the referring doctor;
    ' the medico-legal footer (treating unit, unit chief); the summary's attached images.
    <Fact>
    Public Sub UnitReferringDoctorFooterAndAttachedImages()
        Const p = "DSU"
        Seed.All(p)
        Seed.Doctor(p & "HD", p & "H", "Hari Head")
        Seed.Doctor(p & "PR", p & "H", "Prema Prof")
        Site.Exec("INSERT INTO unit VALUES (@p0, 'Unit Three', 'monday, thursday')", p & "U")
        ' The assertions expect flag 'Y' to mark the unit head, and codes AS and PR to print as
        ' Assistant Professor and Professor.
        Site.Exec("INSERT INTO unit_doctor VALUES (@p0, @p1, 'N', 'AS'), (@p0, @p2, 'Y', NULL), (@p0, @p3, 'N', 'PR')", p & "U", p & "DR", p & "HD", p & "PR")
        Site.Exec("INSERT INTO referring_doctor VALUES (@p0, 'Rita Referrer')", p & "RF")
        IPDischargeTests.Template(p, "DIAGNOSIS", "Final Diagnosis")
        Dim ds = Summary(p, "dsc_diagnosis", "Sprain", "ref_do_code", p & "RF")
        ' Of these three files, only the image on this summary may show. The pdf and the image on
        ' serial ds + 1000 must not.
        Site.Exec("INSERT INTO discharge_file (pt_no, ds_slno, filetype, ftpfilename) VALUES (@p0, @p1, 'Image', 'xray1.png'), (@p0, @p1, 'Pdf', 'report.pdf'), (@p0, @p1 + 1000, 'Image', 'other.png')", p & "PT", ds)

        ' MLC=Y adds the medico-legal footer with the treating unit and unit chief.
        Dim html = Site.SignedIn(p & "H").Page(Url(p) & "&MLC=Y")

        Assert.Contains("DEPARTMENT OF General Medicine - Unit Three</th>", html)
        ' The bounded gaps .{0,150} and .{0,300} keep each name close to its role, so a name
        ' elsewhere on the page cannot match.
        Assert.Matches("(?s)<b>Unit Head</b></td>.{0,150}Dr. Hari Head .{0,300}Monday, Thursday", html)
        Assert.Matches("(?s)<b>Professor</b></td>.{0,150}Dr. Prema Prof ", html)
        Assert.Matches("(?s)<b>Assistant Professor</b></td>.{0,150}Dr. Dr " & p & "DR ", html)
        Assert.Contains("<td>Dr. Rita Referrer</td>", html)
        Assert.Matches("(?s)Treating Unit</td><td>:</td><td[^>]*> Unit Three</td>.{0,100}Unit Chief </td><td>:</td><td[^>]*>Hari Head</td>", html)
        ' The image link is expected to contain "/DSUPT//xray1.png'" exactly as written.
        Assert.Contains("/" & p & "PT/" & "/xray1.png'", html)
        Assert.DoesNotContain("report.pdf", html)
        Assert.DoesNotContain("other.png", html)
    End Sub

    ' The default view records the request's transfer serial on the admission's summary of that doctor;
    ' the serials then choose the summary, a transfer's prints as TREATMENT SUMMARY; none: not prepared.
    <Fact>
    Public Sub TransferSerialIsRecordedAndSerialsChooseTheSummary()
        Const p = "DSR"
        Seed.All(p)
        IPDischargeTests.Template(p, "DIAGNOSIS", "Final Diagnosis")
        Dim ds = Summary(p, "dsc_diagnosis", "Ward stay text")
        ' A second summary on the same admission, tied to visit 55; the first has no visit serial.
        Summary(p, "dsc_diagnosis", "Visit text", "cv_slno", 55)
        Dim web = Site.SignedIn(p & "H")

        ' The default view writes 77 into tr_slno of the ward summary and prints it under the
        ' TREATMENT SUMMARY heading.
        Dim html = web.Page(Url(p) & "&TrSlno=77")
        Assert.Equal(77L, CLng(Site.Scalar("SELECT tr_slno FROM discharge_summary WHERE ds_slno = @p0", ds)))
        Assert.Contains("Ward stay text", html)
        Assert.Contains(">TREATMENT SUMMARY</th>", html)

        ' ASP.NET query keys are case-insensitive, so CVSLNO selects visit 55 like CvSlno.
        html = web.Page(Url(p) & "&CVSLNO=55")
        Assert.Contains("Visit text", html)
        Assert.DoesNotContain("Ward stay text", html)

        ' An unknown admission gives the not-prepared message, and serial 78 is written to no
        ' summary.
        html = web.Page("Pt_No=" & p & "PT&IpNo=" & p & "NOIP&DoCode=" & p & "DR&TrSlno=78")
        Assert.Contains("Discharge summary not prepared", html)
        Assert.Equal(0L, CLng(Site.Scalar("SELECT count(*) FROM discharge_summary WHERE tr_slno = 78")))
    End Sub

End Class
