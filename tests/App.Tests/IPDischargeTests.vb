' The discharge summary view of IPDischargeBLL / DeathDetailsBLL rows, through the page: the summary,
' the death summary and the doctor panel layouts. Each test uses its own prefix for every code it inserts.
Public Class IPDischargeTests

    ' Inserts a discharge_summary row for admission <p>IP of patient <p>PT and doctor <p>DR with the given
    ' column values; returns its ds_slno.
    Friend Shared Function Summary(ByVal p As String, ByVal cols As Dictionary(Of String, Object)) As Long
        ' The four key columns go first, so @p0 to @p3 always bind to p&"IP", p&"PT", p&"DR" and
        ' p&"H"; the hospital column is always p&"H", unlike the Summary helper in
        ' HospitalAndPatientTests, which takes it as a parameter.
        Dim names As New List(Of String) From {"ip_no", "pt_no", "do_code", "dsc_mhcode"}
        Dim args As New List(Of Object) From {p & "IP", p & "PT", p & "DR", p & "H"}
        ' Each extra column adds its name and its value at the same index, so name i pairs with
        ' @pi. For example {"treatment", "Rest G6S"} gives five names, with @p4 = "Rest G6S". An
        ' empty dictionary inserts only the four keys.
        For Each kv In cols
            names.Add(kv.Key)
            args.Add(kv.Value)
        Next
        ' Placeholders are generated as @p0 to @p(n-1), one per column, to match the positional
        ' args array passed to Site.Scalar.
        Dim marks = Enumerable.Range(0, names.Count).Select(Function(i) "@p" & i)
        ' RETURNING yields the new serial number. Callers pass it to Panel, MedicineWithoutAmounts
        ' and the discharge_* inserts, or put it in a DsSlno query.
        Return CLng(Site.Scalar("INSERT INTO discharge_summary (" & String.Join(",", names) & ") VALUES (" & String.Join(",", marks) & ") RETURNING ds_slno", args.ToArray()))
    End Function

    ' The department's section template: (DTC_DESC, heading) in print order; mortality sections marked.
    Friend Shared Sub Template(ByVal p As String, ByVal ParamArray sections() As String)
        ' Sections come as (description, heading) pairs, so the loop steps by two and an odd count
        ' reads past the end at sections(i + 1). The print order is the pair's even index (0, 2,
        ' 4…), and only "DEATH DETAILS" gets the mortality flag "Y". Rows go to department
        ' "D"&p&"DR", the code these tests use for doctor p&"DR"'s department.
        For i = 0 To sections.Length - 1 Step 2
            Site.Exec("INSERT INTO discharge_template (dp_code, dtc_desc, dtc_displaydescrpt, dtc_printorder, dtc_mortality) VALUES (@p0, @p1, @p2, @p3, @p4)",
                      "D" & p & "DR", sections(i), sections(i + 1), i, If(sections(i) = "DEATH DETAILS", "Y", "N"))
        Next
    End Sub

    ''' <summary>
    ''' A discharge_doctor row: mainDoc is the panel doctor the row belongs to, and doc is the
    ''' doctor shown, which is mainDoc itself for a main doctor and otherwise an assistant. The rank
    ''' orders the rows, and side is the stored LEFT or RIGHT.
    ''' </summary>
    Friend Shared Sub Panel(ByVal dsSlNo As Long, ByVal mainDoc As String, ByVal doc As String, ByVal rank As Integer, ByVal side As String)
        Site.Exec("INSERT INTO discharge_doctor (ds_slno, do_code, asst_do_code, docrank, leftright) VALUES (@p0, @p1, @p2, @p3, @p4)", dsSlNo, mainDoc, doc, rank, side)
    End Sub

    ' A medicine of the summary whose dose, days and quantity are not recorded (NULL).
    Friend Shared Sub MedicineWithoutAmounts(ByVal dsSlNo As Long)
        ' Even with NULL amounts the medicine is still expected on the page, as "Calcium
        ' (Shelcal)".
        Site.Exec("INSERT INTO discharge_medicine (ds_slno, itemcode, brand_name, dsc_medicine, vsn_qty, dsn_days, dsn_number) VALUES (@p0, 'I3', 'SHELCAL', 'CALCIUM', NULL, NULL, NULL)", dsSlNo)
    End Sub

    <Fact>
    Public Sub FullSummaryShowsSectionsMedicinesPanelAndApprovers()
        Const p = "D2F"
        ' The inserts below reference p&"H", p&"PT", p&"DR" and p&"IP", which must already exist
        ' after Seed.All.
        Seed.All(p)
        Seed.Doctor(p & "AS", p & "H", "Asha Assistant", qual:="MBBS DNB", typeDesc:="Junior Resident")
        Seed.Doctor(p & "PR", p & "H", "Priya Preparer", qual:="MBBS")
        Seed.Doctor(p & "SG", p & "H", "Sunil Signer", qual:="MD Medicine", typeDesc:="Associate Professor")
        Seed.Doctor(p & "AP", p & "H", "Anil Approver", qual:="DM Cardiology", typeDesc:="Professor")
        ' The page prints the headings, not the descriptions, so the assertions look for "Final
        ' Diagnosis", "Known Allergies" and so on.
        Template(p, "DIAGNOSIS", "Final Diagnosis", "ALLERGIES", "Known Allergies", "SURGERY DETAILS", "Surgeries Done",
                 "HISTORY OF PRESENT ILLNESS", "Present Illness", "COURSE IN HOSPITAL", "Hospital Course", "TREATMENT", "Treatment Given",
                 "DISCHARGE CONDITION", "Condition At Discharge", "ADVICE ON DISCHARGE", "Discharge Advice", "REVIEW", "Review")
        ' Review days 7 with review type 0 is expected to read "Review after 7 Days".
        Dim ds = Summary(p, New Dictionary(Of String, Object) From {
            {"dsc_diagnosis", "Lobar pneumonia, resolved"}, {"presentill", "Fever and cough for five days"},
            {"dsc_course", "Improved on antibiotics"}, {"treatment", "IV ceftriaxone"}, {"dsc_dischargecondition", "Stable, afebrile"},
            {"dsn_reviewdays", 7}, {"dsn_reviewtype", 0},
            {"preparedcode", p & "PR"}, {"signedcode", p & "SG"}, {"approvedcode", p & "AP"}, {"approved", "Y"}})
        Site.Exec("INSERT INTO discharge_diagnosis (ds_slno, icd_code, icc_desc, odn_report) VALUES (@p0, 'J18.1', 'Lobar pneumonia', 0), (@p0, 'E11.9', 'Diabetes mellitus', 1)", ds)
        ' The lower-case 'penicillin' is expected as "Penicillin". Likewise 'PARACETAMOL' with
        ' brand 'CROCIN' is expected as "Paracetamol (Crocin)", generic name first and brand in
        ' brackets.
        Site.Exec("INSERT INTO patient_allergy (pt_no, meddesc) VALUES (@p0, 'penicillin')", p & "PT")
        Site.Exec("INSERT INTO discharge_surgery (ds_slno, surgdate, surgname) VALUES (@p0, '2024-03-02', 'Bronchoscopy')", ds)
        Site.Exec("INSERT INTO discharge_medicine (ds_slno, itemcode, brand_name, dsc_medicine, uomalias, vsn_qty, frequency, route, dsn_days, periodtypedesc, dsn_number)" &
                  " VALUES (@p0, 'I1', 'CROCIN', 'PARACETAMOL', 'mg', 500, 'TID', 'Oral', 5, 'Days', 15)", ds)
        ' A multi-dose medicine has no quantity of its own; its doses come from the
        ' discharge_medicine_dose rows. They are expected one per line, as dose plus unit
        ' ("12U<br/>8U<br/>") and as frequency, period and period type ("Morning 10Days<br/>Night
        ' 10Days").
        Site.Exec("INSERT INTO discharge_medicine (ds_slno, itemcode, brand_name, dsc_medicine, multidosemark, uomalias) VALUES (@p0, 'I2', 'MIXTARD', 'INSULIN', 'Y', 'U')", ds)
        MedicineWithoutAmounts(ds)
        Site.Exec("INSERT INTO discharge_other_advice (ds_slno, othitemslno, othmedname, othdosage, othperiod) VALUES (@p0, 1, 'Saline gargle', NULL, NULL)", ds)
        Site.Exec("INSERT INTO discharge_medicine_dose (ds_slno, itemcode, dose_no, itemmultidose, itemmultifreq, itemmultiperiod, itemmultiperioddays)" &
                  " VALUES (@p0, 'I2', 1, 12, 'Morning', 10, 'Days'), (@p0, 'I2', 2, 8, 'Night', 10, 'Days')", ds)
        ' Both rows are rank 1 LEFT under main doctor DR: DR itself, then AS as its assistant.
        Panel(ds, p & "DR", p & "DR", 1, "LEFT")
        Panel(ds, p & "DR", p & "AS", 1, "LEFT")

        Site.Exec("UPDATE hospital SET emergency_phno = '0484 999000' WHERE mh_code = @p0", p & "H")

        ' No DsSlno is given, so the page has to find the summary from the patient, admission and
        ' doctor alone.
        Dim html = Site.SignedIn(p & "H").Page("Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR")

        Assert.Contains("DISCHARGE SUMMARY", html)
        Assert.Contains("For Emergency Please Contact : 0484 999000", html)
        For Each s In {"Final Diagnosis", "J18.1 - Lobar pneumonia", "<b>? ", "E11.9 - Diabetes mellitus", "Lobar pneumonia, resolved",
                       "Known Allergies", "Penicillin", "Surgeries Done", "02/03/2024", "Bronchoscopy",
                       "Present Illness", "Fever and cough for five days", "Hospital Course", "Improved on antibiotics",
                       "Treatment Given", "IV ceftriaxone", "Condition At Discharge", "Stable, afebrile", "Review after 7 Days",
                       "Discharge Advice", "Paracetamol (Crocin)", "500mg", "TID", "5 Days", "Insulin (Mixtard)", "12U<br/>8U<br/>", "Morning 10Days<br/>Night 10Days",
                       "Calcium (Shelcal)", "Saline gargle"}
            Assert.Contains(s, html)
        Next
        ' Slicing between the markers keeps the panel assertions from matching the same names in
        ' the Prepared/Signed/Approved lines.
        Dim panelHtml = Site.Part(html, "id='TblDoctor'", "</table>")
        Assert.Contains("Dr " & p & "DR MBBS, MD", panelHtml)
        Assert.Contains("Dr. Asha Assistant MBBS DNB", panelHtml)
        Assert.Contains("Junior Resident", panelHtml)
        Assert.Contains("Prepared By</span><span style='font-weight: bold;font-size: 12px;'>Dr. Priya Preparer", html)
        Assert.Contains("Signed By</span> <span style='font-weight: bold;font-size: 12px;'>Dr. Sunil Signer", html)
        Assert.Contains("MD Medicine", html)
        Assert.Contains("Associate Professor", html)
        Assert.Contains("Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. Anil Approver", html)
        ' The approver's registration number is expected as "REG" followed by its doctor code.
        Assert.Contains("Reg.No :REG" & p & "AP", html)
    End Sub

    <Fact>
    Public Sub SummaryWithDeathDatePrintsAsDeathSummaryWithItsDetails()
        Const p = "D2D"
        Seed.All(p)
        Seed.Doctor(p & "DC", p & "H", "Devi Declarer")
        Template(p, "DIAGNOSIS", "Final Diagnosis", "DEATH DETAILS", "Cause Of Death")
        ' Setting deathregdate is what turns the printout into a death summary, dated 04/03/2024.
        Summary(p, New Dictionary(Of String, Object) From {{"dsc_diagnosis", "Septic shock"}, {"deathregdate", New Date(2024, 3, 4, 6, 15, 0)}})
        ' Positional columns: patient, admission, the three causes of death, and the declaring
        ' doctor, who is shown by name as "Declared By".
        Site.Exec("INSERT INTO death_detail VALUES (@p0, @p1, 'Cardiac arrest', 'Septicaemia', 'Diabetes', @p2)", p & "PT", p & "IP", p & "DC")

        Dim html = Site.SignedIn(p & "H").Page("Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR")

        Assert.Contains("DEATH SUMMARY", html)
        ' Checking the closing </th> targets the title cell, so this proves the discharge title
        ' was replaced, not merely that the words appear somewhere.
        Assert.DoesNotContain("DISCHARGE SUMMARY</th>", html)
        Assert.Contains("04/03/2024", html)
        Dim death = Site.Part(html, "id='TblDeathDet'", "</table>")
        For Each s In {"Cause Of Death", "Cardiac arrest", "Antecedent Cause", "Septicaemia", "Underlying Cause", "Diabetes", "Declared By", "Devi Declarer"}
            Assert.Contains(s, death)
        Next
    End Sub

    ' MLC=Y: the admission's MLC number and the department's emergency numbers; an admission not yet
    ' discharged shows the discharge date written on its summary.
    <Fact>
    Public Sub MlcSummaryOfAnOpenAdmission()
        Const p = "D2M"
        Seed.All(p)
        ' Clearing the discharge date leaves the admission open, so the page has to fall back on
        ' the summary's disdate: 14:05 prints as 02:05:00 PM.
        Site.Exec("UPDATE inpatient SET ipd_dischargedate = NULL WHERE ip_no = @p0", p & "IP")
        Site.Exec("UPDATE department SET emergency = '0484 112112', departmentphone = '0484 300300' WHERE dp_code = @p0", "D" & p & "DR")
        Site.Exec("INSERT INTO mlc_register VALUES ('MLC-77', @p0, @p1)", p & "PT", p & "IP")
        Dim ds = Summary(p, New Dictionary(Of String, Object) From {{"disdate", New Date(2024, 3, 9, 14, 5, 0)}, {"approved", "Y"}})

        Dim html = Site.SignedIn(p & "H").Page("Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR&MLC=Y")
        ' The second query drops IpNo and names the summary by DsSlno; both pages must still show
        ' the MLC number and the date.
        Dim withoutIpNo = Site.SignedIn(p & "H").Page("Pt_No=" & p & "PT&DsSlno=" & ds & "&DoCode=" & p & "DR&MLC=Y")

        For Each page In {html, withoutIpNo}
            Assert.Contains("MLC No</td><td><strong>MLC-77</strong>", page)
            Assert.Contains("Date of Discharge</td><td><strong>09/03/2024 02:05:00 PM</strong>", page)
        Next
        ' The department's emergency numbers are asserted only on the page opened with IpNo.
        Assert.Contains("In case of emergency please contact to : 0484 112112</span>", html)
        Assert.Contains(" , Department phone : 0484 300300</span>", html)
    End Sub

    ' Panel: Alpha (rank 1) with assistant Beta, stored LEFT; Gamma (rank 2, another department) stored RIGHT;
    ' Delta (rank 3, Alpha's department) stored LEFT. Rows come in rank order: Alpha, Beta, Gamma, Delta.
    <Fact>
    Public Sub PanelLayoutsPlaceTheDoctorsAsTheFlagsSay()
        Const p = "D2P"
        Seed.All(p)
        ' Renaming gives the four doctors distinct first letters, A, B, G and D, which the layout
        ' table below uses.
        Site.Exec("UPDATE doctor SET doc_name = 'Alpha Main' WHERE do_code = @p0", p & "DR")
        Seed.Doctor(p & "B", p & "H", "Beta Asst")
        Seed.Doctor(p & "G", p & "H", "Gamma Main")
        ' Delta is inserted directly with p&"DR"'s type, department and speciality codes, so it
        ' shares Alpha's department.
        Site.Exec("INSERT INTO doctor (do_code, doc_name, doc_qual, dt_code, dp_code, sp_code, mh_code) VALUES (@p0, 'Delta Main', 'MS', @p1, @p2, @p3, @p4)",
                  p & "X", "T" & p & "DR", "D" & p & "DR", "S" & p & "DR", p & "H")
        Template(p, "TREATMENT", "Treatment Given")
        Dim ds = Summary(p, New Dictionary(Of String, Object) From {{"treatment", "Rest"}, {"entrymode", "N"}})   ' new-style: the panel list
        Panel(ds, p & "DR", p & "DR", 1, "LEFT")
        Panel(ds, p & "DR", p & "B", 1, "LEFT")
        Panel(ds, p & "G", p & "G", 2, "RIGHT")
        Panel(ds, p & "X", p & "X", 3, "LEFT")
        Dim web = Site.SignedIn(p & "H")
        Dim url = "Pt_No=" & p & "PT&IpNo=" & p & "IP&DoCode=" & p & "DR"
        ' Each query suffix maps to the first letters expected in the left and right tables. For
        ' example SingleDept=Y splits the four rank-ordered rows into halves: Alpha and Beta left,
        ' Gamma and Delta right.
        Dim layouts = New Dictionary(Of String, String()) From {
            {"", {"ABD", "G"}},                ' the sides stored with the panel
            {"&SingleDept=Y", {"AB", "GD"}},   ' first half of the rows left
            {"&LeftRight=Y", {"G", "ABD"}},    ' even rank left, odd rank right
            {"&DeptOnly=Y", {"ABD", ""}}}      ' only the summary doctor's department, all left
        For Each kv In layouts
            Dim html = web.Page(url & kv.Key)
            ' The left slice ends where the right table begins, so a right-side doctor is never
            ' counted as left.
            Dim left = Site.Part(html, "id='TblDoctor'", "id='TblDoctorRight'")
            Dim right = Site.Part(html, "id='TblDoctorRight'", "</table>")
            For Each d In {"Alpha Main", "Beta Asst", "Gamma Main", "Delta Main"}
                ' d(0) is the doctor's first letter. Comparing the two booleans checks absence as
                ' strictly as presence: with no flags, Gamma must be on the right and must not be
                ' on the left.
                Assert.True(left.Contains("Dr. " & d) = kv.Value(0).Contains(d(0)), d & " left, flags " & kv.Key)
                Assert.True(right.Contains("Dr. " & d) = kv.Value(1).Contains(d(0)), d & " right, flags " & kv.Key)
            Next
            ' Whatever the side, the qualification follows the name.
            Assert.Contains("Dr. Delta Main MS", left & right)
        Next

        ' PanelType=Y lays the panel out from the template's [DivDocPanel] table.
        Dim file = p & "Panel.html"
        ' dept_html_format points the department and speciality at a template file in the site's
        ' html folder.
        Site.Exec("INSERT INTO dept_html_format VALUES (@p0, @p1, @p2)", "D" & p & "DR", "S" & p & "DR", file)
        Dim path = System.IO.Path.Combine(SiteHtmlFolder(), file)
        ' Going by GetPrintTable's parsing, "OUR DOCTORS" fills the header-row style slot, and the
        ' two fields have empty titles and styles; the test expects that text to appear on the
        ' page.
        System.IO.File.WriteAllText(path, "<html><body>x<!--PrintTable DivDocPanel|OUR DOCTORS" & vbLf & "SpecName|||" & vbLf & "Doctor|||" & vbLf & "-->[DivDocPanel]</body></html>")
        Dim panelHtml As String
        ' Finally deletes the template even when the page call throws, so the file cannot leak
        ' into other tests.
        Try
            panelHtml = web.Page(url & "&PanelType=Y")
        Finally
            System.IO.File.Delete(path)
        End Try
        Assert.Contains("OUR DOCTORS", panelHtml)
        ' Both slices stop at the first </div>, which bounds each side's panel.
        Dim leftPanel = Site.Part(panelHtml, "id='divDsDrPanel'", "</div>")
        Dim rightPanel = Site.Part(panelHtml, "id='TblDoctorRight'", "</div>")
        Assert.Contains("Dr. Alpha Main", leftPanel)
        Assert.Contains("Dr. Beta Asst", leftPanel)
        Assert.Contains("Dr. Delta Main", leftPanel)
        Assert.Contains("Dr. Gamma Main", rightPanel)
        Assert.DoesNotContain("Gamma", leftPanel)
    End Sub

    ' The site's html/ folder (the web root is src/ of this checkout).
    Friend Shared Function SiteHtmlFolder() As String
        Dim d = New System.IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' The loop walks up from the test binary's folder until an ancestor contains src/html. If
        ' none does, d becomes Nothing past the root, and d.FullName throws.
        Do Until System.IO.Directory.Exists(System.IO.Path.Combine(d.FullName, "src", "html"))
            d = d.Parent
        Loop
        Return System.IO.Path.Combine(d.FullName, "src", "html")
    End Function

End Class
