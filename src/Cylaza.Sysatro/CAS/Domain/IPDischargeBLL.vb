Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPDischargeBLL

        Public Function LoadDischargeAllergies(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDischargeDate(ByVal ptNo As String, ByVal ipNo As String, ByVal doCode As String, ByVal cvSlno As String, ByVal trSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMLCNO(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDischargeSummary(ByVal ptNo As String, ByVal ipNo As String, ByVal dsSlNo As Long, ByVal surgeon As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDepartmentDoctorsList(ByVal dsSlNo As Long, ByVal ipNo As String, ByVal deptOnly As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDepartmentDoctors(ByVal dsSlNo As Long, ByVal ipNo As String, ByVal deptOnly As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmployeName(ByVal empCode As Object) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetDepHtmlfilename(ByVal dpCode As String, ByVal spCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctype(ByVal dtCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmergencyDepartmentContactNo(ByVal doCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetEmergencyContactNo() As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDischargeDiagnosis(ByVal ptNo As String, ByVal dsSlNo As Long, ByVal icdType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDischargeSurgery(ByVal dsSlNo As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDischargeSurgicalDetails(ByVal dsSlNo As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDischargePrescription(ByVal dsSlNo As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDischargeMedicineMultiDosageDt(ByVal ipNo As String, ByVal dsSlNo As Long, ByVal itemCode As Object) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadOtherAdvice(ByVal ipNo As String, ByVal dsSlNo As Long) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
