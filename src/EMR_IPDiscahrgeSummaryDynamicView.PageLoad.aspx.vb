Imports Cylaza.Sysatro.CAS.Domain

Partial Public Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the patient header table as one HTML string by concatenation, reading each patient
    ''' value from the first in-patient row. DtathDate is optional and ByRef. Left out, it is
    ''' Date.MinValue, which keeps the plain address layout. Any other date adds a Death Date cell.
    ''' Any exception is logged and the result becomes Nothing, so a failure never hands back a
    ''' partly built table.
    ''' </summary>
    Public Function GenarateIpPatientInfoOLD(Optional ByRef DtathDate As Date = Nothing) As String
        Dim oInPatientBLL As New InPatientBLL
        Dim oInPatientInfo As New DataTable
        Dim oPRegInfo As New DataTable
        Dim sResultQuery As String = ""
        Dim oGenFunction As New GenFunction
        Dim dtPatient As New DataTable
        Dim dtDischargeDate As New DataTable
        Dim oIPDischargeBLL As New IPDischargeBLL
        Try
            sResultQuery = ""
            sResultQuery = sResultQuery & "<table width='100%' id='TblDisPatInfo' class='CommonTable  TableData'>"
            sResultQuery = sResultQuery & "<tbody><tr>"

            ' ----------------------------- 1 Start Row -----------------------------
            sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"
            ' Without IpNo, the patient's admission list is read and the IP_NO of its first row is
            ' used. If that list is empty, no value cell is written and oInPatientInfo stays
            ' empty. The detail rows below are then skipped, and the string ends after the Patient
            ' ID label.
            If Request("IpNo") Is Nothing Then
                oPRegInfo = oInPatientBLL.GetPatientAdmissonsList(Request("Pt_No"))
                If oPRegInfo.Rows.Count > 0 Then
                    oInPatientInfo = oInPatientBLL.GetInPatientInfo(oPRegInfo.Rows(0)("IP_NO").ToString())
                    ' Pt_No is HTML-encoded before it goes into the cell. When Pt_No is absent,
                    ' ToString throws and the catch turns the whole result into Nothing.
                    sResultQuery = sResultQuery + "<td><strong>" & System.Web.HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
                End If
            Else
                oInPatientInfo = oInPatientBLL.GetInPatientInfo(Request.QueryString("IpNo").ToString())
                sResultQuery = sResultQuery + "<td><strong>" & System.Web.HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
            End If
            ' Every cell below reads only row 0. A null column gives an empty bold cell rather
            ' than an error.
            If oInPatientInfo.Rows.Count > 0 Then

                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                ' Both Sex and YearAge must be present to fill this cell. For example, a known sex
                ' with a missing age leaves the whole Gender / Age cell empty.
                If (Not IsDBNull(oInPatientInfo.Rows(0)("Sex"))) And (Not IsDBNull(oInPatientInfo.Rows(0)("YearAge"))) Then
                    sResultQuery = sResultQuery & "<td><strong>" + oGenFunction.GetGender(oInPatientInfo.Rows(0)("Sex")) + "" + "/" & oInPatientInfo.Rows(0)("YearAge").ToString() + " Years </strong></td>"

                Else
                    sResultQuery = sResultQuery & "<td><strong></strong></td>"
                End If
                sResultQuery = sResultQuery & "</tr>"

                ' ----------------------------- 2 Start Row -----------------------------
                sResultQuery = sResultQuery & "<tr>"
                sResultQuery = sResultQuery & "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                If Not IsDBNull(oInPatientInfo.Rows(0)("PatientName")) Then
                    sResultQuery = sResultQuery + "<td width='37%'><strong>" & System.Web.HttpUtility.HtmlEncode(oInPatientInfo.Rows(0)("PatientName").ToString().ToUpper()) & "</strong></td>"
                Else
                    sResultQuery = sResultQuery + "<td width='37%'><strong></strong></td>"
                End If
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5'>DOB</td>"
                If Not IsDBNull(oInPatientInfo.Rows(0)("PTD_DOB")) Then
                    ' The DOB goes through ToString and back through CDate, so it is parsed with
                    ' the server's current culture before it is formatted as day/month/year.
                    sResultQuery = sResultQuery + " <td><strong>" + oGenFunction.GetDateString(CDate(oInPatientInfo.Rows(0)("PTD_DOB").ToString()), "dd/MM/yyyy") + "</strong></td>"
                Else
                    sResultQuery = sResultQuery + " <td><strong></strong></td>"
                End If
                sResultQuery = sResultQuery & "</tr>"

                ' ----------------------------- 3 Start Row -----------------------------
                sResultQuery = sResultQuery & " <tr>"
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                If Not IsDBNull(oInPatientInfo.Rows(0)("address1")) Then
                    sResultQuery = sResultQuery & " <td><strong>" & System.Web.HttpUtility.HtmlEncode(oInPatientInfo.Rows(0)("address1").ToString()) & "</strong></td>"
                Else
                    sResultQuery = sResultQuery & " <td><strong></strong></td>"
                End If
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5'>Date of Admission</td>"
                If Not IsDBNull(oInPatientInfo.Rows(0)("AdmitDate")) Then
                    sResultQuery = sResultQuery + "<td><strong>" + oGenFunction.GetDateString(CDate(oInPatientInfo.Rows(0)("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>"
                Else
                    sResultQuery = sResultQuery & "<td><strong></strong></td>"
                End If
                If DtathDate <> Date.MinValue Then
                    sResultQuery = sResultQuery & "</tr>"

                    ' ----------------------------- 4 Start Row -----------------------------
                    sResultQuery = sResultQuery & "<tr>"
                    sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'></td>"
                    If Not IsDBNull(oInPatientInfo.Rows(0)("address2")) Then
                        sResultQuery = sResultQuery & "<td><strong>" & System.Web.HttpUtility.HtmlEncode(oInPatientInfo.Rows(0)("address2") & IIf(oInPatientInfo.Rows(0)("address3") = "", "", "," & oInPatientInfo.Rows(0)("address3"))) & "</strong></td>"
                    Else
                        sResultQuery = sResultQuery & "<td><strong></strong></td>"
                    End If
                    sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5'>Death Date</td>"
                    sResultQuery = sResultQuery + "<td><strong>" + oGenFunction.GetDateString(DtathDate, "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>"

                End If
                sResultQuery = sResultQuery & "</tr>"

                ' ----------------------------- 4 Start Row -----------------------------

                sResultQuery = sResultQuery & " <tr>"

                ' With a death date, this row gets two empty label cells and no address, because
                ' the address was already written beside the death date. Without one, it gets a
                ' single label cell and the address spanning three columns.
                If DtathDate <> Date.MinValue Then
                    sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'></td>"

                End If
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'></td>"
                If DtathDate = Date.MinValue Then
                    If Not IsDBNull(oInPatientInfo.Rows(0)("address2")) Then
                        sResultQuery = sResultQuery & "<td colspan='3' ><strong>" & System.Web.HttpUtility.HtmlEncode(oInPatientInfo.Rows(0)("address2") & IIf(oInPatientInfo.Rows(0)("address3") = "", "", "," & oInPatientInfo.Rows(0)("address3"))) & "</strong></td>"
                    Else
                        sResultQuery = sResultQuery & "<td colspan='3'><strong></strong></td>"
                    End If
                End If
                sResultQuery = sResultQuery & "</tr>"

                ' ----------------------------- 5 Start Row -----------------------------

                sResultQuery = sResultQuery & " <tr>"
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'>Mobile No</td>"
                If Not IsDBNull(oInPatientInfo.Rows(0)("PTC_MOBILE")) Then
                    sResultQuery = sResultQuery & " <td><strong>" & System.Web.HttpUtility.HtmlEncode(oInPatientInfo.Rows(0)("PTC_MOBILE").ToString()) & "</strong></td>"
                Else
                    sResultQuery = sResultQuery & " <td><strong></strong></td>"
                End If
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5' class='style1'>Phone No</td>"
                If Not IsDBNull(oInPatientInfo.Rows(0)("PTC_LOPHONE")) Then
                    sResultQuery = sResultQuery & " <td><strong>" & System.Web.HttpUtility.HtmlEncode(oInPatientInfo.Rows(0)("PTC_LOPHONE").ToString()) & "</strong></td>"
                Else
                    sResultQuery = sResultQuery & " <td><strong></strong></td>"
                End If
                sResultQuery = sResultQuery & "</tr>"

                ' ----------------------------- 6 Start Row -----------------------------


                Dim oPatientBLL As New PatientBLL
                dtPatient = oPatientBLL.GetPatientList("PT_NO='" + Request("Pt_No").ToString.Replace("'", "''") + "'")

                sResultQuery = sResultQuery & "<tr>"
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5'></td>"
                sResultQuery = sResultQuery & "<td><strong></strong></td>"
                sResultQuery = sResultQuery & "<td bgcolor='#F5F5F5'>Date of Discharge</td>"
                ' When the in-patient record has no DischargeDate, GetDischargeDate is queried
                ' with the patient number and this admission's IP_NO. A returned table with no
                ' rows makes Rows(0) throw, which ends in a Nothing result.
                If Not IsDBNull(oInPatientInfo.Rows(0)("DischargeDate")) Then
                    sResultQuery = sResultQuery & "<td><strong>" + oGenFunction.GetDateString(CDate(oInPatientInfo.Rows(0)("DischargeDate")), "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>"
                Else
                    dtDischargeDate = oIPDischargeBLL.GetDischargeDate(Request("Pt_No").ToString, oInPatientInfo.Rows(0)("IP_NO").ToString, "", "", "")
                    If Not dtDischargeDate Is Nothing Then
                        If Not IsDBNull(dtDischargeDate.Rows(0)("disdate")) Then
                            sResultQuery = sResultQuery + "<td><strong>" + oGenFunction.GetDateString(CDate(dtDischargeDate.Rows(0)("disdate")), "dd/MM/yyyy hh:mm:ss tt") + "</strong></td>"
                        Else
                            sResultQuery = sResultQuery & "<td><strong></strong></td>"
                        End If
                    Else
                        sResultQuery = sResultQuery & "<td><strong></strong></td>"
                    End If

                End If
                sResultQuery = sResultQuery & "</tr>"


                sResultQuery = sResultQuery & "</tr> </tbody></table>"
            End If
            ' Assigning to the function name sets the return value. Every path that does not throw
            ' reaches this line.
            GenarateIpPatientInfoOLD = sResultQuery

        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            GenarateIpPatientInfoOLD = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Work is done only on the first request, not on postbacks. The Page parameter decides how the
    ''' caller is accepted, then CallFrom decides which summary loader fills the page.
    ''' </summary>
    Protected Overloads Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oDischargeSummaryBLL As New DischargeSummaryBLL()
        Dim sPage As String = ""
        If Not IsPostBack Then
            Dim oGenFunction As New GenFunction
            ' Len of a missing parameter is 0, so a request with no Page value falls to the
            ' ordinary session check.
            If Len(Request("Page")) > 0 Then
                sPage = Request("Page").ToUpper()
            End If
            Select Case sPage
                Case "DSAPI"
                    ' The DSAPI path accepts a request only when the HMAC-SHA256 of ipno equals
                    ' the Session parameter and that admission's MH_CODE equals HoCode. AndAlso
                    ' skips the in-patient lookup when the hash does not match.
                    If oGenFunction.GetHMACSHA256(Request("ipno").ToString(), "ElAPISession", True) = Request("Session").ToString() AndAlso New InPatientBLL().GetInPatientInfo(Request("ipno").ToString()).AsEnumerable().Any(Function(r) r("MH_CODE").ToString() = Request("HoCode")) Then
                        Dim oPortalUserBLL As New PortalUserBLL
                        Dim dtPSetting As DataTable = oPortalUserBLL.GetPortalSettings(Request("HoCode"))
                        If Not IsNothing(dtPSetting) AndAlso dtPSetting.Rows.Count > 0 Then
                            ' These session values take the place of a login. The code after the
                            ' Select, such as the billing lookup by Session("HoCode"), then works
                            ' the same for API and portal callers.
                            Session("HoCode") = Request("HoCode")
                            Session("UserName") = dtPSetting.Rows(0)("USC_NAME") & ""
                            Session("UserCode") = dtPSetting.Rows(0)("PSC_DEFPORTALUSCODE") & ""
                        Else
                            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & ", APIPRESCRIPTIONDET: Portal User is not configured in portal settings", Nothing, "", "")
                            ' Exit Sub stops every loader below, so the page renders without a
                            ' summary when no portal user is set up for HoCode.
                            Exit Sub
                        End If
                    Else
                        ' Response.Write puts the failure text ahead of the page markup, and Exit
                        ' Sub leaves all summary content unloaded.
                        Response.Write("Authentication failed")
                        oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & ", APIPRESCRIPTIONDET: Authentication failed. Invalid Session ", Nothing, "", "")
                        Exit Sub
                    End If
                Case Else
                    oGenFunction.CheckSession()
            End Select

            Dim objBillingBLL As New BillingBLL
            Dim dtTable As New DataTable
            ' The hospital's digital bill flag is read using the session's HoCode and copied into
            ' a hidden field. With no rows, the field keeps its markup value.
            dtTable = objBillingBLL.GetAssameBillType(Session("HoCode"))
            If dtTable.Rows.Count > 0 Then
                hdnDigitalBill.Value = dtTable.Rows(0)("MHC_DIGITALBILL") & ""
            End If


            ' CallFrom picks exactly one loader: PreDischargeSummary, WEDISCH, PR, or, for any
            ' other value, the default path.
            If Request("CallFrom") = "PreDischargeSummary" Then
                LoadPreDischargeSummary()
                RunScript("$(imgPrint).hide();", True)

            ElseIf Request("CallFrom") = "WEDISCH" Then
                RunScript("$('#topbar').css('margin-top','-12px');$('#divTools1').css('margin-top','15px');", True)

                LoadPreviousDischarges()

                LoadDischargeSummary()
                ' Lab results are queued only when Call is PREVLOAD and HtmlReport is not Y. Each
                ' query value is JavaScript-encoded, so a quote inside it cannot end the
                ' single-quoted argument it sits in.
                If Request("Call") = "PREVLOAD" And Request("HtmlReport") <> "Y" Then
                    RunScript("LoadLabResults('" & System.Web.HttpUtility.JavaScriptStringEncode(Request("Pt_No")) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("IpNo")) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("DoCode")) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("Dsslno")) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("AdmitDate")) & "','Treatment','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("Fdate")) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Request("Tdate")) & "','IP','DISCHARGE');", True)
                End If


            ElseIf Request("CallFrom") = "PR" Then
                LoadDischargeSummary()
            Else
                ' The default path calls UpdateTrslno with TrSlno, IpNo and DoCode before loading.
                ' SidePanel=Y then chooses the side-panel view instead of the full summary.
                Dim bRet As Boolean = oDischargeSummaryBLL.UpdateTrslno(Request("TrSlno"), Request("IpNo"), Request("DoCode"))
                If Request("SidePanel") = "Y" Then
                    LoadDischargeSummarySidePanel()
                Else
                    LoadDischargeSummary()
                End If
            End If

            ' This runs after whichever loader ran, so in-patient callers lose the close button in
            ' every CallFrom mode.
            If Request("OPIP") = "IP" Then
                RunScript("$('#imgbtnclose').hide();", True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Queues a script to run in the browser. addScriptTag wraps the script in a jQuery
    ''' document-ready handler so it waits for the DOM. The script tags themselves come from the
    ''' final True passed to ScriptManager below.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)

        If addScriptTag Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If

        ' ScriptManager drops a block whose type and key were already registered. The key
        ' therefore joins the current time, to the second, with the next Rnd value, so several
        ' scripts queued in one request, as on the WEDISCH path, get distinct keys.
        System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), Date.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)
    End Sub

End Class
