' Hospital, doctor and patient data through the page: hospital header, patient table, doctor's department,
' hospital settings, menu rights, digital-bill flag, scanned file path (the portal user: GenFunctionTests).
' Each test uses its own prefix for every code it inserts.
Public Class HospitalAndPatientTests

    Private Const Denied As String = "No Rights to access Discharge summary"

    ' A summary of admission <p>IP (patient <p>PT, doctor <p>DR) written in hospital mhCode; returns the page query.
    Private Shared Function Summary(ByVal p As String, ByVal mhCode As String, Optional ByVal ipNo As String = Nothing) As String
        ipNo = If(ipNo, p & "IP")
        Dim ds = Site.Scalar("INSERT INTO discharge_summary (ip_no, pt_no, do_code, dsc_mhcode) VALUES (@p0, @p1, @p2, @p3) RETURNING ds_slno", ipNo, p & "PT", p & "DR", mhCode)
        Return "Pt_No=" & p & "PT&IpNo=" & ipNo & "&DoCode=" & p & "DR&DsSlno=" & ds
    End Function

    Friend Shared Sub Right(ByVal mhCode As String, ByVal userCode As String)
        Site.Exec("INSERT INTO menu VALUES ('ALLOW_ACCESS_SUMMARY', 'DS', 'S') ON CONFLICT DO NOTHING")
        Site.Exec("INSERT INTO user_menu VALUES (@p0, @p1, 'ALLOW_ACCESS_SUMMARY')", mhCode, userCode)
    End Sub

    <Fact>
    Public Sub SummaryShowsTheHospitalHeaderAndThePatientTable()
        Const p = "L1V"
        Seed.Hospital(p & "H", "St Mary Hospital", digitalBill:="Y")
        Site.Exec("UPDATE hospital SET MHC_LOADHOSPHEADINDS = 'Y', MHC_ADDRESS3 = 'Kerala', MHC_ADDRESS4 = 'India' WHERE MH_CODE = @p0", p & "H")
        Seed.Doctor(p & "DR", p & "H")
        Seed.Patient(p & "PT", "baby of latha & ravi", "M", New Date(1980, 5, 1), "ravi@mail.test", "9847012345")
        Seed.Admission(p & "IP", p & "PT", p & "DR", p & "H")
        Site.Exec("INSERT INTO scanned_file_path VALUES (@p0, 'http://files.test/scans')", p & "PT")
        Site.Exec("INSERT INTO doctor_settings VALUES (@p0, '', 'Y')", p & "DR")
        Dim q = Summary(p, p & "H")
        Site.Exec("INSERT INTO discharge_file (pt_no, ds_slno, filetype, ftpfilename) VALUES (@p0, @p1, 'Image', 'xray.jpg')", p & "PT", CLng(q.Substring(q.LastIndexOf("=") + 1)))

        Dim html = Site.SignedIn(p & "H").Page(q & "&DispDDate=Y&MLC=Y")

        For Each s In {"St Mary Hospital", "Main Road<br/> Kochi<br/> Kerala<br/> India<br/>Phone : 0484 111222<br/> Email : info@hosp.test",
                       "DEPARTMENT OF General Medicine", "Male / 43 Years", "BABY OF LATHA &amp; RAVI", "0484 222333", "House 1", "Street 2,Town 3",
                       "01/03/2024 10:30:00 AM", "06/03/2024 10:30:00 AM", "9847012345", "Ward A / B-12",
                       "id=""hdnDigitalBill"" type=""hidden"" value=""Y""", "id=""hdnDocSelEnable"" type=""hidden"" value=""Y""",
                       "<img src='http://files.test/scans/DischargeSummaryFiles/" & p & "PT//xray.jpg'"}
            Assert.Contains(s, html)
        Next
    End Sub

    ' The summary's hospital heads it (mhCode), the signed-in one heads the side panel (no mhCode);
    ' the department is that of the summary's doctor (Criteria DoCode), not of the hospital's first doctor.
    <Fact>
    Public Sub HeaderHospitalAndDepartmentFollowTheSummary()
        Const p = "L1C"
        Seed.Hospital(p & "H", "Signed In Hospital")
        Site.Exec("UPDATE hospital SET MHC_LOADHOSPHEADINDS = 'Y' WHERE MH_CODE = @p0", p & "H")
        Seed.Hospital(p & "C", "Riverside Clinic", type:="C")
        Seed.Doctor(p & "A", p & "C", deptHeading:="OTHER UNIT")
        Seed.Doctor(p & "DR", p & "C", deptHeading:="NEPHROLOGY UNIT")
        Seed.Patient(p & "PT")
        Seed.Admission(p & "IP", p & "PT", p & "DR", p & "C")
        Dim q = Summary(p, p & "C")
        Dim s = Site.SignedIn(p & "H")

        Dim html = s.Page(q)
        Assert.Contains("Riverside Clinic", html)
        Assert.DoesNotContain("Signed In Hospital", html)
        Assert.Contains("NEPHROLOGY UNIT", html)
        Assert.DoesNotContain("OTHER UNIT", html)

        html = s.Page(q & "&SidePanel=Y")
        Assert.Contains("Signed In Hospital", html)
        Assert.Contains("NEPHROLOGY UNIT", html)
        Assert.DoesNotContain("OTHER UNIT", html)
    End Sub

    ' DS-access-from: an admission before it needs the ALLOW_ACCESS_SUMMARY right in the signed-in hospital.
    <Fact>
    Public Sub AdmissionBeforeDsAccessFromNeedsTheAccessRight()
        Const p = "L1R"
        Seed.Hospital(p & "H", dsAccessFrom:=New Date(2024, 6, 1))
        Seed.Hospital(p & "O")
        Seed.Doctor(p & "DR", p & "H")
        Seed.Patient(p & "PT")
        Seed.Admission(p & "IP", p & "PT", p & "DR", p & "H", New Date(2024, 5, 31, 23, 0, 0))
        Seed.Admission(p & "IN", p & "PT", p & "DR", p & "H", New Date(2024, 6, 1, 8, 0, 0))
        Right(p & "H", "WITHRIGHT")
        Right(p & "O", "ELSEWHERE")
        Dim before = Summary(p, p & "H")
        Dim after = Summary(p, p & "H", p & "IN")

        Assert.Contains(Denied, Site.SignedIn(p & "H", "NORIGHT").Page(before))
        Assert.Contains(Denied, Site.SignedIn(p & "H", "ELSEWHERE").Page(before))
        Dim html = Site.SignedIn(p & "H", "WITHRIGHT").Page(before)
        Assert.DoesNotContain(Denied, html)
        Assert.Contains("DISCHARGE SUMMARY</th>", html)
        html = Site.SignedIn(p & "H", "NORIGHT").Page(after)
        Assert.DoesNotContain(Denied, html)
        Assert.Contains("DISCHARGE SUMMARY</th>", html)
    End Sub

    ' A template summary: ward/bed, admitting doctor, surgery date and qualification of the admission;
    ' the digital summary dialog gets the patient's e-mail and mobile.
    <Fact>
    Public Sub TemplateAndDigitalSummaryCarryTheAdmissionsDetails()
        Const p = "L1T"
        Seed.Patient(p & "PT", "baby of asha & anil")
        Dim inPatientId = Seed.All(p)
        Site.Exec("INSERT INTO inpatient_surgery (INPATIENT_ID, SUD_DATE) VALUES (@p0, '2024-03-02 09:15'), (@p0, '2024-03-03 14:40')", inPatientId)
        Site.Exec("INSERT INTO dept_html_format VALUES (@p0, @p1, @p2)", "D" & p & "DR", "S" & p & "DR", p & ".html")
        Dim path = IO.Path.Combine(IPDischargeTests.SiteHtmlFolder(), p & ".html")
        IO.File.WriteAllText(path, "<div id='l1t'>[WardBed]|[Consultant]|[SurgDate]|[ConsultantQual]|[PatGenAge]|[DisDate]|[PatName]</div>")
        Dim q = Summary(p, p & "H")
        Dim html, notDischarged As String
        Try
            html = Site.SignedIn(p & "H").Page(q)
            ' Not yet discharged and opened without the IP number: the date written on the summary.
            Site.Exec("UPDATE inpatient SET ipd_dischargedate = NULL WHERE ip_no = @p0", p & "IP")
            Site.Exec("UPDATE discharge_summary SET disdate = '2024-03-09 14:05', approved = 'Y' WHERE ip_no = @p0", p & "IP")
            notDischarged = Site.SignedIn(p & "H").Page(q.Replace("IpNo=" & p & "IP&", ""))
        Finally
            IO.File.Delete(path)
        End Try

        Assert.Contains("<div id='l1t'>Ward A/B-12|Dr. Dr " & p & "DR|03/03/2024 02:40:00 PM|MBBS, MD|Male / 43 Years|06/03/2024 10:30:00 AM|BABY OF ASHA &amp; ANIL</div>", html)
        Assert.Contains("|Male / 43 Years|09/03/2024 02:05:00 PM|BABY OF ASHA &amp; ANIL</div>", notDischarged)
        Assert.Contains("id=""hdnEmail"" type=""hidden"" value=""pt@mail.test""", html)
        Assert.Contains("id=""hdnMobile"" type=""hidden"" value=""9800000001""", html)
    End Sub

End Class
