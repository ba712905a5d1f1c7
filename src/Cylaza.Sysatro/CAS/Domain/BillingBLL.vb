Namespace Cylaza.Sysatro.CAS.Domain

    Public Class BillingBLL

        Public Function GetAssameBillType(ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
