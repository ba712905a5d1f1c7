Namespace Cylaza.Sysatro.CAS.Domain

    Public Class GenFunction

        Public Sub AddToLogFile(ByVal message As String, ByVal ex As Exception, ByVal a As String, ByVal b As String)
            Throw New NotImplementedException()
        End Sub

        Public Function GetGender(ByVal sex As Object) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetDateString(ByVal value As Date, ByVal format As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetHMACSHA256(ByVal data As String, ByVal key As String, ByVal flag As Boolean) As String
            Throw New NotImplementedException()
        End Function

        ' Sends a user with no signed-in session to the sign-in page, with the requested URL to return to.
        Public Sub CheckSession()
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserCode") & "" = "" Then
                context.Response.Redirect("/Login.aspx?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl), True)
            End If
        End Sub

        Public Function GetPrintTable(ByVal templateHtml As String) As PrintTableList
            Throw New NotImplementedException()
        End Function

        Public Sub RunScript(ByVal page As System.Web.UI.Page, ByVal script As String, ByVal addScriptTag As Boolean)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
