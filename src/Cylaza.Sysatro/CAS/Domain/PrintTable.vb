Namespace Cylaza.Sysatro.CAS.Domain

    ' One print table of a template: its key, five table styles and its fields in template order.
    Public Class PrintTable

        Public Property Key As String
        Public Property HeaderRowStyle As String
        Public Property TableStyle As String
        Public Property ItemRowStyle As String
        Public Property HeaderDefaultCellStyle As String
        Public Property ItemDefaultCellStyle As String
        Public Property Fields As New List(Of PrintField)

    End Class

End Namespace
