Namespace Cylaza.Sysatro.CAS.Domain

    Public Class LabResultBLL

        Public Function LoadLabResult(ByVal doCode As String, ByVal ptNo As String, ByVal dsSlno As String, ByVal a4 As String, ByVal fromDate As String, ByVal toDate As String, ByVal a7 As String, ByVal a8 As String, ByVal a9 As String, ByVal a10 As String, ByVal callFrom As String, ByVal moduleCode As String, ByVal a13 As String, ByVal hideOtherInHead As String, ByVal a15 As String, ByVal a16 As String, ByVal a17 As String, ByVal a18 As String, ByVal viewType As String, ByVal a20 As String, ByVal a21 As Boolean, ByVal a22 As Boolean, ByVal a23 As String, ByVal informedRemark As String, ByVal showInterpret As String, ByVal hideRepeatHead As String) As System.Text.StringBuilder
            Throw New NotImplementedException()
        End Function

        Public Function LoadRadiologyResult(ByVal doCode As String, ByVal a2 As String, ByVal a3 As String, ByVal a4 As String, ByVal a5 As String, ByVal callFrom As String, ByVal a7 As String, ByVal a8 As String, ByVal a9 As String, ByVal ptNo As String, ByVal dsSlno As String, ByVal a12 As String, ByVal a13 As String, ByVal a14 As String) As System.Text.StringBuilder
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
