Namespace Cylaza.Sysatro.CAS.Domain

    ' The discharge summary's header row, its doctor panel and its lists (diagnoses, allergies,
    ' surgeries, medicines, other advice), read from the discharge summary tables of schema.sql.
    Public Class IPDischargeBLL

        Public Function LoadDischargeAllergies(ByVal ptNo As String) As DataTable
            ' Lists the patient's allergies in recorded order; the list is not tied to an
            ' admission or a summary.
            Return Core.DataAccess.GetDataTable("SELECT meddesc FROM patient_allergy WHERE pt_no = @p0 ORDER BY al_slno", ptNo)
        End Function

        ' The summary of the admission (newest first). An empty patient or doctor, or an empty or missing
        ' visit/transfer serial, does not narrow the choice.
        Public Function GetDischargeDate(ByVal ptNo As String, ByVal ipNo As String, ByVal doCode As String, ByVal cvSlno As String, ByVal trSlno As String) As DataTable
            ' Placeholders are bound by number, not by their place in the SQL: @p0 is ptNo and @p1
            ' is ipNo. For the serials, NULLIF turns "" into NULL, so the bigint cast runs only on
            ' a non-empty value; a non-numeric serial makes the cast fail and the query throw. For
            ' example, cvSlno "" with trSlno "12" keeps the admission's summaries whose tr_slno is
            ' 12, under any visit.
            Return Core.DataAccess.GetDataTable("SELECT aprvd_date AS approvdate, disdate, approved FROM discharge_summary" &
                         " WHERE ip_no = @p1 AND (COALESCE(@p0, '') = '' OR pt_no = @p0) AND (COALESCE(@p2, '') = '' OR do_code = @p2)" &
                         " AND (NULLIF(@p3, '') IS NULL OR cv_slno = CAST(NULLIF(@p3, '') AS bigint))" &
                         " AND (NULLIF(@p4, '') IS NULL OR tr_slno = CAST(NULLIF(@p4, '') AS bigint))" &
                         " ORDER BY ds_slno DESC", ptNo, ipNo, doCode, cvSlno, trSlno)
        End Function

        Public Function GetMLCNO(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            ' Returns an empty table when the admission has no mlc_register row.
            Return Core.DataAccess.GetDataTable("SELECT mlcslno FROM mlc_register WHERE pt_no = @p0 AND ip_no = @p1", ptNo, ipNo)
        End Function

        ' The summary's one header row: every column of discharge_summary, the admission date, and the
        ' prepared / signed / approved doctors and the senior resident resolved from the doctor master.
        Public Function LoadDischargeSummary(ByVal ptNo As String, ByVal ipNo As String, ByVal dsSlNo As Long, ByVal surgeon As Boolean) As DataTable
            ' Only dsSlNo selects the row; ptNo, ipNo and surgeon do not affect the query. The
            ' inner join to inpatient returns nothing when the admission row is missing. The
            ' doctor joins are LEFT joins, so an unknown code leaves those names null. The
            ' prepared doctor is looked up only when dsc_empprepared is set to something other
            ' than 'Y'; when it is 'Y' or null, the comparison is not true and the prepared
            ' columns stay null.
            Return Core.DataAccess.GetDataTable("SELECT s.*, a.ipd_admitdate AS ipd_date," &
                         " pd.doc_name AS prepareddrname, pd.doc_qual AS prepareddrqual, pd.dt_code AS prepareddrdtcode, pd.doc_regno AS preparedregno," &
                         " sd.doc_name AS signeddrname, sd.doc_qual AS signeddrqual, sd.dt_code AS signeddrdtcode, sd.doc_regno AS signedregno," &
                         " ad.doc_name AS approveddrname, ad.doc_qual AS approveddrqual, ad.dt_code AS approveddrdtcode, ad.doc_regno AS approvedregno," &
                         " sr.doc_name AS seniorresdrname" &
                         " FROM discharge_summary s JOIN inpatient a ON a.ip_no = s.ip_no" &
                         " LEFT JOIN doctor pd ON pd.do_code = s.preparedcode AND s.dsc_empprepared <> 'Y'" &
                         " LEFT JOIN doctor sd ON sd.do_code = s.signedcode" &
                         " LEFT JOIN doctor ad ON ad.do_code = s.approvedcode" &
                         " LEFT JOIN doctor sr ON sr.do_code = s.seniorres_do_code" &
                         " WHERE s.ds_slno = @p0", dsSlNo)
        End Function

        ' The panel of doctors of a summary: one row per main doctor (ASSTDOC_NAME = MainDoc_Name) and per
        ' assistant listed under him; deptOnly "Y" keeps the main doctors of the summary doctor's department.
        Private Function LoadPanel(ByVal mainQualColumn As String, ByVal dsSlNo As Long, ByVal ipNo As String, ByVal deptOnly As String) As DataTable
            ' mainQualColumn is joined into the SQL as a column alias and receives only the two
            ' literals passed by the wrappers below. Rows sort by rank, then by main doctor. Then
            ' the false-first ordering of asst_do_code <> do_code puts the main doctor's own row
            ' before his assistants, who are sorted by name. For example, rank 1 main doctor A
            ' with assistants C and B gives A/A, A/B, A/C. The inner joins drop rows whose codes
            ' are missing from the doctor master. A deptOnly of Nothing or "" disables the
            ' department filter.
            Return Core.DataAccess.GetDataTable("SELECT d.do_code, d.asst_do_code, d.docrank, d.docrank AS rank, d.leftright," &
                         " m.doc_name AS maindoc_name, m.doc_qual AS " & mainQualColumn & "," &
                         " x.doc_name AS asstdoc_name, x.doc_qual AS doc_qual, COALESCE(sp.spc_desc, '') AS spc_desc, t.dtc_desc" &
                         " FROM discharge_doctor d JOIN discharge_summary s ON s.ds_slno = d.ds_slno" &
                         " JOIN doctor m ON m.do_code = d.do_code JOIN doctor x ON x.do_code = d.asst_do_code" &
                         " LEFT JOIN speciality sp ON sp.sp_code = m.sp_code LEFT JOIN doctor_type t ON t.dt_code = x.dt_code" &
                         " WHERE d.ds_slno = @p0 AND s.ip_no = @p1" &
                         " AND (COALESCE(@p2, '') <> 'Y' OR m.dp_code = (SELECT sd.dp_code FROM doctor sd WHERE sd.do_code = s.do_code))" &
                         " ORDER BY d.docrank, d.do_code, d.asst_do_code <> d.do_code, x.doc_name", dsSlNo, ipNo, deptOnly)
        End Function

        Public Function LoadDepartmentDoctorsList(ByVal dsSlNo As Long, ByVal ipNo As String, ByVal deptOnly As String) As DataTable
            ' Same rows as LoadDepartmentDoctors; only the main doctor's qualification column is
            ' named maindocqual.
            Return LoadPanel("maindocqual", dsSlNo, ipNo, deptOnly)
        End Function

        Public Function LoadDepartmentDoctors(ByVal dsSlNo As Long, ByVal ipNo As String, ByVal deptOnly As String) As DataTable
            ' Same rows as LoadDepartmentDoctorsList; only the main doctor's qualification column
            ' is named maindoc_qual.
            Return LoadPanel("maindoc_qual", dsSlNo, ipNo, deptOnly)
        End Function

        Public Function GetEmployeName(ByVal empCode As Object) As String
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT emp_name FROM employee WHERE emp_code = @p0", empCode)
            If dt.Rows.Count > 0 Then
                ' A null emp_name is DBNull, and its ToString gives "".
                Return dt.Rows(0)("emp_name").ToString
            End If
            Return ""
        End Function

        Public Function GetDepHtmlfilename(ByVal dpCode As String, ByVal spCode As String) As DataTable
            ' Both codes must match, so a Nothing spCode binds NULL and matches no row.
            Return Core.DataAccess.GetDataTable("SELECT ddc_htmlfilename FROM dept_html_format WHERE dp_code = @p0 AND sp_code = @p1", dpCode, spCode)
        End Function

        Public Function GetDoctype(ByVal dtCode As Object) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT dtc_desc FROM doctor_type WHERE dt_code = @p0", dtCode)
        End Function

        Public Function GetEmergencyDepartmentContactNo(ByVal doCode As String) As DataTable
            ' The inner join returns no row when the doctor has no department.
            Return Core.DataAccess.GetDataTable("SELECT p.emergency, p.departmentphone FROM doctor d JOIN department p ON p.dp_code = d.dp_code WHERE d.do_code = @p0", doCode)
        End Function

        ' The footer text and emergency number of the signed-in user's hospital.
        Public Function GetEmergencyContactNo() As DataTable
            ' Reads HoCode from the current session, so it needs an HTTP context with a session. A
            ' missing key binds NULL, which returns no rows.
            Return Core.DataAccess.GetDataTable("SELECT cpc_dsfootertext, emergency_phno FROM hospital WHERE mh_code = @p0", System.Web.HttpContext.Current.Session("HoCode"))
        End Function

        Public Function LoadDischargeDiagnosis(ByVal ptNo As String, ByVal dsSlNo As Long, ByVal icdType As String) As DataTable
            ' icdType does not affect the query. The join checks that the summary belongs to ptNo;
            ' a mismatch returns no rows.
            Return Core.DataAccess.GetDataTable("SELECT g.icd_code, g.icc_desc, g.odn_report FROM discharge_diagnosis g JOIN discharge_summary s ON s.ds_slno = g.ds_slno" &
                         " WHERE g.ds_slno = @p0 AND s.pt_no = @p1 ORDER BY g.odn_slno", dsSlNo, ptNo)
        End Function

        Public Function LoadDischargeSurgery(ByVal dsSlNo As Long) As DataTable
            ' Reads the same discharge_surgery rows as LoadDischargeSurgicalDetails, keeping only
            ' the date and the name, aliased as surgery.
            Return Core.DataAccess.GetDataTable("SELECT surgdate, surgname AS surgery FROM discharge_surgery WHERE ds_slno = @p0 ORDER BY sg_slno", dsSlNo)
        End Function

        Public Function LoadDischargeSurgicalDetails(ByVal dsSlNo As Long) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT surgdate, speciality, surgname, operfindings, description, postoperdiagn FROM discharge_surgery WHERE ds_slno = @p0 ORDER BY sg_slno", dsSlNo)
        End Function

        Public Function LoadDischargePrescription(ByVal dsSlNo As Long) As DataTable
            ' itemcode is the key that GetDischargeMedicineMultiDosageDt takes to fetch a
            ' medicine's dose rows.
            Return Core.DataAccess.GetDataTable("SELECT itemcode, brand_name, dsc_medicine, multidosemark, uomalias, vsn_qty, frequency, route, dsn_days, periodtypedesc, dsn_number, remarks" &
                         " FROM discharge_medicine WHERE ds_slno = @p0 ORDER BY md_slno", dsSlNo)
        End Function

        Public Function GetDischargeMedicineMultiDosageDt(ByVal ipNo As String, ByVal dsSlNo As Long, ByVal itemCode As Object) As DataTable
            ' Returns the medicine's dose rows in dose_no order; the join on ip_no drops a summary
            ' that belongs to a different admission.
            Return Core.DataAccess.GetDataTable("SELECT m.itemmultidose, m.itemmultifreq, m.itemmultiperiod, m.itemmultiperioddays FROM discharge_medicine_dose m" &
                         " JOIN discharge_summary s ON s.ds_slno = m.ds_slno WHERE m.ds_slno = @p0 AND s.ip_no = @p1 AND m.itemcode = @p2 ORDER BY m.dose_no",
                         dsSlNo, ipNo, itemCode)
        End Function

        Public Function LoadOtherAdvice(ByVal ipNo As String, ByVal dsSlNo As Long) As DataTable
            ' The join on ip_no returns nothing when dsSlNo belongs to a different admission.
            Return Core.DataAccess.GetDataTable("SELECT o.othitemslno, o.othmedname, o.othdosage, o.othfreq, o.othroute, o.othremark, o.othperiod, o.othperiodtypedesc" &
                         " FROM discharge_other_advice o JOIN discharge_summary s ON s.ds_slno = o.ds_slno WHERE o.ds_slno = @p0 AND s.ip_no = @p1" &
                         " ORDER BY o.othitemslno", dsSlNo, ipNo)
        End Function

    End Class

End Namespace
