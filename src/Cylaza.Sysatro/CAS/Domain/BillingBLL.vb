Namespace Cylaza.Sysatro.CAS.Domain

    Public Class BillingBLL

        ' The hospital's digital-bill flag.
        Public Function GetAssameBillType(ByVal hoCode As String) As DataTable
            ' Returns one row per hospital with this code, or an empty table when the code is
            ' unknown.
            Return Core.DataAccess.GetDataTable("SELECT MHC_DIGITALBILL FROM hospital WHERE MH_CODE = @p0", hoCode)
        End Function

    End Class

End Namespace
