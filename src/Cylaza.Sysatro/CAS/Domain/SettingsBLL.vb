Namespace Cylaza.Sysatro.CAS.Domain

    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
