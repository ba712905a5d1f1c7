Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientFileBLL

        ' Where the patient's scanned files are served from.
        Public Function GetScannedFilePath(ByVal ptNo As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT SFC_HTTPPATH FROM scanned_file_path WHERE PT_NO = @p0", ptNo)
        End Function

    End Class

End Namespace
