Namespace Cylaza.Sysatro.CAS.Domain

    ' A discharge summary's template, units, notes, files, print count and the patient's previous
    ' summaries, read from the template, unit, note and file tables of schema.sql and its summary table.
    Public Class DischargeSummaryBLL

        ' The number of the copy the next print makes: the copies printed so far plus one, so the first
        ' print is the original (1) and every later one is a duplicate (> 1).
        Public Function GetdischargePrintCount(ByVal dsSlNo As Long) As Integer
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT dsn_printcount + 1 AS printcopy FROM discharge_summary WHERE ds_slno = @p0", dsSlNo)
            Return CInt(dt.Rows(0)("printcopy"))
        End Function

        ' Stores the number of the copy just printed (from GetdischargePrintCount) as the copies printed.
        Public Function UpdatedischargePrintCopy(ByVal dsSlNo As Long, ByVal printCount As Integer) As Boolean
            Return Core.DataAccess.ExecuteNonQuery("UPDATE discharge_summary SET dsn_printcount = @p1 WHERE ds_slno = @p0", dsSlNo, printCount) > 0
        End Function

        ' Records the transfer serial on the admission's summary of that doctor (not on a consultation
        ' visit's summary, which has its own serial); no serial, no change.
        Public Function UpdateTrslno(ByVal trSlno As String, ByVal ipNo As String, ByVal doCode As String) As Boolean
            If trSlno & "" = "" Then
                Return False
            End If
            Return Core.DataAccess.ExecuteNonQuery("UPDATE discharge_summary SET tr_slno = CAST(@p0 AS bigint) WHERE ip_no = @p1 AND do_code = @p2 AND cv_slno IS NULL", trSlno, ipNo, doCode) > 0
        End Function

        ' The summary of the admission (newest first), chosen as IPDischargeBLL.GetDischargeDate chooses it:
        ' an empty doctor, or an empty or missing visit/transfer serial, does not narrow the choice.
        Public Function GetDischargeSummary(ByVal ipNo As String, ByVal cvSlno As String, ByVal trSlno As String, ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT ds_slno FROM discharge_summary" &
                         " WHERE ip_no = @p0 AND (COALESCE(@p3, '') = '' OR do_code = @p3)" &
                         " AND (NULLIF(@p1, '') IS NULL OR cv_slno = CAST(NULLIF(@p1, '') AS bigint))" &
                         " AND (NULLIF(@p2, '') IS NULL OR tr_slno = CAST(NULLIF(@p2, '') AS bigint))" &
                         " ORDER BY ds_slno DESC", ipNo, cvSlno, trSlno, doCode)
        End Function

        ' The doctor's department and speciality.
        Public Function GetDepartmentCode(ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT dp_code, COALESCE(sp_code, '') AS sp_code FROM doctor WHERE do_code = @p0 AND dp_code IS NOT NULL", doCode)
        End Function

        ' The department's section template in print order; the death sections only for a death or
        ' mortality summary. The other arguments are constant at every call ("", "O", "", "", 0).
        Public Function GetDischargeTemp(ByVal dpCode As String, ByVal spCode As String, ByVal tempType As String, ByVal dtcCode As String, ByVal mortality As Boolean, ByVal hideFlag As String, ByVal tempSlno As Integer) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT slno, dtc_desc, dtc_displaydescrpt, dtc_new, dtc_dbcolumnname FROM discharge_template" &
                         " WHERE dp_code = @p0 AND (@p1 OR dtc_mortality <> 'Y') ORDER BY dtc_printorder, slno", dpCode, mortality)
        End Function

        ' Every doctor of the units the doctor belongs to, with the unit and the doctor's place in it.
        Public Function GetUnitDetails(ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT ud.do_code, u.utc_desc, u.utc_opdays, ud.duc_head, ud.duc_docdesignation, d.doc_name" &
                         " FROM unit_doctor me JOIN unit u ON u.utc_code = me.utc_code" &
                         " JOIN unit_doctor ud ON ud.utc_code = u.utc_code JOIN doctor d ON d.do_code = ud.do_code" &
                         " WHERE me.do_code = @p0 ORDER BY u.utc_code, d.doc_name", doCode)
        End Function

        ' The referring doctor's name (the first argument is "" at every call).
        Public Function GetReffDoctors(ByVal doCode As String, ByVal refDoCode As Object) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT docname FROM referring_doctor WHERE ref_do_code = @p0", refDoCode)
        End Function

        ' The footer of a medico-legal summary: the treating doctor and the head of his unit.
        Public Function Loadfooter(ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT d.doc_name AS admitted," &
                         " (SELECT h.doc_name FROM unit_doctor me JOIN unit_doctor hd ON hd.utc_code = me.utc_code AND hd.duc_head = 'Y'" &
                         " JOIN doctor h ON h.do_code = hd.do_code WHERE me.do_code = d.do_code ORDER BY me.utc_code LIMIT 1) AS head" &
                         " FROM doctor d WHERE d.do_code = @p0", doCode)
        End Function

        ' The files attached to the patient's summary.
        Public Function Loadfile(ByVal ptNo As String, ByVal dsSlNo As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT filetype, ftpfilename FROM discharge_file WHERE pt_no = @p0 AND ds_slno = CAST(NULLIF(@p1, '') AS bigint) ORDER BY fl_slno", ptNo, dsSlNo)
        End Function

        ' The patient's summaries of admissions he was released from, newest first, with the summary's
        ' doctor and hospital. Every doctor's: choosing one reloads the page with that summary's doctor.
        Public Function GetPreviousDischarges(ByVal ptNo As String, ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT s.ip_no, s.do_code, a.ipd_admitdate AS admitdate, a.ipd_releasedate AS discactualdate," &
                         " a.ipd_dischargedate AS dischargedate, s.ds_slno, d.doc_name, h.mhc_desc" &
                         " FROM discharge_summary s JOIN inpatient a ON a.ip_no = s.ip_no" &
                         " LEFT JOIN doctor d ON d.do_code = s.do_code LEFT JOIN hospital h ON h.mh_code = s.dsc_mhcode" &
                         " WHERE s.pt_no = @p0 AND a.ipd_releasedate IS NOT NULL" &
                         " ORDER BY a.ipd_releasedate DESC, s.ds_slno DESC", ptNo)
        End Function

        ' The new-style notes of the admission's summary, one per template section (DTN_SLNO = template SLNO).
        Public Function GetDisSummaryDetl(ByVal ipNo As String, ByVal dsSlNo As Long, ByVal dtnSlno As Integer) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT n.dtn_slno, n.dsc_description FROM discharge_note n JOIN discharge_summary s ON s.ds_slno = n.ds_slno" &
                         " WHERE s.ip_no = @p0 AND n.ds_slno = @p1 ORDER BY n.dtn_slno", ipNo, dsSlNo)
        End Function

    End Class

End Namespace
