Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientBLL

        ' Patients matching the caller's SQL condition (the WHERE of the query, as given).
        Public Function GetPatientList(ByVal condition As String) As DataTable
            Try
                Return Core.DataAccess.GetDataTable("SELECT PT_NO FROM patient WHERE " & condition)
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("Method : PatientBLL.GetPatientList , Exception: " & ex.Message, ex, "", "")
                Throw
            End Try
        End Function

    End Class

End Namespace
