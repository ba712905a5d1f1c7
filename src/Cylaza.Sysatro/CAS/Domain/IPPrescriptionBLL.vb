Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPPrescriptionBLL

        Public Function LoadPrescription(ByVal opnKey As Long, ByVal a As String, ByVal cvSlno As String, ByVal trSlno As String, ByVal b As String, ByVal c As String, ByVal d As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadPreviousPrescription(ByVal ptNo As String, ByVal doCode As String, ByVal x As Object, ByVal ipNo As String, ByVal flag As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
