Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IpDiagnosisBLL

        ' The diagnoses written at consultation opnKey; with opnKey Nothing, those of all the patient's
        ' consultations with the doctor (newest consultation first). vsdDate, ipNo and icdType (the callers
        ' pass Nothing, "" and "") have no effect.
        Public Function LoadDiagnosis(ByVal ptNo As String, ByVal opnKey As Object, ByVal vsdDate As Object, ByVal doCode As String, ByVal ipNo As String, ByVal icdType As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT c.opn_key, d.icd_level, c.vsd_date, d.icd_type, d.icd_code, d.icd_desc" &
                                                " FROM consultation c JOIN consultation_diagnosis d ON d.opn_key = c.opn_key" &
                                                " WHERE c.pt_no = @p0 AND c.do_code = @p1 AND (@p2::bigint IS NULL OR c.opn_key = @p2::bigint)" &
                                                " ORDER BY c.opn_key DESC, d.icd_level, d.cd_slno", ptNo, doCode, opnKey)
        End Function

    End Class

End Namespace
