Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DeathDetailsBLL

        ' The admission's death record: causes and the name of the doctor who declared the death.
        Public Function GetDeathDetail(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT d.drc_type, d.drc_antecedent_cause, d.drc_underlying_cause, doc.doc_name AS docname" &
                                                " FROM death_detail d LEFT JOIN doctor doc ON doc.do_code = d.do_code" &
                                                " WHERE d.pt_no = @p0 AND d.ip_no = @p1", ptNo, ipNo)
        End Function

    End Class

End Namespace
