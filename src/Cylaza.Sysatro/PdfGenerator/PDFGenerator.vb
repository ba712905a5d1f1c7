Namespace Cylaza.Sysatro.PdfGenerator

    Public Class PDFGenerator

        Public Property SourceHtmlString As String

        Public Property ErrorString As String = ""

        Public Sub GenerateAndDownloadPdf(ByVal fileName As String, ByVal b1 As Boolean, ByVal b2 As Boolean)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
