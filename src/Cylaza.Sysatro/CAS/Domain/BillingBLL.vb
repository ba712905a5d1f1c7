Namespace Cylaza.Sysatro.CAS.Domain

    Public Class BillingBLL

        ' The hospital's digital-bill flag.
        Public Function GetAssameBillType(ByVal hoCode As String) As DataTable
            Try
                Return Core.DataAccess.GetDataTable("SELECT MHC_DIGITALBILL FROM hospital WHERE MH_CODE = @p0", hoCode)
            Catch ex As Exception
                Call New GenFunction().AddToLogFile("Method : BillingBLL.GetAssameBillType , Exception: " & ex.Message, ex, "", "")
                Throw
            End Try
        End Function

    End Class

End Namespace
