Namespace Cylaza.Sysatro.CAS.Domain

    Public Class HospitalBLL

        Public Function RetrieveAsDt(Optional ByVal criteria As Core.Criteria = Nothing, Optional ByVal mhCode As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
