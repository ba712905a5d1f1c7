Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DoctorBLL

        Public Function RetrieveAsDt(ByVal criteria As Core.Criteria, ByVal mhCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorInfo(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorSignature(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
