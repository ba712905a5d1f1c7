Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Returned by IPConsultBLL.GetIPConsultation; OpnKey stays 0 when no consultation row is
    ''' found.
    ''' </summary>
    Public Class IPConsultDto

        Public Property OpnKey As Long
        Public Property IPOthrDiagnosis As String
        Public Property IPOthrAdvice As String
        Public Property IPOthrInvestigation As String

    End Class

End Namespace
