Namespace Cylaza.Sysatro.CAS.Domain

    Public Class GenFunction

        Private Shared ReadOnly LogLock As New Object()

        ' Appends the time, the message and the exception (when given) to the day's log file under the
        ' site's Errorlog/ folder. A failure to write is swallowed: logging never throws into its caller.
        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal moduleName As String, ByVal userName As String)
            Try
                Dim sFolder As String = System.IO.Path.Combine(System.Web.Hosting.HostingEnvironment.ApplicationPhysicalPath, "Errorlog")
                Dim sText As String = Date.Now.ToString("dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & " " & message & Environment.NewLine
                If Not ex Is Nothing Then
                    sText = sText & ex.ToString() & Environment.NewLine
                End If
                SyncLock LogLock
                    System.IO.Directory.CreateDirectory(sFolder)
                    System.IO.File.AppendAllText(System.IO.Path.Combine(sFolder, "ErrorLog_" & Date.Now.ToString("yyyyMMdd") & ".txt"), sText)
                End SyncLock
            Catch
            End Try
        End Sub

        ' The gender word for the stored sex code (M, F); any other code is returned as stored.
        Public Function GetGender(ByVal sex As Object) As String
            Select Case Convert.ToString(sex).Trim().ToUpper()
                Case "M"
                    Return "Male"
                Case "F"
                    Return "Female"
                Case Else
                    Return Convert.ToString(sex)
            End Select
        End Function

        ' The date in the given .NET format, independent of the server's culture (tt gives AM/PM).
        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Return value.ToString(format, System.Globalization.CultureInfo.InvariantCulture)
        End Function

        ' The HMAC-SHA256 of the UTF-8 bytes of data under the UTF-8 bytes of key, as lowercase
        ' hexadecimal (64 characters, safe in a query string). The only caller passes hex True.
        Public Function GetHMACSHA256(ByVal data As String, ByVal key As String, ByVal hex As Boolean) As String
            Using oHmac As New System.Security.Cryptography.HMACSHA256(System.Text.Encoding.UTF8.GetBytes(key))
                Dim hash As Byte() = oHmac.ComputeHash(System.Text.Encoding.UTF8.GetBytes(data))
                Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

        ' Sends a user with no signed-in session to the sign-in page, with the requested URL to return to.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") & "" = "" Then
                context.Response.Redirect("/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        ' Reads the print-table definitions a template carries. Each table is one HTML comment (so it
        ' never shows in the printed page):
        '   <!--PrintTable Name|HeaderRowStyle|TableStyle|ItemRowStyle|HeaderDefaultCellStyle|ItemDefaultCellStyle
        '   Id|Title|Visible (Y/N)|HeaderStyle|ItemStyle
        '   ...
        '   -->
        ' The table's key is "[Name]". Missing parts are "", a field is visible unless its Visible part is N.
        Public Function GetPrintTable(ByVal templateHtml As String) As PrintTableList
            Const Marker As String = "<!--PrintTable "
            Dim oList As New PrintTableList
            Dim iStart As Integer = templateHtml.IndexOf(Marker)
            Do While iStart >= 0
                Dim iEnd As Integer = templateHtml.IndexOf("-->", iStart)
                If iEnd < 0 Then Exit Do
                Dim sLines As String() = templateHtml.Substring(iStart + Marker.Length, iEnd - iStart - Marker.Length).Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.None)
                Dim oTable As New PrintTable
                Dim sParts As String() = sLines(0).Split("|"c)
                oTable.Key = "[" & Part(sParts, 0) & "]"
                oTable.HeaderRowStyle = Part(sParts, 1)
                oTable.TableStyle = Part(sParts, 2)
                oTable.ItemRowStyle = Part(sParts, 3)
                oTable.HeaderDefaultCellStyle = Part(sParts, 4)
                oTable.ItemDefaultCellStyle = Part(sParts, 5)
                For i As Integer = 1 To sLines.Length - 1
                    If sLines(i).Trim() <> "" Then
                        sParts = sLines(i).Split("|"c)
                        oTable.Fields.Add(New PrintField With {.Id = Part(sParts, 0), .Title = Part(sParts, 1), .Visible = Part(sParts, 2).ToUpper() <> "N", .HeaderStyle = Part(sParts, 3), .ItemStyle = Part(sParts, 4)})
                    End If
                Next
                oList.PrintTables.Add(oTable)
                iStart = templateHtml.IndexOf(Marker, iEnd)
            Loop
            Return oList
        End Function

        Private Function Part(ByVal sParts As String(), ByVal index As Integer) As String
            If index < sParts.Length Then
                Return sParts(index).Trim()
            End If
            Return ""
        End Function

        ' Registers the script on the page as the page's own RunScript does: wrapped in
        ' $(document).ready when addScriptTag is True.
        Public Sub RunScript(ByVal page As System.Web.UI.Page, ByVal script As String, ByVal addScriptTag As Boolean)
            If addScriptTag Then
                script = "$(document).ready(function() {   " & script & "});"
            End If
            System.Web.UI.ScriptManager.RegisterClientScriptBlock(page, page.GetType(), Guid.NewGuid().ToString(), script, True)
        End Sub

    End Class

End Namespace
