Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql

' The started site and its database, as the tests reach them.
Public Class Site

    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("EMR_URL"), "http://127.0.0.1:8080")
    Public Const PagePath As String = "/EMR/IPDiscahrgeSummaryDynamicView.aspx"
    Public Const ConnectionString As String = "Host=127.0.0.1;Port=5433;Database=emr;Username=postgres"

    Public ReadOnly Cookies As New CookieContainer()
    Public ReadOnly Client As HttpClient

    Public Sub New()
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = True}) With {.BaseAddress = New Uri(BaseUrl)}
    End Sub

    ' A browser session signed in through the sign-in stand-in.
    Public Shared Function SignedIn(Optional ByVal hoCode As String = "1", Optional ByVal userCode As String = "U1", Optional ByVal userName As String = "Tester") As Site
        Dim s As New Site()
        s.Post("/Login.aspx", New Dictionary(Of String, String) From {{"UserCode", userCode}, {"UserName", userName}, {"HoCode", hoCode}, {"ReturnUrl", "/Login.aspx"}})
        Return s
    End Function

    Public Function [Get](ByVal url As String) As HttpResponseMessage
        Return Client.GetAsync(url).Result
    End Function

    Public Function Post(ByVal url As String, ByVal form As Dictionary(Of String, String)) As HttpResponseMessage
        Return Client.PostAsync(url, New FormUrlEncodedContent(form)).Result
    End Function

    ' GETs the discharge summary page with the query string and returns the HTML.
    Public Function Page(ByVal query As String) As String
        Dim r = [Get](PagePath & "?" & query)
        Return r.Content.ReadAsStringAsync().Result
    End Function

    ' GETs the page, then posts it back as script clicking the hidden button target does (__doPostBack).
    Public Function PostBack(ByVal query As String, ByVal target As String) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Page(query), "<input type=""hidden"" name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value)
        Next
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        Return Post(PagePath & "?" & query, form)
    End Function

    ' The text of html from the first marker up to the first ending after it.
    Public Shared Function Part(ByVal html As String, ByVal marker As String, ByVal ending As String) As String
        Dim i = html.IndexOf(marker)
        Assert.True(i >= 0, "missing " & marker)
        Return html.Substring(i, html.IndexOf(ending, i) - i)
    End Function

    ' Runs SQL with @p0, @p1, ... parameters against the site's database.
    Public Shared Function Exec(ByVal sql As String, ParamArray args() As Object) As Integer
        Return CInt(Run(sql, args, Function(cmd) cmd.ExecuteNonQuery()))
    End Function

    Public Shared Function Scalar(ByVal sql As String, ParamArray args() As Object) As Object
        Return Run(sql, args, Function(cmd) cmd.ExecuteScalar())
    End Function

    Private Shared Function Run(ByVal sql As String, ByVal args() As Object, ByVal execute As Func(Of NpgsqlCommand, Object)) As Object
        Using con As New NpgsqlConnection(ConnectionString)
            con.Open()
            Using cmd As New NpgsqlCommand(sql, con)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(args(i), DBNull.Value))
                Next
                Return execute(cmd)
            End Using
        End Using
    End Function

End Class
