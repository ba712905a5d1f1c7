Imports System.Net

Public Class SiteTests

    ' The built page runs in its host with the database: an admission with no summary says so inside the form.
    <Fact>
    Public Sub AdmissionWithoutSummaryShowsNotPrepared()
        Seed.All("ST")
        Dim r = Site.SignedIn("STH").Get(Site.PagePath & "?Pt_No=STPT&IpNo=STIP&DoCode=STDR")
        Assert.Equal(HttpStatusCode.OK, r.StatusCode)
        Dim html As String = r.Content.ReadAsStringAsync().Result
        Dim form As Integer = html.IndexOf("<form")
        Assert.True(form > 0)
        Assert.True(html.IndexOf("<div class='cssNoContent'>Discharge summary not prepared</div>") > form)
    End Sub

End Class
