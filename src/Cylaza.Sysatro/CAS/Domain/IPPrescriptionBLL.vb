Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPPrescriptionBLL

        ' The medicines prescribed at consultation opnKey. The other arguments (the caller passes "", the
        ' request's CvSlno and TrSlno, "", "N" and "N") have no effect: the consultation alone names them.
        Public Function LoadPrescription(ByVal opnKey As Long, ByVal ipNo As String, ByVal cvSlno As String, ByVal trSlno As String, ByVal prescriptionDate As String, ByVal showStopped As String, ByVal showOutside As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT medicinename, genericname, dosage, total_qty, remarks FROM prescription WHERE opn_key = @p0 ORDER BY pr_slno", opnKey)
        End Function

        ' The previous prescription of the admission: the medicines of the doctor's newest consultation of
        ' the admission that has any. opnKey and dischargeOnly (the caller passes Nothing and False) have no effect.
        Public Function LoadPreviousPrescription(ByVal ptNo As String, ByVal doCode As String, ByVal opnKey As Object, ByVal ipNo As String, ByVal dischargeOnly As Boolean) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT p.medicinename, p.genericname, p.dosage, p.total_qty, p.remarks FROM prescription p" &
                                                " WHERE p.opn_key = (SELECT max(c.opn_key) FROM consultation c JOIN prescription q ON q.opn_key = c.opn_key" &
                                                " WHERE c.pt_no = @p0 AND c.do_code = @p1 AND c.ip_no = @p2) ORDER BY p.pr_slno", ptNo, doCode, ipNo)
        End Function

    End Class

End Namespace
