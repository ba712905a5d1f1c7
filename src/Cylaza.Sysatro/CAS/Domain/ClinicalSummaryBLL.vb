Namespace Cylaza.Sysatro.CAS.Domain

    Public Class ClinicalSummaryBLL

        ' The sections of the pre-discharge summary in print order: the clinical summary column to print
        ' (DTC_PREDISDBCOULMNNAME) and its heading (DTC_DISPLAYDESC).
        Public Function ClinicalSummaryTemplate() As DataTable
            Return Core.DataAccess.GetDataTable("SELECT dtc_predisdbcoulmnname, dtc_displaydesc FROM pre_discharge_template ORDER BY slno")
        End Function

        ' The doctor's clinical summary of the admission (the newest one); a given cvSlno (visit or transfer
        ' serial) or opnKey (consultation) picks the one written there.
        Public Function GetClinicalSummary(ByVal ipNo As String, ByVal doCode As String, ByVal ptNo As String, ByVal cvSlno As String, ByVal opnKey As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT chiefcomplaints, presentillness, pasthistory, examination, investigations, hospitalcourse, conditionondisch" &
                                                " FROM clinical_summary WHERE ip_no = @p0 AND do_code = @p1 AND pt_no = @p2" &
                                                " AND (COALESCE(@p3, '') = '' OR cv_slno = CAST(NULLIF(@p3, '') AS bigint))" &
                                                " AND (COALESCE(@p4, '') = '' OR opn_key = CAST(NULLIF(@p4, '') AS bigint))" &
                                                " ORDER BY cs_slno DESC LIMIT 1", ipNo, doCode, ptNo, cvSlno, opnKey)
        End Function

        ' The admission's operation notes (whoever operated) in date order, one row per speciality that took part (SP_NAME is
        ' null for a note without one). otnoteCode and otDate (the callers pass "" and Nothing) have no effect.
        Public Function GetSurgeryDetails(ByVal ipNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal otnoteCode As String, ByVal otDate As Object) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT n.otnote_code, n.ot_date, n.oprprocedure, s.spc_desc AS sp_name, n.oper_findings, n.desc_proc, n.postoper" &
                                                " FROM ot_note n LEFT JOIN ot_note_speciality ns ON ns.otnote_code = n.otnote_code" &
                                                " LEFT JOIN speciality s ON s.sp_code = ns.sp_code" &
                                                " WHERE n.ip_no = @p0 AND n.pt_no = @p1 ORDER BY n.ot_date, n.otnote_code, s.spc_desc", ipNo, ptNo)
        End Function

    End Class

End Namespace
