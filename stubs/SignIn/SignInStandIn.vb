' STAND-IN: the EMR's sign-in page is outside this code and is not rebuilt. This plain page at
' /Login.aspx (where GenFunction.CheckSession sends users) signs in whoever names a user code, a
' user name and a hospital code, with no password: it puts them into the session as UserCode,
' UserName and HoCode, which the discharge summary page reads, and returns to ReturnUrl.
Public Class SignInStandIn
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim returnUrl As String = context.Request("ReturnUrl") & ""
        If Not returnUrl.StartsWith("/") OrElse returnUrl.StartsWith("//") Then returnUrl = "/EMR/IPDiscahrgeSummaryDynamicView.aspx"
        If context.Request.HttpMethod = "POST" AndAlso context.Request.Form("UserCode") & "" <> "" Then
            context.Session("UserCode") = context.Request.Form("UserCode")
            context.Session("UserName") = context.Request.Form("UserName") & ""
            context.Session("HoCode") = context.Request.Form("HoCode") & ""
            context.Response.Redirect(returnUrl, False)
            Return
        End If
        Dim enc = Function(s As String) HttpUtility.HtmlAttributeEncode(s)
        context.Response.ContentType = "text/html"
        context.Response.Write("<!DOCTYPE html><html><head><title>Sign in (stand-in)</title></head><body>" &
            "<h3>Sign in (stand-in for the EMR's sign-in page)</h3><form method=""post"" action=""/Login.aspx"">" &
            "<input type=""hidden"" name=""ReturnUrl"" value=""" & enc(returnUrl) & """/>" &
            "<p><label>User code <input name=""UserCode""/></label></p>" &
            "<p><label>User name <input name=""UserName""/></label></p>" &
            "<p><label>Hospital code <input name=""HoCode""/></label></p>" &
            "<p><input type=""submit"" value=""Sign in""/></p></form></body></html>")
    End Sub

End Class
