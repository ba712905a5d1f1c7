Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DischargeSummaryBLL

        Public Function GetdischargePrintCount(ByVal dsSlNo As Long) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function UpdatedischargePrintCopy(ByVal dsSlNo As Long, ByVal printCount As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function UpdateTrslno(ByVal trSlno As String, ByVal ipNo As String, ByVal doCode As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function GetDischargeSummary(ByVal ipNo As String, ByVal cvSlno As String, ByVal trSlno As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDepartmentCode(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDischargeTemp(ByVal dpCode As String, ByVal spCode As String, ByVal tempType As String, ByVal dtcCode As String, ByVal mortality As Boolean, ByVal hideFlag As String, ByVal tempSlno As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUnitDetails(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReffDoctors(ByVal doCode As String, ByVal refDoCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Loadfooter(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function Loadfile(ByVal ptNo As String, ByVal dsSlNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPreviousDischarges(ByVal ptNo As String, ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDisSummaryDetl(ByVal ipNo As String, ByVal dsSlNo As Long, ByVal dtnSlno As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
