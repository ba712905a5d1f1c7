Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Plain property holder with no logic; an unset Date is Date.MinValue and an unset Boolean is
    ''' False.
    ''' </summary>
    Public Class HospitalSettingsDto

        Public Property dDsAccessFrom As Date
        Public Property DrQualificationNewline As String
        Public Property LoadHospitalHeadInDS As Boolean
        Public Property DsApprDateInstDisDate As Boolean
        Public Property WebImagePath As String

    End Class

End Namespace
