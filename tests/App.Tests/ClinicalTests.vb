' Clinical data through the page: the pre-discharge summary and the lab and radiology
' results of a summary. Each test uses its own prefix for every code it inserts.
Public Class ClinicalTests

    ' The pre-discharge template is one for all: every test ensures the same sections with the same headings.
    Private Shared Sub PreDischargeTemplate()
        ' ON CONFLICT DO NOTHING lets this insert run again, in any test and in any order, without
        ' failing where a row clashes with one already there. The section headings therefore stay
        ' the same for every test.
        Site.Exec("INSERT INTO pre_discharge_template (dtc_predisdbcoulmnname, dtc_displaydesc) VALUES" &
                  " ('chiefcomplaints', 'Chief Complaints'), ('pasthistory', 'Past History'), ('hospitalcourse', 'Course In Hospital')" &
                  " ON CONFLICT DO NOTHING")
    End Sub

    ' A consultation of patient <p>PT with doctor doCode (in admission ipNo, or an out-patient one when Nothing); returns its OPN_KEY.
    Private Shared Function Consultation(ByVal p As String, ByVal doCode As String, ByVal ipNo As String, ByVal visit As Date, Optional ByVal othDiag As String = Nothing, Optional ByVal othAdvice As String = Nothing, Optional ByVal othInvest As String = Nothing) As Long
        ' RETURNING opn_key hands back the new row's key in the same statement, so callers can
        ' hang diagnoses and medicines on it. The values bind to @p0..@p6 in argument order. A
        ' Nothing ipNo stores a null admission, which makes it an out-patient consultation.
        Return CLng(Site.Scalar("INSERT INTO consultation (pt_no, do_code, ip_no, vsd_date, ipc_othrdiagnosis, ipc_othradvice, ipc_othrinvestigation) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6) RETURNING opn_key",
                                p & "PT", doCode, ipNo, visit, othDiag, othAdvice, othInvest))
    End Function

    ''' <summary>
    ''' In the first test, level 1 (I21.0) is expected before level 2 (E11.9) even though it is
    ''' inserted second. Type 1 is expected to print with a "?" mark and type 0 without it.
    ''' </summary>
    Private Shared Sub Diagnosis(ByVal opnKey As Long, ByVal level As Integer, ByVal type As Integer, ByVal code As String, ByVal desc As String)
        Site.Exec("INSERT INTO consultation_diagnosis (opn_key, icd_level, icd_type, icd_code, icd_desc) VALUES (@p0, @p1, @p2, @p3, @p4)", opnKey, level, type, code, desc)
    End Sub

    ''' <summary>
    ''' The dosage defaults to "1-0-1" and the quantity to 10. Brand and generic are stored upper
    ''' case but expected in capitalised words: ECOSPRIN/ASPIRIN prints as "Ecosprin (Aspirin)", and
    ''' a Nothing generic leaves empty brackets, "Shelcal ()".
    ''' </summary>
    Private Shared Sub Medicine(ByVal opnKey As Long, ByVal brand As String, ByVal generic As String, Optional ByVal dosage As String = "1-0-1", Optional ByVal qty As Integer = 10, Optional ByVal remarks As String = Nothing)
        Site.Exec("INSERT INTO prescription (opn_key, medicinename, genericname, dosage, total_qty, remarks) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", opnKey, brand, generic, dosage, qty, remarks)
    End Sub

    ''' <summary>
    ''' The query comes from the prefix, so p "C5P" asks for admission C5PIP, patient C5PPT and
    ''' doctor C5PDR, signed in at hospital C5PH. extra is appended as it is, so it must begin with
    ''' "&amp;", as in "&amp;CvSlno=11".
    ''' </summary>
    Private Shared Function PreDischarge(ByVal p As String, Optional ByVal extra As String = "") As String
        Return Site.SignedIn(p & "H").Page("CallFrom=PreDischargeSummary&IPNo=" & p & "IP&pt_no=" & p & "PT&DoCode=" & p & "DR" & extra)
    End Function

    <Fact>
    Public Sub PreDischargeSummaryShowsHeaderAllergiesPatientDiagnosisSectionsSurgeriesAndAdvices()
        Const p = "C5P"
        Seed.All(p)
        PreDischargeTemplate()
        ' The allergy is stored in lower case; the assertions expect it capitalised word by word
        ' as "Sulpha Drugs".
        Site.Exec("INSERT INTO patient_allergy (pt_no, meddesc) VALUES (@p0, 'sulpha drugs')", p & "PT")
        ' The three optional texts are expected under Other Diagnosis and among the advices.
        Dim opn = Consultation(p, p & "DR", p & "IP", New Date(2024, 3, 2, 9, 0, 0), "Mild anaemia", "Walk daily", "Repeat ECG after 2 weeks")
        Diagnosis(opn, 2, 1, "E11.9", "Diabetes mellitus")
        Diagnosis(opn, 1, 0, "I21.0", "Acute myocardial infarction")
        Medicine(opn, "ECOSPRIN", "ASPIRIN", "75 mg OD", 30, "after food")
        Medicine(opn, "SHELCAL", Nothing)
        ' pasthistory is left null on purpose, so the Past History section has nothing to show and
        ' must be omitted.
        Site.Exec("INSERT INTO clinical_summary (ip_no, pt_no, do_code, chiefcomplaints, hospitalcourse) VALUES (@p0, @p1, @p2, 'Chest pain for 2 hours', 'Uneventful PCI')", p & "IP", p & "PT", p & "DR")
        Dim ot = Site.Scalar("INSERT INTO ot_note (ip_no, pt_no, ot_date, oprprocedure, oper_findings, desc_proc, postoper) VALUES (@p0, @p1, '2024-03-03 08:00', 'PTCA to LAD', '90% LAD block', 'Stent placed', 'CAD') RETURNING otnote_code", p & "IP", p & "PT")
        ' The positional insert links the note to speciality "S" & p & "DR"; the assertions expect
        ' that speciality printed by name as Medicine.
        Site.Exec("INSERT INTO ot_note_speciality VALUES (@p0, @p1)", ot, "S" & p & "DR")

        Dim html = PreDischarge(p)

        ' The checks run only inside the DivDischargeSub block, so matching text elsewhere on the
        ' page cannot make them pass.
        Dim body = Site.Part(html, "<div id='DivDischargeSub'", "</div>")
        ' Dates are expected as dd/MM/yyyy, so ot_date 2024-03-03 prints as 03/03/2024. ">30<"
        ' pins the quantity 30 to a whole cell, so a 30 inside other text does not count.
        For Each s In {"Hospital " & p & "H", "Main Road, Kochi<br/>Phone : 0484 111222, Email : info@hosp.test", "PRE - DISCHARGE SUMMARY", "DEPARTMENT OF General Medicine",
                       "Allergies", "Sulpha Drugs", "PATIENT " & p & "PT", "01/03/2024",
                       "Final Diagnosis", "I21.0 - Acute myocardial infarction", "E11.9 - Diabetes mellitus", "Other Diagnosis", "Mild anaemia",
                       "Chief Complaints", "Chest pain for 2 hours", "Course In Hospital", "Uneventful PCI",
                       "Surgery Details", "03/03/2024", "PTCA to LAD", "Surgical Details", "<td class='TableData'>Medicine</td>", "90% LAD block", "Stent placed", "CAD",
                       "Advices", "Ecosprin (Aspirin)", "Shelcal ()", "75 mg OD", ">30<", "after food", "Walk daily", "Repeat ECG after 2 weeks"}
            Assert.Contains(s, body)
        Next
        ' The level-1 diagnosis must come first although it was inserted after the level-2 one.
        Assert.True(body.IndexOf("I21.0") < body.IndexOf("E11.9"), "diagnoses in ICD level order")
        ' The pattern expects "<b>?", a space, optional whitespace, then the code.
        Assert.Matches("<b>\? \s*E11.9", body)   ' the provisional one
        Assert.DoesNotMatch("<b>\? \s*I21.0", body)
        Assert.DoesNotContain("Past History", body)   ' a section whose column is empty is left out
        ' Exactly two occurrences are expected: the procedure appears once in the short surgery
        ' table and once in the detailed one.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(body, "PTCA to LAD").Count)   ' the short and the detailed table
    End Sub

    ' Without diagnoses or medicines at the admission's newest consultation, the page falls back to the doctor's
    ' newest consultation that has diagnoses and to the admission's previous prescription; another doctor's stay out.
    ' A CvSlno (or TrSlno) picks the clinical summary written at that visit, else the newest one shows.
    <Fact>
    Public Sub PreDischargeFallsBackToEarlierConsultationsAndPicksTheVisitsClinicalSummary()
        Const p = "C5F"
        Seed.All(p)
        ' A second doctor in the same hospital; this doctor's consultation must not feed the
        ' summary.
        Seed.Doctor(p & "O", p & "H")
        PreDischargeTemplate()
        ' This out-patient diagnosis is dated a month before the older one, so it is not the
        ' doctor's newest consultation with diagnoses.
        Dim outPatient = Consultation(p, p & "DR", Nothing, New Date(2024, 2, 1))
        Diagnosis(outPatient, 1, 0, "J45.9", "Asthma")
        Dim older = Consultation(p, p & "DR", p & "IP", New Date(2024, 3, 1, 12, 0, 0))
        Diagnosis(older, 1, 0, "J18.9", "Pneumonia")
        Medicine(older, "AUGMENTIN", "AMOXICILLIN CLAVULANATE")
        ' Dated 3 March, this is newer than older, yet it belongs to another doctor, so neither
        ' its Gastritis nor its Pantocid may show.
        Dim other = Consultation(p, p & "O", p & "IP", New Date(2024, 3, 3))
        Diagnosis(other, 1, 0, "K29.7", "Gastritis")
        Medicine(other, "PANTOCID", "PANTOPRAZOLE")
        ' The admission's newest consultation, on 4 March, has only advice and no diagnosis or
        ' medicine. That triggers both fallbacks, while its own advice still shows.
        Consultation(p, p & "DR", p & "IP", New Date(2024, 3, 4), othAdvice:="Steam inhalation")
        ' Two summaries carry visit serials 11 and 12. With no serial in the request, the test
        ' expects the cv_slno 12 text.
        Site.Exec("INSERT INTO clinical_summary (ip_no, pt_no, do_code, cv_slno, chiefcomplaints) VALUES (@p0, @p1, @p2, 11, 'Cough at first visit'), (@p0, @p1, @p2, 12, 'Cough settling')", p & "IP", p & "PT", p & "DR")

        Dim html = PreDischarge(p)

        Dim diag = Site.Part(html, "Final Diagnosis", "</Table>")
        Assert.Contains("J18.9 - Pneumonia", diag)
        Assert.DoesNotContain("Asthma", diag)
        Assert.DoesNotContain("Gastritis", html)
        Assert.Contains("Augmentin (Amoxicillin Clavulanate)", html)
        Assert.Contains("Steam inhalation", html)
        Assert.DoesNotContain("Pantocid", html)
        Assert.Contains("Cough settling", html)
        Assert.DoesNotContain("Cough at first visit", html)
        ' Both CvSlno and TrSlno with value 11 are expected to select the visit-11 summary.
        Assert.Contains("Cough at first visit", PreDischarge(p, "&CvSlno=11"))
        Assert.Contains("Cough at first visit", PreDischarge(p, "&TrSlno=11"))
    End Sub

    ' Lab results (two reports of one test), a radiology report and an operation note (two specialities) of the
    ' summary's admission, plus another admission's that must not show. Returns the summary's ds_slno.
    Private Shared Function SummaryWithResults(ByVal p As String) As Long
        Seed.All(p)
        ' An earlier admission of the same patient; its lab, radiology and operation rows are the
        ' ones that must stay hidden.
        Seed.Admission(p & "IP2", p & "PT", p & "DR", p & "H", New Date(2023, 1, 1))
        Seed.Doctor(p & "X", p & "H", speciality:="Anaesthesia")
        ' Template takes code/heading pairs; SURGICAL DETAILS is shown as "Operations", which the
        ' surgery checks look for.
        IPDischargeTests.Template(p, "DIAGNOSIS", "Final Diagnosis", "SURGICAL DETAILS", "Operations")
        Dim ds = IPDischargeTests.Summary(p, New Dictionary(Of String, Object) From {{"dsc_diagnosis", "Unstable angina"}})
        ' For the summary's admission, sample S1 holds two parameters at one time and S2 holds one
        ' later, giving two Lipid Profile reports. The TSH row belongs to IP2.
        Site.Exec("INSERT INTO lab_result (ip_no, pt_no, sample_no, lrd_date, test_name, parameter_name, result, units, normal_range, interpretation, informed_remark) VALUES" &
                  " (@p0, @p1, 'S1', '2024-03-02 09:00', 'Lipid Profile', 'LDL', '160', 'mg/dL', '<100', 'High risk', 'Informed to Dr Nair')," &
                  " (@p0, @p1, 'S1', '2024-03-02 09:00', 'Lipid Profile', 'HDL', '35', 'mg/dL', '>40', NULL, NULL)," &
                  " (@p0, @p1, 'S2', '2024-03-04 07:30', 'Lipid Profile', 'LDL', '118', 'mg/dL', '<100', NULL, NULL)," &
                  " (@p2, @p1, 'S0', '2023-01-02 09:00', 'Thyroid Profile', 'TSH', '9.1', 'mIU/L', '0.4-4', NULL, NULL)", p & "IP", p & "PT", p & "IP2")
        Site.Exec("INSERT INTO radiology_report (ip_no, pt_no, rrd_date, exam_name, report) VALUES (@p0, @p1, '2024-03-02 11:00', 'X-Ray Chest PA', 'No active lesion')," &
                  " (@p2, @p1, '2023-01-02 11:00', 'USG Abdomen', 'Fatty liver')", p & "IP", p & "PT", p & "IP2")
        Dim ot = Site.Scalar("INSERT INTO ot_note (ip_no, pt_no, ot_date, oprprocedure, desc_proc) VALUES (@p0, @p1, '2024-03-03 08:00', 'Coronary angiogram', 'Radial access') RETURNING otnote_code", p & "IP", p & "PT")
        ' One note with two speciality rows; the page is expected to list it once, with both names
        ' joined, "Anaesthesia, Medicine".
        Site.Exec("INSERT INTO ot_note_speciality VALUES (@p0, @p1), (@p0, @p2)", ot, "S" & p & "DR", "S" & p & "X")
        Site.Exec("INSERT INTO ot_note (ip_no, pt_no, ot_date, oprprocedure) VALUES (@p0, @p1, '2023-01-03', 'Appendectomy')", p & "IP2", p & "PT")
        Return ds
    End Function

    ' The built-in layout puts the results into divLabResults / divRadiologyResults; the request's
    ' flags shape the lab report.
    <Fact>
    Public Sub SummaryShowsItsAdmissionsLabAndRadiologyResults()
        Const p = "C5L"
        SummaryWithResults(p)
        Dim s = Site.SignedIn(p & "H")
        ' No CallFrom is given, so the default discharge-summary view is used.
        Dim q = "Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR"

        Dim html = s.Page(q)

        Dim surgery = Site.Part(html, "Operations</th>", "</table>")   ' one note, its specialities joined
        For Each t In {"03/03/2024", "<td class='TableData'>Anaesthesia, Medicine</td>", "Coronary angiogram", "Radial access"}
            Assert.Contains(t, surgery)
        Next
        ' Two speciality rows must not duplicate the note.
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(surgery, "Coronary angiogram").Count)
        Assert.DoesNotContain("Appendectomy", html)
        Dim lab = Site.Part(html, "id=""divLabResults""", "</table>")
        ' Times are expected as dd/MM/yyyy hh:mm AM/PM, and "<100" must arrive HTML-encoded as
        ' "&lt;100".
        For Each t In {"Lab Results", "Lipid Profile &nbsp; Sample No : S1 &nbsp; Reported : 02/03/2024 09:00 AM", "<td class='TableData'>LDL</td><td class='TableData'>160</td><td class='TableData'>mg/dL</td><td class='TableData'>&lt;100</td>",
                       "HDL", "Sample No : S2 &nbsp; Reported : 04/03/2024 07:30 AM", "118"}
            Assert.Contains(t, lab)
        Next
        ' By default each report repeats its column header, so two reports give two "Test" header
        ' cells.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(lab, "<td class='TableHead'>Test</td>").Count)
        Assert.DoesNotContain("High risk", lab)
        Assert.DoesNotContain("Informed to", lab)
        Assert.DoesNotContain("Thyroid", html)
        Dim rad = Site.Part(html, "id=""divRadiologyResults""", "No active lesion")
        Assert.Contains("Radiology Results", rad)
        Assert.Contains("<b>X-Ray Chest PA</b> &nbsp; 02/03/2024 11:00 AM", rad)
        Assert.DoesNotContain("Fatty liver", html)

        ' The flags drop the sample line and use the test name as a header. They print the header
        ' once and show the interpretation and informed remark.
        lab = Site.Part(s.Page(q & "&HIDEOTHERINHEAD=Y&HideRepeatHead=Y&ShowInterpret=Y&InformedRemark=Y"), "id=""divLabResults""", "</table>")
        Assert.DoesNotContain("Sample No", lab)
        Assert.Contains(">Lipid Profile</th>", lab)
        Assert.Equal(1, System.Text.RegularExpressions.Regex.Matches(lab, "<td class='TableHead'>Test</td>").Count)
        Assert.Contains("Interpretation : High risk", lab)
        Assert.Contains("Informed : Informed to Dr Nair", lab)
    End Sub

    ' SidePanel=Y lays the same summary out in the side-panel form, its results in divDsLabResults /
    ' divDsRadiologyResults inside the summary.
    <Fact>
    Public Sub SidePanelShowsTheSameSummaryWithItsResults()
        Const p = "C5S"
        Dim ds = SummaryWithResults(p)
        ' Adds an advice section to this prefix's template on top of the one SummaryWithResults
        ' made.
        IPDischargeTests.Template(p, "ADVICE ON DISCHARGE", "Advice")
        IPDischargeTests.MedicineWithoutAmounts(ds)
        ' Nulling the doctor type checks that the doctor line below still renders without it.
        Site.Exec("UPDATE doctor SET dt_code = NULL WHERE do_code = @p0", p & "DR")   ' a doctor type that is not recorded

        ' DsSlno names the summary directly; SidePanel=Y switches to the side-panel layout.
        Dim html = Site.SignedIn(p & "H").Page("Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR&DsSlno=" & ds & "&SidePanel=Y&HIDEOTHERINHEAD=Y")

        Dim summary = Site.Part(html, "<div id='DivDischargeSub'", "id='DivDSDoctor'")
        Assert.Contains("Final Diagnosis", summary)
        Assert.Contains("Unstable angina", summary)
        Assert.Contains("Calcium (Shelcal)", summary)
        Assert.Contains("<span style='font-weight: bold;font-size: 12px;'>Dr. Dr " & p & "DR</span>", html)
        Dim lab = Site.Part(summary, "<div id='divDsLabResults' >", "</table>")
        Assert.Contains(">Lipid Profile</th>", lab)
        Assert.Contains("<td class='TableData'>HDL</td><td class='TableData'>35</td>", lab)
        Assert.Contains("<b>X-Ray Chest PA</b>", Site.Part(summary, "<div id='divDsRadiologyResults' >", "No active lesion"))
        Assert.DoesNotContain("Thyroid", html)
        ' The default layout's results block, with its 50px margin, must not appear in the
        ' side-panel form.
        Assert.DoesNotContain("<div id=""divLabResults"" style=""margin-top: 50px;""><div", html)
    End Sub

End Class
