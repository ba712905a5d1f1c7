Namespace Cylaza.Sysatro.PdfGenerator

    ' Turns the summary's HTML into the file the user downloads and sends it to the current response.
    ' A PDF is rendered by Debian's wkhtmltopdf (HTML on stdin, PDF on stdout, exit code 0 on success);
    ' a .doc name gets the HTML itself as a Word document, as the page's own Word export sends it.
    Public Class PDFGenerator

        Public Property SourceHtmlString As String

        ' "" after success; the renderer's error otherwise.
        Public Property ErrorString As String = ""

        ' The two flags are the open option. downloadFile: True sends the file as an attachment (the browser
        ' saves it), False opens it in the browser. No caller sets openInNewWindow, so it is not read.
        ' On success the response ends here; on a renderer failure the response is left alone and
        ' ErrorString holds the error.
        Public Sub GenerateAndDownloadPdf(ByVal fileName As String, ByVal downloadFile As Boolean, ByVal openInNewWindow As Boolean)
            Dim Response As System.Web.HttpResponse = System.Web.HttpContext.Current.Response
            Dim disposition As String = If(downloadFile, "attachment", "inline") & "; filename=" & fileName
            ErrorString = ""
            If System.IO.Path.GetExtension(fileName).ToLower() = ".doc" Then
                Response.Clear()
                Response.Charset = ""
                Response.AddHeader("content-disposition", disposition)
                Response.ContentType = "application/vnd.ms-word"
                Response.Write(SourceHtmlString)
                Response.End()
            End If

            Dim pdf As Byte() = Nothing
            Try
                pdf = RenderPdf(SourceHtmlString, System.Web.HttpContext.Current.Request.Url.AbsoluteUri)
            Catch ex As Exception
                ErrorString = ex.Message
            End Try
            If ErrorString <> "" Then Exit Sub

            Response.Clear()
            Response.ContentType = "application/pdf"
            Response.AddHeader("content-disposition", disposition)
            Response.BinaryWrite(pdf)
            Response.End()
        End Sub

        ' The HTML is rendered as if it were the page at pageUrl, so that its relative links (the hospital
        ' logo, the signature image) resolve as they do in the browser: wkhtmltopdf reads stdin as a local
        ' file, and it refuses local file links and then fails.
        Private Function RenderPdf(ByVal html As String, ByVal pageUrl As String) As Byte()
            Dim psi As New System.Diagnostics.ProcessStartInfo("wkhtmltopdf", "-q --encoding utf-8 - -")
            psi.UseShellExecute = False
            psi.RedirectStandardInput = True
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            Using p As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                Dim pdf As New System.IO.MemoryStream()
                Dim stdoutCopy As System.Threading.Tasks.Task = p.StandardOutput.BaseStream.CopyToAsync(pdf)
                Dim stderrRead As System.Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
                Dim input As Byte() = New System.Text.UTF8Encoding(False).GetBytes("<base href=""" & System.Web.HttpUtility.HtmlAttributeEncode(pageUrl) & """>" & html)
                p.StandardInput.BaseStream.Write(input, 0, input.Length)
                p.StandardInput.Close()
                p.WaitForExit()
                stdoutCopy.Wait()
                If p.ExitCode <> 0 Then
                    Dim message As String = stderrRead.Result.Trim()
                    ErrorString = If(message <> "", message, "wkhtmltopdf exit code " & p.ExitCode)
                    Return Nothing
                End If
                Return pdf.ToArray()
            End Using
        End Function

    End Class

End Namespace
