Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Settings values carried as plain properties, with no logic of their own.
    ''' </summary>
    Public Class DoctorSettingsDto

        Public Property DirectOPDNumber As String
        Public Property EnableTextSelection As Boolean

    End Class

End Namespace
