Imports System.Web.Services
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.HttpContext
Imports System.Globalization

Partial Public Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the HTML for one inpatient summary (discharge, treatment or death) and puts it into
    ''' two page elements: the main body goes into DivDischarge and the signature and footer block
    ''' goes into DivApproved. It reads its inputs from query values and session, and loads each
    ''' part from the business-layer classes. Both elements are assigned only at the very end.
    ''' Leaving early or hitting an exception leaves them as they were.
    ''' </summary>
    Public Sub LoadDischargeSummarySidePanel()
        Dim objips As New IPDischargeBLL
        Dim dtdischargepatient As New DataTable
        Dim objhospbll As New HospitalBLL
        Dim dthosp As New DataTable

        ' dscontent collects the main body. dscontentApproved collects the prepared, signed and
        ' approved block separately, because that block is rendered into its own element,
        ' DivApproved.
        Dim dscontent As New StringBuilder
        Dim dscontentApproved As New StringBuilder
        ' Receives the doctor-panel HTML that is sliced out of dscontent after the panel is built.
        ' The final assignment to DivDischarge puts this text in front of the body.
        Dim strDoctorPanelHtml As String = ""
        Dim dtIpmedpresc As New DataTable
        Dim dtdiagnosis As New DataTable
        Dim dtallergies As New DataTable
        Dim dtsurgeryDetailed As New DataTable
        Dim dtsurgery As New DataTable
        ' Reset to True for each multi-dose medicine and cleared when any of its dose rows has a
        ' dose of zero or less. It decides whether the dosage cell lists the separate doses or
        ' falls back to the single quantity.
        Dim multidoseOption As Boolean = False

        ' Set once any prescription row has been written. It is never reset, so it also decides
        ' whether the advice text later needs its own heading.
        Dim isPrescriptionShown As Boolean = False
        ' Becomes True when the loaded summary row has a death registration date. It picks the
        ' DEATH SUMMARY heading and turns on the death-details section near the end.
        Dim isDeathSummary As Boolean = False



        ' Bold tags that depend on the SidePanel query value. In the side panel, assistant doctor
        ' names are bold and main-doctor qualifications are not. In the full view it is the other
        ' way round.
        Dim strAsstDocBold As String = ""
        Dim strMainDocQualBold As String = ""

        ' Filled with Days, Weeks or Months from the review type code. It is declared at method
        ' level, so it keeps its value between template rows.
        Dim ReviewPeriodType As String = ""


        ' Criteria object used twice for the doctor lookup by DoCode. It is cleared before the
        ' second use so the condition is not added again.
        Dim objCriteria As New Criteria
        Dim dtDoctors As New DataTable
        Dim objdoctorAdd As New DoctorBLL
        Dim objDSBLL As New DischargeSummaryBLL
        ' Summary serial number. It comes straight from the DsSlno query value when that is
        ' non-zero, or else from the first row of a lookup. If neither yields a value it stays 0.
        Dim dsslno As Long
        Dim dtnewDsheading As New DataTable

        Dim objdisbll As New IPDischargeBLL


        Dim objSettings As New SettingsBLL
        Dim hospitalsettings As New HospitalSettingsDto


        Dim dtspclznDr As New DataTable


        ' Flags used when grouping the left and right doctor columns. Each one records whether the
        ' current main doctor had a row naming himself as assistant. preHDoc2 remembers the
        ' previous row's main doctor so a group's heading is written only when the name changes.
        Dim load As Integer = 0
        Dim load2 As Integer = 0
        Dim preHDoc2 As String = ""



        ' Running serial number shown in the Sl# column. It is set back to zero before each table
        ' (allergies, surgery, surgical details, prescription), so each table counts from 1.
        Dim itcount As Integer = 0
        Dim strSpcDesc As String = ""

        dscontent.Append("")

        ' Every step below runs inside this Try. Any exception, such as a missing row or column,
        ' is logged by the Catch and the page elements are left unassigned.
        Try
            Dim strHospname As String = ""
            Dim strHospAddress As String = ""

            ' Only the first hospital row is used. An empty table makes Rows(0) throw, which lands
            ' in the Catch and stops the whole render.
            dtHosp = objHospBLL.RetrieveAsDt

            strHospname = dtHosp.Rows(0)("HospitalName")
            ' The address is built from up to four optional lines. A line is prefixed with a comma
            ' and space only when something already precedes it. For example, Address1 null,
            ' Address2 "X" and Address3 "Y" gives "X, Y".
            If Not (IsDBNull(dtHosp.Rows(0)("HospitalAddress1"))) Then
                strHospAddress = dtHosp.Rows(0)("HospitalAddress1")
            End If
            If Not (IsDBNull(dtHosp.Rows(0)("HospitalAddress2"))) Then
                If strHospAddress.Trim.Length > 0 Then
                    strHospAddress += ", " & dtHosp.Rows(0)("HospitalAddress2")
                Else
                    strHospAddress = dtHosp.Rows(0)("HospitalAddress2")
                End If
            End If
            If Not (IsDBNull(dtHosp.Rows(0)("HospitalAddress3"))) Then
                If strHospAddress.Trim.Length > 0 Then
                    strHospAddress += ", " & dtHosp.Rows(0)("HospitalAddress3")
                Else
                    strHospAddress = dtHosp.Rows(0)("HospitalAddress3")
                End If
            End If
            If Not (IsDBNull(dtHosp.Rows(0)("HospitalAddress4"))) Then
                If strHospAddress.Trim.Length > 0 Then
                    strHospAddress += ", " & dtHosp.Rows(0)("HospitalAddress4")
                Else
                    strHospAddress = dtHosp.Rows(0)("HospitalAddress4")
                End If
            End If
            ' Phone and email are added to the same string. It is later written as HTML in the
            ' header, so the <br/> tag places the phone on a new line below the address.
            If Not (IsDBNull(dtHosp.Rows(0)("HospitalPhone"))) Then
                If strHospAddress.Trim.Length > 0 Then
                    strHospAddress += "<br/>Phone : " & dtHosp.Rows(0)("HospitalPhone")
                Else
                    strHospAddress = "<br/>Phone: " & dtHosp.Rows(0)("HospitalPhone")
                End If
            End If

            If Not (IsDBNull(dtHosp.Rows(0)("HospitalEmail"))) Then
                If strHospAddress.Trim.Length > 0 Then
                    strHospAddress += ", Email : " & dtHosp.Rows(0)("HospitalEmail")
                Else
                    strHospAddress = "Email : " & dtHosp.Rows(0)("HospitalEmail")
                End If
            End If

            Dim dtUnitDetails As New DataTable
            Dim drrow As Data.DataRow()
            ' Unit details for the doctor code in the query. The same table is used twice: once
            ' for the unit suffix in the department heading, and again later for the unit head and
            ' professor rows.
            dtUnitDetails = objDSBLL.GetUnitDetails(Request("DoCode"))
            Dim strUnitDesc As String = ""
            If dtUnitDetails.Rows.Count > 0 Then
                ' The filter keeps only rows for this doctor code. The loop overwrites strUnitDesc
                ' each time, so when several rows match, the last one's UTC_DESC wins and appears
                ' as "- <desc>" after the department name.
                drrow = dtUnitDetails.Select("DO_CODE='" + Request("DoCode") + "'")
                For Each dr As Data.DataRow In drrow
                    strUnitDesc = "- " & dr("UTC_DESC")
                Next
            End If
            ' Val returns 0 for an empty or non-numeric value, so in that case the code falls
            ' through to the lookup by IP number, CV serial, treatment serial and doctor code.
            If Val(Request("DsSlno")) <> 0 Then
                dsslno = Val(Request("DsSlno"))
            Else
                Dim dtDs As New DataTable

                ' The first matching summary row supplies ds_slno. With no match, dsslno keeps its
                ' default of 0 and is still passed to the loader below.
                dtDs = objDSBLL.GetDischargeSummary(Request("IPNO"), Request("CVSLNO"), Request("TRSLNo"), Request("DoCode"))
                If dtDs.Rows.Count > 0 Then
                    dsslno = dtDs.Rows(0)("ds_slno")
                End If
            End If

            hospitalsettings = objSettings.GetHospitalSettings

            ' The Surgeon query flag becomes the last Boolean argument of LoadDischargeSummary.
            ' The same flag later suppresses the doctor-type lookups for the prepared and signed
            ' doctors.
            If Request("Surgeon") = "Y" Then
                dtdischargepatient = objdisbll.LoadDischargeSummary(Request("Pt_no"), Request("IPNo"), dsslno, True)
            Else
                dtdischargepatient = objdisbll.LoadDischargeSummary(Request("Pt_no"), Request("IPNo"), dsslno, False)
            End If

            ' Everything below depends on the first row of this table. With no rows, nothing is
            ' rendered and both page elements keep their earlier content.
            If dtdischargepatient.Rows.Count > 0 Then

                ' The date-based access restriction applies only when the hospital settings hold a
                ' dDsAccessFrom value other than Nothing.
                If hospitalsettings.dDsAccessFrom <> Nothing Then
                    Dim dtAccessSetting As New DataTable
                    Dim objMenuBLL As New MenuBLL
                    Dim Accessdocs As Boolean = False
                    ' Loads this user's menu data for the DS module. A row whose CMENU_UNIQUEID is
                    ' ALLOW_ACCESS_SUMMARY is what lets a SUPERVISOR past the date restriction.
                    dtAccessSetting = objMenuBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "DS", "S", "")
                    If dtAccessSetting.Rows.Count > 0 Then
                        If dtAccessSetting.Select("CMENU_UNIQUEID='ALLOW_ACCESS_SUMMARY'", "").Length > 0 Then
                            Accessdocs = True
                        End If
                    End If
                    ' VENDORADMIN is always exempt, and SUPERVISOR is exempt only with the menu
                    ' entry above. Every other user is blocked when the admission date (IPD_DATE)
                    ' is earlier than the configured cutoff.
                    If Not (Current.Session("USERNAME") = "VENDORADMIN" Or (Current.Session("USERNAME") = "SUPERVISOR" And Accessdocs = True)) Then
                        If dtdischargepatient.Rows(0)("IPD_DATE") < hospitalsettings.dDsAccessFrom Then
                            imgPdfPrint.Visible = False
                            imgPrint.Visible = False
                            ' When blocked, the print controls are hidden and a script hides the
                            ' tool bar and shows the no-content style. The body is replaced by a
                            ' message, and Exit Sub returns before DivApproved is touched.
                            RunScript("$('#divTools1').hide();$('.cssNoContent').show();", True)
                            Me.DivDischarge.InnerHtml = "<div class='cssNoContent'>No Rights to access Discharge summary</div>"
                            Exit Sub
                        End If
                    End If

                End If
                ' Stores the serial of the loaded summary in a hidden field. Val turns a null or
                ' empty value into 0.
                hdnDsslno.Value = Val(dtdischargepatient.Rows(0)("Ds_slno").ToString)




                ' Looks up the summary's own doctor (do_code). Its row supplies the department
                ' heading text. If no doctor row comes back, Rows(0) throws and the Catch ends the
                ' render.
                objCriteria.Add("DoCode", "=", dtdischargepatient.Rows(0)("do_code").ToString, "")
                dtDoctors = objdoctorAdd.RetrieveAsDt(objCriteria, "")

                ' ToString of a database null is an empty string, so only a real registration date
                ' marks the summary as a death summary.
                If dtdischargepatient.Rows(0)("DEATHREGDATE").ToString <> "" Then
                    isDeathSummary = True
                End If

                ' Outer wrapper for the body. It stays open through all sections and is closed
                ' just before the body is assigned to DivDischarge.
                dscontent.AppendLine("<div id='DivDischargeSub' Style='height: 96%;width=100%;padding:4px'>")
                ' With LoadHospitalHeadInDS set, a logo table and a name/address table are drawn.
                ' Otherwise an empty DivDisHeadTop div is written.
                If hospitalsettings.LoadHospitalHeadInDS Then
                    dscontent.AppendLine("<div style='margin-top:25px;'></div>")
                    dscontent.AppendLine("<table class='TableData  LeftpanelPt'  id='TblDSLogo'  width='10%'  style='float: left'>")
                    dscontent.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                    dscontent.AppendLine("<th width='8%'>")
                    dscontent.AppendLine("<img alt='' style='padding-right: 10px;' src='../img/HospitalLogo.png' >")
                    dscontent.AppendLine("</th>")
                    dscontent.AppendLine("</tr>")
                    dscontent.AppendLine("</table>")
                    dscontent.AppendLine("<table class='TableData  LeftpanelPt'  id='TblHosp'>")
                    dscontent.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                    dscontent.AppendLine("<th style='text-align:left;' >" + strHospname + "</th>")
                    dscontent.AppendLine("</tr>")
                    dscontent.AppendLine("<tr style='height:30px;font-size: 15px;'>")
                    dscontent.AppendLine("<th style='text-align:left;'>" + strHospAddress + "</th>")
                    dscontent.AppendLine("</tr>")
                    dscontent.AppendLine("</table>")
                Else
                    dscontent.AppendLine("<div id='DivDisHeadTop' Style='width:100%;'>")
                    dscontent.AppendLine("</div>")
                End If

                ' Heading table. The branches below are checked in order: a death summary wins
                ' even if treatment or CV serials are set, then a treatment summary (either serial
                ' present), and otherwise a discharge summary.
                dscontent.AppendLine("<table width='100%' border='0' class='HeadStyle LeftPanelPt' cellspacing='0' cellpadding='1'> <tbody>")
                dscontent.AppendLine("<tr >")
                If isDeathSummary Then
                    dscontent.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>DEATH SUMMARY</th>")
                    dscontent.AppendLine("<table class='TableData  LeftPanelPt'  id='TblDisSummary'  width='100%' >")
                    ' The department line uses dpc_HeadDisSummprint when the doctor row has it.
                    ' Otherwise it uses "DEPARTMENT OF " plus DPC_DESC, which is upper-cased only
                    ' in the side panel. The unit suffix is appended in both cases.
                    If Not dtDoctors.Rows(0)("dpc_HeadDisSummprint").ToString = "" Then

                        dscontent.AppendLine("<tr style='height:25px'>")
                        dscontent.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & dtDoctors.Rows(0)("dpc_HeadDisSummprint").ToString & " " + strUnitDesc + "</th>")
                        dscontent.AppendLine("</tr>")
                    Else

                        dscontent.AppendLine("<tr style='height:25px'>")
                        If Request("SidePanel") = "Y" Then
                            dscontent.AppendLine(" <th class='depthead' colspan='6'>DEPARTMENT OF " & dtDoctors.Rows(0)("DPC_DESC").ToString.ToUpper & " " + strUnitDesc + "</th>")
                        Else
                            dscontent.AppendLine(" <th class='depthead' colspan='6'>DEPARTMENT OF " & dtDoctors.Rows(0)("DPC_DESC").ToString & " " + strUnitDesc + "</th>")
                        End If

                        dscontent.AppendLine("</tr>")
                    End If
                    dscontent.AppendLine("</table>")
                ElseIf dtdischargepatient.Rows(0)("Tr_slno").ToString <> "" Or dtdischargepatient.Rows(0)("cv_slno").ToString <> "" Then
                    dscontent.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>TREATMENT SUMMARY</th>")
                    dscontent.AppendLine("<table class='TableData  LeftPanelPt'  id='TblDisSummary'  width='100%' >")
                    If Not dtDoctors.Rows(0)("dpc_HeadDisSummprint").ToString = "" Then

                        dscontent.AppendLine("<tr style='height:25px'>")
                        dscontent.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & dtDoctors.Rows(0)("dpc_HeadDisSummprint").ToString & " " + strUnitDesc + "</th>")
                        dscontent.AppendLine("</tr>")
                    Else

                        dscontent.AppendLine("<tr style='height:25px'>")
                        If Request("SidePanel") = "Y" Then
                            dscontent.AppendLine(" <th class='depthead' colspan='6'>DEPARTMENT OF " & dtDoctors.Rows(0)("DPC_DESC").ToString.ToUpper & " " + strUnitDesc + "</th>")
                        Else
                            dscontent.AppendLine(" <th class='depthead' colspan='6'>DEPARTMENT OF " & dtDoctors.Rows(0)("DPC_DESC").ToString & " " + strUnitDesc + "</th>")
                        End If

                        dscontent.AppendLine("</tr>")
                    End If
                    dscontent.AppendLine("</table>")
                Else


                    ' Only the plain discharge summary gets the early patient block and the doctor
                    ' panel. Death and treatment summaries skip straight to the unit staff list.
                    dscontent.AppendLine("<div style='margin-top:10px;'></div>")
                    dscontent.AppendLine("<th style='text-align:center;font-size: medium;background-color: rgb(39, 147, 246);' colspan='6'>DISCHARGE SUMMARY</th>")
                    dscontent.AppendLine("<table class='TableData  LeftPanelPt'  id='TblDisSummary'  width='100%' >")
                    If Not dtDoctors.Rows(0)("dpc_HeadDisSummprint").ToString = "" Then

                        dscontent.AppendLine("<tr style='height:25px'>")
                        dscontent.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & dtDoctors.Rows(0)("dpc_HeadDisSummprint").ToString & " " + strUnitDesc + "</th>")
                        dscontent.AppendLine("</tr>")
                    Else

                        dscontent.AppendLine("<tr style='height:25px'>")
                        If Request("SidePanel") = "Y" Then
                            dscontent.AppendLine(" <th class='depthead' colspan='6'>DEPARTMENT OF " & dtDoctors.Rows(0)("DPC_DESC").ToString.ToUpper & " " + strUnitDesc + "</th>")
                        Else
                            dscontent.AppendLine(" <th class='depthead' colspan='6'>DEPARTMENT OF " & dtDoctors.Rows(0)("DPC_DESC").ToString & " " + strUnitDesc + "</th>")
                        End If

                        dscontent.AppendLine("</tr>")
                    End If
                    dscontent.AppendLine("</table>")
                    ' With PATFIRST=Y the patient block is placed here, before the doctor panel.
                    ' Otherwise it is added after the staff list. On a death or treatment summary
                    ' with PATFIRST=Y, neither call runs.
                    If Request("PATFIRST") = "Y" Then
                        ' The death registration date is passed when present and Nothing
                        ' otherwise. The second argument is False in both calls.
                        If Not IsDBNull(dtdischargepatient.Rows(0)("DEATHREGDATE")) Then
                            dscontent.AppendLine(GenarateIpPatientInfo(dtdischargepatient.Rows(0)("DEATHREGDATE"), False))
                        Else
                            dscontent.AppendLine(GenarateIpPatientInfo(Nothing, False))
                        End If

                    End If
                    If Request("SidePanel") = "Y" Then
                        strAsstDocBold = "<b>"
                        strMainDocQualBold = ""
                    Else
                        strAsstDocBold = ""
                        strMainDocQualBold = "<b>"
                    End If
                    ' NewCall selects which loader builds the doctor list. The same flag also
                    ' picks the qualification column for main doctors (DOC_QUAL instead of
                    ' MAINDOC_QUAL). It also enables the specialty-only heading when a group has
                    ' no self row.
                    If Request("NewCall") = "Y" Then
                        dtspclznDr = objips.LoadDepartmentDoctorsList(Val(dtdischargepatient.Rows(0)("Ds_slno").ToString), Request("IpNo"), "N")

                    Else
                        dtspclznDr = objips.LoadDepartmentDoctors(Val(dtdischargepatient.Rows(0)("Ds_slno").ToString), Request("IpNo"), "N")

                    End If

                    ' With no doctors there is no panel. In the side panel, the body is widened to
                    ' full width instead of leaving room beside it.
                    If dtspclznDr.Rows.Count > 0 Then

                        ' Records where the panel's HTML begins in the builder, so the whole panel
                        ' can be cut out once it has been written.
                        Dim startlen As Integer = dscontent.Length


                        ' Panel layout: a 30% floating column with two 50% tables. Rows whose
                        ' leftright value is LEFT fill the first table and rows marked RIGHT fill
                        ' the second.
                        dscontent.AppendLine("<div id='DivDischargeDocddd' class='LeftBar' style='width: 30%; padding: 0px;float:left;background-color: rgb(204, 227, 245);margin-top: 16px;margin-right: 5px;'> ")
                        dscontent.AppendLine("<div id='DstopPanel' style='font-weight:bold;margin-top:20px;' >PANEL OF DOCTORS</div>")
                        dscontent.AppendLine("<div id='divDsDrPanel' style='display: inline-block;width: 100%;'>")
                        dscontent.AppendLine("<table   id='TblDoctor' class='LeftPanel' width='50%' style='float: left' >")

                        dscontent.AppendLine("<tr style='height:20px'><td></td>")
                        dscontent.AppendLine("</tr>")


                        ' Rows are grouped by main doctor. The group heading is written when
                        ' MainDoc_Name differs from the previous row's, so a main doctor whose
                        ' rows are not adjacent gets the heading again.
                        For Each dr As Data.DataRow In dtspclznDr.Select("leftright='LEFT'")
                            If preHDoc2 <> dr("MainDoc_Name") Then
                                load = 0
                                ' Finds every LEFT row of this main doctor. Single quotes in the
                                ' name are doubled to suit DataTable filter syntax, so O'Neil
                                ' becomes O''Neil.
                                For Each dr1 As Data.DataRow In dtspclznDr.Select("leftright='LEFT' and MainDoc_Name='" & dr("MainDoc_Name").ToString.Replace("'", "''") & "'")
                                    ' Ends up holding the specialty of the group's last row. It is
                                    ' used as the heading when no row names the main doctor as his
                                    ' own assistant.
                                    strSpcDesc = dr1("Spc_desc").ToString
                                    ' A row whose assistant is the main doctor himself carries the
                                    ' main doctor's specialty, qualification and designation. It
                                    ' produces the underlined specialty, the "Dr." line and the
                                    ' DTC_DESC line.
                                    If dr("MainDoc_Name") = dr1("ASSTDOC_NAME") Then
                                        dscontent.AppendLine("<tr style='height:20px'>")
                                        dscontent.AppendLine("<th style='width:30%;text-align:left;'><u>" & dr1("Spc_desc") & " </u></th>")
                                        dscontent.AppendLine("</tr>")
                                        ' With DrQualificationNewline = "Y" the name and the
                                        ' qualification go on separate rows. Otherwise they share
                                        ' one bold row.
                                        If hospitalsettings.DrQualificationNewline = "Y" Then

                                            dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & dr("MainDoc_Name") & " </b></td></tr>")
                                            If Request("NewCall") = "Y" Then
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & dr("DOC_QUAL") & " </td></tr>")
                                            Else
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & dr("MAINDOC_QUAL") & " </td></tr>")
                                            End If
                                        Else
                                            If Request("NewCall") = "Y" Then
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & dr("MainDoc_Name") & " " & dr("DOC_QUAL") & " </b></td></tr>")
                                            Else
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & dr("MainDoc_Name") & " " & dr("MAINDOC_QUAL") & " </b></td></tr>")
                                            End If

                                        End If

                                        dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & dr1("DTC_DESC") & " </td></tr>")
                                        ' The side panel adds two empty rows after each doctor as
                                        ' spacing.
                                        If Request("SidePanel") = "Y" Then
                                            dscontent.AppendLine("<tr></tr><tr></tr>")
                                        End If
                                        load = 1
                                    End If
                                Next
                                ' When no self row exists in the group and NewCall is set, only
                                ' the specialty heading is written, with no main-doctor name.
                                If load = 0 And Request("NewCall") = "Y" Then
                                    dscontent.AppendLine("<tr style='height:20px'>")
                                    dscontent.AppendLine("<th style='width:30%;text-align:left;'><u>" & strSpcDesc & " </u></th>")
                                    dscontent.AppendLine("</tr>")
                                End If
                            End If
                            ' Every row whose assistant differs from the main doctor adds that
                            ' assistant's name, qualification and designation. For example, rows
                            ' (A,A) and (A,B) give a heading for A followed by an entry for B.
                            If dr("ASSTDOC_NAME") <> dr("MainDoc_Name") Then
                                dscontent.AppendLine("<tr style='height:20px'>")
                                If hospitalsettings.DrQualificationNewline = "Y" Then
                                    dscontent.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "" & "Dr. " & dr("ASSTDOC_NAME") & " </td></tr>")
                                    dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & dr("Doc_Qual") & " </td>")
                                Else
                                    dscontent.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "" & "Dr. " & dr("ASSTDOC_NAME") & " " & dr("Doc_Qual") & " </td>")

                                End If
                                dscontent.AppendLine("</tr>")

                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & dr("DTC_DESC") & " </td></tr>")
                                If Request("SidePanel") = "Y" Then
                                    dscontent.AppendLine("<tr></tr><tr></tr>")
                                End If

                            End If
                            ' Remembered so the next row with the same main doctor skips the
                            ' heading and adds only its assistant.
                            preHDoc2 = dr("MainDoc_Name")

                        Next

                        dscontent.AppendLine("</table>")
                        'Right
                        dscontent.AppendLine("<table   id='TblDoctorRight LeftPanel'  width='50%'  style='float: left'>")

                        dscontent.AppendLine("<tr style='height:20px'><td></td>")
                        dscontent.AppendLine("</tr>")


                        ' Reset so the last main doctor of the left column does not suppress the
                        ' first heading in the right column.
                        preHDoc2 = ""

                        ' The right column repeats the left-column logic on RIGHT rows, with load2
                        ' as its own flag.
                        For Each dr As Data.DataRow In dtspclznDr.Select("leftright='RIGHT'")

                            If preHDoc2 <> dr("MainDoc_Name") Then
                                load2 = 0
                                For Each dr1 As Data.DataRow In dtspclznDr.Select("leftright='RIGHT' and MainDoc_Name='" & dr("MainDoc_Name").ToString.Replace("'", "''") & "'")
                                    strSpcDesc = dr1("Spc_desc").ToString
                                    If dr("MainDoc_Name") = dr1("ASSTDOC_NAME") Then
                                        dscontent.AppendLine("<tr style='height:20px'>")
                                        dscontent.AppendLine("<th style='width:30%;text-align:left;'><u>" & dr1("Spc_desc") & " </u></th>")
                                        dscontent.AppendLine("</tr>")
                                        If hospitalsettings.DrQualificationNewline = "Y" Then
                                            dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & dr("MainDoc_Name") & "  </b></td></tr>")
                                            If Request("NewCall") = "Y" Then
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & dr("DOC_QUAL") & " </td></tr>")
                                            Else
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & dr("MAINDOC_QUAL") & " </td></tr>")
                                            End If
                                        Else

                                            If Request("NewCall") = "Y" Then
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & dr("MainDoc_Name") & " " & dr("DOC_QUAL") & " </b></td></tr>")
                                            Else
                                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & dr("MainDoc_Name") & " " & dr("MAINDOC_QUAL") & " </b></td></tr>")
                                            End If

                                        End If

                                        dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & dr1("DTC_DESC") & " </td></tr>")
                                        If Request("SidePanel") = "Y" Then
                                            dscontent.AppendLine("<tr></tr><tr></tr>")
                                        End If
                                        load2 = 1
                                    End If
                                Next
                                ' Same fallback as in the left column: without a self row, NewCall
                                ' prints only the last specialty seen in the group.
                                If load2 = 0 And Request("NewCall") = "Y" Then
                                    dscontent.AppendLine("<tr style='height:20px'>")
                                    dscontent.AppendLine("<th style='width:30%;text-align:left;'><u>" & strSpcDesc & " </u></th>")
                                    dscontent.AppendLine("</tr>")
                                End If
                            End If
                            If dr("ASSTDOC_NAME") <> dr("MainDoc_Name") Then
                                dscontent.AppendLine("<tr style='height:20px'>")

                                If hospitalsettings.DrQualificationNewline = "Y" Then
                                    dscontent.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "" & "Dr. " & dr("ASSTDOC_NAME") & " </td></tr>")
                                    dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & dr("Doc_Qual") & " </td>")
                                Else
                                    dscontent.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "" & "Dr. " & dr("ASSTDOC_NAME") & " " & dr("Doc_Qual") & " </td>")
                                End If
                                dscontent.AppendLine("</tr>")
                                dscontent.AppendLine("<tr><td style='width:30%;text-align:left;'>" & dr("DTC_DESC") & " </td></tr>")
                                If Request("SidePanel") = "Y" Then
                                    dscontent.AppendLine("<tr></tr><tr></tr>")
                                End If
                            End If
                            preHDoc2 = dr("MainDoc_Name")

                        Next
                        dscontent.AppendLine("</table>")
                        dscontent.AppendLine("</div>")
                        dscontent.AppendLine("</div>")

                        ' Copies the panel HTML out of the builder, from the recorded start to the
                        ' current end.
                        strDoctorPanelHtml = dscontent.ToString.Substring(startlen, dscontent.Length - startlen)

                        ' In the side panel the fragment is removed from the body. The final
                        ' assignment then places it ahead of the body, outside the wrapper div.
                        If Request("SidePanel") = "Y" Then
                            dscontent.Replace(strDoctorPanelHtml, "")
                        End If
                    Else
                        ' jQuery call that stretches DivDischarge to 100% width when the side
                        ' panel has no doctor panel to show beside it.
                        If Request("SidePanel") = "Y" Then
                            RunScript("$('#DivDischarge').css('width','100%');", True)

                        End If
                    End If
                End If


                ' Closes the heading row and table opened before the summary-type branches.
                dscontent.AppendLine("</tr>")

                dscontent.AppendLine("</tbody></table>")
                ' Controls the designation label: it is printed only on the first row of each
                ' group (unit head, professor and so on) and is reset after each group, so later
                ' rows show an empty label cell.
                Dim DesignationShown As Boolean = False


                ' The staff list comes from the unit details loaded earlier. It shows unit heads
                ' (DUC_HEAD='Y'), then designations PR, AC and AS in that order, then the senior
                ' resident from the summary row.
                If dtUnitDetails.Rows.Count > 0 Then
                    dscontent.AppendLine("<table   id='TblDoctor' class='LeftPanel' width='100%' style='float: left' >")


                    dscontent.AppendLine("<tr style='height:20px'><td></td>")
                    dscontent.AppendLine("</tr>")

                    '******* Department Unit Head *******
                    For Each dr1 As Data.DataRow In dtUnitDetails.Select("DUC_HEAD='Y'")
                        ' Each unit head gets a row of label, colon and name. Only the first row
                        ' carries the "Unit Head" label.
                        dscontent.AppendLine("<tr style='height:20px'>")

                        If DesignationShown = False Then

                            dscontent.AppendLine("<td style='width:10%;text-align:left;'><b>Unit Head</b></td>")
                            DesignationShown = True

                        Else
                            dscontent.AppendLine("<td style='width:10%;text-align:left;'></td>")

                        End If
                        dscontent.AppendLine("<td style='width:2%'>:</td>")

                        dscontent.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & dr1("DOC_NAME") & " </b></td>")

                        dscontent.AppendLine("</tr>")
                    Next
                    DesignationShown = False

                    ' ******** Department Professors *********
                    For Each dr1 As Data.DataRow In dtUnitDetails.Select("DUC_DOCDESIGNATION='PR'")


                        dscontent.AppendLine("<tr style='height:20px'>")

                        ' Same first-row labelling for professors, using rows whose
                        ' DUC_DOCDESIGNATION is PR.
                        If DesignationShown = False Then


                            dscontent.AppendLine("<td style='width:10%;text-align:left;'><b>Professor</b></td>")

                            DesignationShown = True

                        Else
                            dscontent.AppendLine("<td style='width:10%;text-align:left;'></td>")
                        End If

                        dscontent.AppendLine("<td style='width:2%'>:</td>")
                        dscontent.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & dr1("DOC_NAME") & " </b></td>")

                        dscontent.AppendLine("</tr>")

                    Next

                    DesignationShown = False

                    ' ******** Department Associate Professors ********
                    For Each dr1 As Data.DataRow In dtUnitDetails.Select("DUC_DOCDESIGNATION='AC'")

                        ' Associate professors, from rows whose DUC_DOCDESIGNATION is AC, are
                        ' labelled the same way.
                        dscontent.AppendLine("<tr style='height:20px'>")
                        If DesignationShown = False Then


                            dscontent.AppendLine("<td style='width:10%;text-align:left;'><b>Associate Professor</b></td>")
                            DesignationShown = True

                        Else
                            dscontent.AppendLine("<td style='width:10%;text-align:left;'></td>")


                        End If
                        dscontent.AppendLine("<td style='width:2%'>:</td>")

                        dscontent.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & dr1("DOC_NAME") & " </b></td>")

                        dscontent.AppendLine("</tr>")
                    Next
                    DesignationShown = False


                    ' ********Department Assistant Professors ********
                    For Each dr1 As Data.DataRow In dtUnitDetails.Select("DUC_DOCDESIGNATION='AS'")

                        ' Assistant professors, from rows whose DUC_DOCDESIGNATION is AS, are
                        ' labelled the same way.
                        dscontent.AppendLine("<tr style='height:20px'>")

                        If DesignationShown = False Then

                            dscontent.AppendLine("<td style='width:10%;text-align:left;'><b>Assistant Professor</b></td>")

                            DesignationShown = True


                        Else

                            dscontent.AppendLine("<td style='width:10%;text-align:left;'></td>")
                        End If
                        dscontent.AppendLine("<td style='width:2%'>:</td>")

                        dscontent.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & dr1("DOC_NAME") & " </b></td>")

                        dscontent.AppendLine("</tr>")
                    Next
                    DesignationShown = False

                    ' hospital Senior Resident
                    If IsDBNull(dtdischargepatient.Rows(0)("SeniorResDrName")) = False Then

                        ' The senior resident name comes from the summary row, not from the unit
                        ' table. It is shown only when that column is not null.
                        dscontent.AppendLine("<tr style='height:20px'>")
                        dscontent.AppendLine("<td style='width:10%;text-align:left;'><b>Senior Resident</b></td>")

                        dscontent.AppendLine("<td style='width:2%'>:</td>")
                        dscontent.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & dtdischargepatient.Rows(0)("SeniorResDrName") & " </b></td>")

                        dscontent.AppendLine("</tr>")
                    End If

                    ' A thin top-bordered row acts as a separator under the staff list.
                    dscontent.AppendLine("</table>")
                    dscontent.AppendLine("<Table id='TableLine' width='100%' class='LeftPanel' style='padding-bottom: 7px;'>")
                    dscontent.AppendLine("<tr>")
                    dscontent.AppendLine("<td style='width:30%;border-top:1px solid rgb(231, 231, 231);'> </td>")
                    dscontent.AppendLine("</tr>")
                    dscontent.AppendLine("</table>")
                Else
                    ' Without unit details, the senior resident, if any, still gets its own small
                    ' table and separator.
                    If IsDBNull(dtdischargepatient.Rows(0)("SeniorResDrName")) = False Then
                        dscontent.AppendLine("<table   id='TblDoctor' width='100%' class='LeftPanel' style='float: left' >")


                        dscontent.AppendLine("<tr style='height:20px'><td></td>")
                        dscontent.AppendLine("</tr>")

                        dscontent.AppendLine("<tr style='height:20px'>")
                        dscontent.AppendLine("<td style='width:10%;text-align:left;'><b>Senior Resident</b></td>")

                        dscontent.AppendLine("<td style='width:2%'>:</td>")
                        dscontent.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & dtdischargepatient.Rows(0)("SeniorResDrName") & " </b></td>")

                        dscontent.AppendLine("</tr>")
                        dscontent.AppendLine("</table>")
                        dscontent.AppendLine("<Table id='TableLine' class='LeftPanel' width='100%' style='padding-bottom: 7px;'>")
                        dscontent.AppendLine("<tr>")
                        dscontent.AppendLine("<td style='width:30%;border-top:1px solid rgb(231, 231, 231);'> </td>")
                        dscontent.AppendLine("</tr>")
                        dscontent.AppendLine("</table>")

                    End If


                End If

                ' Unless PATFIRST=Y, the patient block is written here, after the staff list, for
                ' every summary type.
                If Request("PATFIRST") <> "Y" Then
                    If Not IsDBNull(dtdischargepatient.Rows(0)("DEATHREGDATE")) Then
                        dscontent.AppendLine(GenarateIpPatientInfo(dtdischargepatient.Rows(0)("DEATHREGDATE"), False))
                    Else
                        dscontent.AppendLine(GenarateIpPatientInfo(Nothing, False))
                    End If

                End If



                ' The referred doctor is shown only when the summary has a ref_do_code and the
                ' lookup returns a row. The first row's Docname is used.
                If Not IsDBNull(dtdischargepatient.Rows(0)("ref_do_code")) Then
                    Dim dtreff As New DataTable

                    dtreff = objDSBLL.GetReffDoctors("", dtdischargepatient.Rows(0)("ref_do_code"))
                    If dtreff.Rows.Count > 0 Then


                        dscontent.AppendLine("<Table id='TblRefDoc' width='100%' class='LeftPanel' style='font-weight:bold;'>")

                        dscontent.AppendLine("<tr>")
                        dscontent.AppendLine("<td style='width: 102px;'>Referred Doctor</td>")
                        dscontent.AppendLine("<td style='width: 10px;'>:</td>")
                        dscontent.AppendLine("<td>Dr. " & dtreff.Rows(0)("Docname") & "</td>")
                        dscontent.AppendLine("</tr>")
                        dscontent.AppendLine("</table>")
                    End If

                End If

                ' Finds the department of the query's doctor, then loads that department's heading
                ' template. If no department row comes back, the table stays empty and the loop
                ' below renders no sections.
                dtnewDsheading = objDSBLL.GetDepartmentCode(Request("doCode"))

                If dtnewDsheading.Rows.Count > 0 Then

                    dtnewDsheading = objDSBLL.GetDischargeTemp(dtnewDsheading.Rows(0)("dp_code"), "", "O", "", False, "", 0)
                End If

                ' Each template row is one section, rendered in the template's order. The row's
                ' DTC_DESC, upper-cased, picks which block below runs. Its DTC_DISPLAYDESCRPT is
                ' used as the heading. A description that matches no block adds only an empty
                ' TblCourse table.
                For i As Integer = (0) To (dtnewDsheading.Rows.Count - 1)
                    '****************Dischargesummary diagnosis tab starts here***************

                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "DIAGNOSIS" Then
                        ' Coded diagnoses are loaded by patient number and summary serial. The
                        ' free-text diagnosis, when present, follows the coded list.
                        dtdiagnosis = objips.LoadDischargeDiagnosis(dtdischargepatient.Rows(0)("pt_no").ToString, Val(dtdischargepatient.Rows(0)("Ds_slno").ToString), "")

                        If dtdiagnosis.Rows.Count > 0 Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            For Each dr1 As DataRow In dtdiagnosis.Rows
                                dscontent.AppendLine("<p>")
                                ' When odn_report is 1, the diagnosis line gets a bold check-mark
                                ' prefix. The code and description are HTML-encoded before output.
                                If dr1("odn_report") = 1 Then

                                    dscontent.AppendLine("<b>√ ")
                                End If
                                dscontent.AppendLine(Server.HtmlEncode(dr1("ICD_CODE").ToString) & " - " & Server.HtmlEncode(dr1("ICC_DESC").ToString) & " </b></p>")


                            Next
                            If IsDBNull(dtdischargepatient.Rows(0)("dsc_diagnosis")) = False Then
                                dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("dsc_diagnosis").ToString) + " </p>")

                            End If

                        Else

                            ' With no coded diagnoses, the heading appears only if free text
                            ' exists. The text is then shown at 75% width.
                            If IsDBNull(dtdischargepatient.Rows(0)("dsc_diagnosis")) = False Then
                                dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                                dscontent.AppendLine("<p style='width:75%;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("dsc_diagnosis").ToString) + " </p>")
                            End If
                        End If


                    End If
                    '****************Dischargesummary diagnosis tab ends here***************

                    '****************Dischargesummary allergies tab starts here***************
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "ALLERGIES" Then

                        ' Allergies are fetched only for a non-blank patient number. Otherwise
                        ' dtallergies keeps its earlier content, which is empty unless an earlier
                        ' template row loaded it.
                        If dtdischargepatient.Rows(0)("pt_no").ToString.Trim <> "" Then


                            dtallergies = objips.LoadDischargeAllergies(dtdischargepatient.Rows(0)("pt_no").ToString)

                        End If

                        itcount = 0
                        If dtallergies.Rows.Count > 0 Then
                            If dtallergies.Rows.Count > 0 Then
                                dscontent.AppendLine("<table class='TableData  TableDataHover LeftPanel' style='width:100%;'>")

                                dscontent.AppendLine("<tr style='height:20px'>")
                                dscontent.AppendLine("<th colspan='2' Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</th>")
                                dscontent.AppendLine("</tr>")

                                dscontent.AppendLine("<tr>")
                                dscontent.AppendLine("<td class='TableHead'>Sl#</td>")
                                dscontent.AppendLine("<td class='TableHead'>Medicine</td>")
                                dscontent.AppendLine("</tr>")

                            End If


                            For Each dr1 As DataRow In dtallergies.Rows
                                itcount = itcount + 1
                                dscontent.AppendLine("<tr>")

                                dscontent.AppendLine("<td class='TableData'>" & itcount & "</td>")

                                ' A null Meddesc becomes an empty string, then StrConv ProperCase
                                ' turns, for example, "IBUPROFEN TABLET" into "Ibuprofen Tablet"
                                ' before HTML encoding.
                                dscontent.AppendLine("<td class='TableData'> " & Server.HtmlEncode(StrConv(IIf(IsDBNull(dr1("Meddesc")) = True, "", dr1("Meddesc")), VbStrConv.ProperCase)) & "</td>")

                                dscontent.AppendLine("</tr>")


                            Next
                            dscontent.AppendLine("</Table>")
                        End If
                    End If

                    '****************Dischargesummary allergies tab ends here***************


                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "SURGERY DETAILS" Then
                        ' Surgery rows are drawn only when the HideSurgery query value is "Y" and
                        ' the summary serial is positive.
                        If Request("HideSurgery") = "Y" Then


                            If Val(dtdischargepatient.Rows(0)("ds_slno").ToString) > 0 Then
                                dtsurgery = objips.LoadDischargeSurgery(Val(dtdischargepatient.Rows(0)("ds_slno").ToString))

                            End If
                            itcount = 0
                            If dtsurgery.Rows.Count > 0 Then
                                If dtsurgery.Rows.Count > 0 Then
                                    dscontent.AppendLine("<table class='TableData  LeftPanel' style='width:100%;'>")

                                    dscontent.AppendLine("<tr style='height:20px'>")
                                    dscontent.AppendLine("<th colspan='3' Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</th>")
                                    dscontent.AppendLine("</tr>")
                                    dscontent.AppendLine("</table>")
                                    dscontent.AppendLine("<table class='TableData  TableDataHover LeftPanel' style='width:100%;'>")
                                    dscontent.AppendLine("<tr>")
                                    dscontent.AppendLine("<td class='TableHead'>Sl#</td>")
                                    dscontent.AppendLine("<td class='TableHead'>Surgery Date</td>")
                                    dscontent.AppendLine("<td class='TableHead'>Surgery Name</td>")
                                    dscontent.AppendLine("</tr>")
                                End If

                                For Each dr1 As DataRow In dtsurgery.Rows
                                    itcount = itcount + 1
                                    dscontent.AppendLine("<tr>")

                                    dscontent.AppendLine("<td class='TableData'>" & itcount & "</td>")

                                    ' Dates are formatted dd/MM/yyyy with the invariant culture,
                                    ' so output does not depend on the server's regional settings.
                                    ' A null date shows a single double-quote character.
                                    If Not IsDBNull(dr1("SURGDATE")) Then
                                        dscontent.AppendLine("<td class='TableData'> " & CDate(dr1("SURGDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</td>")

                                    Else
                                        dscontent.AppendLine("<td class='TableData'> """ & "</td>")

                                    End If

                                    dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("SURGERY").ToString) & "</td>")

                                    dscontent.AppendLine("</tr>")

                                Next
                                dscontent.AppendLine("</Table>")
                            End If
                        End If
                    End If
                    ' The narrative sections below each read one column of the summary row and
                    ' appear only when its trimmed text is non-empty. Text is HTML-encoded and
                    ' pre-wrap keeps its line breaks.
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "HISTORY OF PRESENT ILLNESS" Then
                        If dtdischargepatient.Rows(0)("presentill").ToString.Trim <> "" Then

                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("presentill").ToString) + " </p>")
                        End If
                    End If
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "PAST MEDICAL HISTORY" Then
                        If dtdischargepatient.Rows(0)("pastmedhist").ToString.Trim <> "" Then

                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("pastmedhist").ToString) + " </p>")
                        End If
                    End If
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "RISK FACTOR" Then
                        If dtdischargepatient.Rows(0)("riskfactors").ToString.Trim <> "" Then

                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("riskfactors").ToString) + " </p>")
                        End If
                    End If
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "INVESTIGATION SUMMARY" Then

                        If dtdischargepatient.Rows(0)("investigatesummary").ToString.Trim <> "" Then

                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("investigatesummary").ToString) + " </p>")
                        End If
                    End If
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "CLINICAL SUMMARY" Then
                        If dtdischargepatient.Rows(0)("dsc_clinicalsummary").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("dsc_clinicalsummary").ToString) + " </p>")
                        End If
                    End If
                    ' The HISTORY AND EXAMINATION heading reads dsc_clinical, while CLINICAL
                    ' SUMMARY above reads dsc_clinicalsummary.
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "HISTORY AND EXAMINATION" Then
                        If dtdischargepatient.Rows(0)("dsc_clinical").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("dsc_clinical").ToString) + " </p>")
                        End If
                    End If
                    ' The CLINICAL EXAMINATION heading shows the xrayfind column.
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "CLINICAL EXAMINATION" Then
                        If dtdischargepatient.Rows(0)("xrayfind").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("xrayfind").ToString) + " </p>")
                        End If
                    End If
                    ''STATURE TO BE REMOVED ON"
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "STATURE TO BE REMOVED ON" Then

                        ' The non-empty check also rules out database null before CDate runs.
                        ' Output uses a 12-hour clock with AM/PM in the invariant culture, and the
                        ' date text is not HTML-encoded.
                        If dtdischargepatient.Rows(0)("SUTURERMDATE").ToString.Trim <> "" Then

                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + CDate(dtdischargepatient.Rows(0)("SUTURERMDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) + " </p>")

                        End If
                    End If

                    ' The plaster removal date is shown the same way as the suture date, from
                    ' PLASTERRMDATE.
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "PLASTER TO BE REMOVED ON" Then

                        If dtdischargepatient.Rows(0)("PLASTERRMDATE").ToString.Trim <> "" Then

                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + CDate(dtdischargepatient.Rows(0)("PLASTERRMDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) + " </p>")

                        End If
                    End If
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "DISCUSSION" Then
                        If dtdischargepatient.Rows(0)("discussion").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("discussion").ToString) + " </p>")
                        End If
                    End If

                    '****************DischargeSummary Surgery Details tab starts here**************

                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "SURGICAL DETAILS" Then
                        ' Detailed surgery rows need a positive summary serial. The table has
                        ' seven columns, each text cell HTML-encoded, and null dates are handled
                        ' as in the simpler surgery table.
                        If Val(dtdischargepatient.Rows(0)("ds_slno").ToString) > 0 Then
                            dtsurgeryDetailed = objips.LoadDischargeSurgicalDetails(Val(dtdischargepatient.Rows(0)("ds_slno").ToString))

                        End If
                        itcount = 0
                        If dtsurgeryDetailed.Rows.Count > 0 Then

                            If dtsurgeryDetailed.Rows.Count > 0 Then

                                dscontent.AppendLine("<table class='TableData  TableDataHover' class='LeftPanel' style='width:100%;'>")

                                dscontent.AppendLine("<tr style='height:20px'>")
                                dscontent.AppendLine("<th colspan='7' Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</th>")
                                dscontent.AppendLine("</tr>")
                                dscontent.AppendLine("<tr>")
                                dscontent.AppendLine("<td class='TableHead'>Sl#</td>")
                                dscontent.AppendLine("<td class='TableHead'>Surgery Date</td>")
                                dscontent.AppendLine("<td class='TableHead'>Speciality</td>")
                                dscontent.AppendLine("<td class='TableHead'>Surgery Name</td>")
                                dscontent.AppendLine("<td class='TableHead'>Operative findings</td>")
                                dscontent.AppendLine("<td class='TableHead'>Description</td>")
                                dscontent.AppendLine("<td class='TableHead'>Post Operative diagnosis</td>")
                                dscontent.AppendLine("</tr>")
                            End If


                            For Each dr1 As Data.DataRow In dtsurgeryDetailed.Rows
                                itcount = itcount + 1
                                dscontent.AppendLine("<tr>")

                                dscontent.AppendLine("<td class='TableData'>" & itcount & "</td>")

                                If Not IsDBNull(dr1("SURGDATE")) Then
                                    dscontent.AppendLine("<td class='TableData'> " & CDate(dr1("SURGDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</td>")

                                Else
                                    dscontent.AppendLine("<td class='TableData'> """ & "</td>")

                                End If

                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("SPECIALITY").ToString) & "</td>")
                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("SURGNAME").ToString) & "</td>")

                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("OPERFINDINGS").ToString) & "</td>")
                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("DESCRIPTION").ToString) & "</td>")
                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("POSTOPERDIAGN").ToString) & "</td>")

                                dscontent.AppendLine("</tr>")

                            Next
                            dscontent.AppendLine("</Table>")
                        End If
                    End If

                    '****************DischargeSummary Surgery Details tab ends here**************

                    dscontent.AppendLine("<table border='0' id='TblCourse'  width='100%' class='LeftPanel' cellpadding='2' cellspacing='5'>")

                    '***************************** Discharge Summary Course In Hospital Start *******************************
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "COURSE IN HOSPITAL" Then
                        ' A TblCourse table is opened for every template row and closed at the end
                        ' of each pass. These sections are written as paragraphs inside it.
                        If dtdischargepatient.Rows(0)("dsc_course").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("dsc_course").ToString) + " </p>")

                        End If
                    End If
                    '***************************** Discharge Summary Course In Hospital Ends *******************************

                    '***************************** Discharge Summary Treatment Start *******************************
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "TREATMENT" Then
                        ' Treatment, pre-operative, post-operative, operative findings (opnnotes),
                        ' operative procedure and discharge condition each map to one summary
                        ' column and follow the same non-empty rule.
                        If dtdischargepatient.Rows(0)("treatment").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("treatment").ToString) + " </p>")

                        End If
                    End If
                    '***************************** Discharge Summary Treatment Ends *******************************

                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "PRE OPERATIVE COURSE AND TREATMENT" Then
                        If dtdischargepatient.Rows(0)("DSC_PREOPERATIVE").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("DSC_PREOPERATIVE").ToString) + " </p>")

                        End If
                    End If

                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "POST OP COURSE" Then
                        If dtdischargepatient.Rows(0)("DSC_POSTOPCOURSE").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("DSC_POSTOPCOURSE").ToString) + " </p>")

                        End If
                    End If

                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "OPERATIVE FINDINGS" Then
                        If dtdischargepatient.Rows(0)("opnnotes").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("opnnotes").ToString) + " </p>")
                        End If
                    End If

                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "OPERATIVE PROCEDURE" Then
                        If dtdischargepatient.Rows(0)("DSC_OPERPROCD").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("DSC_OPERPROCD").ToString) + " </p>")

                        End If
                    End If


                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "DISCHARGE CONDITION" Then
                        If dtdischargepatient.Rows(0)("DSC_DISCHARGECONDITION").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("DSC_DISCHARGECONDITION").ToString) + " </p>")

                        End If
                    End If

                    '****************DischargeSummary prescription tab***************


                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "ADVICE ON DISCHARGE" Then
                        ' The prescription list is loaded by summary serial only when that serial
                        ' is positive. Otherwise the table from an earlier pass, or the empty
                        ' initial one, is used.
                        If Val(dtdischargepatient.Rows(0)("ds_slno").ToString) > 0 Then

                            dtIpmedpresc = objips.LoadDischargePrescription(Val(dtdischargepatient.Rows(0)("ds_slno").ToString))
                        End If
                        itcount = 0
                        If dtIpmedpresc.Rows.Count > 0 Then
                            If dtIpmedpresc.Rows.Count > 0 Then
                                ' The caption table and the column-header table are written
                                ' separately. Both are written once, before the rows.
                                dscontent.AppendLine("<table class='TableData  LeftPanelPt' id='tblmedPresc' style='width:100%;' cellpadding='2' cellspacing='5'>")

                                dscontent.AppendLine("<tr style='height:20px'>")
                                dscontent.AppendLine("<th Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</th>")
                                dscontent.AppendLine("</tr>")

                                dscontent.AppendLine("</Table>")
                                dscontent.AppendLine("<table class='TableData  TableDataHover LeftPanelPt' style='width:100%;' >")

                                dscontent.AppendLine("<tr>")
                                dscontent.AppendLine("<td class='TableHead'>Sl#</td>")
                                dscontent.AppendLine("<td class='TableHead'>Medicine</td>")
                                dscontent.AppendLine("<td class='TableHead'>Dosage</td>")
                                dscontent.AppendLine("<td class='TableHead'>Frequency</td>")
                                dscontent.AppendLine("<td class='TableHead'>Route</td>")
                                dscontent.AppendLine("<td class='TableHead'>Period</td>")
                                dscontent.AppendLine("<td class='TableHead'>Quantity</td>")
                                dscontent.AppendLine("<td class='TableHead'>Remarks</td>")
                                dscontent.AppendLine("</tr>")

                            End If


                            For Each dr1 As DataRow In dtIpmedpresc.Rows
                                itcount = itcount + 1
                                dscontent.AppendLine("<tr>")

                                dscontent.AppendLine("<td>" & itcount & "</td>")
                                ' BrandNameOnly=Y shows the brand only. Any other value, including
                                ' none, shows "Generic (Brand)" in proper case, for example
                                ' "Medicine X (Brand Y)". A null generic becomes an empty string.
                                If Request("BrandNameOnly") <> "" Then
                                    If Request("BrandNameOnly") = "Y" Then
                                        dscontent.AppendLine("<td class='TableData'>" + Server.HtmlEncode(StrConv(dr1("Brand_Name"), VbStrConv.ProperCase)) + "</td>")
                                    Else
                                        dscontent.AppendLine("<td class='TableData'>" + Server.HtmlEncode(StrConv(IIf(IsDBNull(dr1("DSC_MEDICINE")), "", dr1("DSC_MEDICINE")), VbStrConv.ProperCase)) + " (" + Server.HtmlEncode(StrConv(dr1("Brand_Name"), VbStrConv.ProperCase)) + ")</td>")
                                    End If
                                Else
                                    dscontent.AppendLine("<td class='TableData'>" + Server.HtmlEncode(StrConv(IIf(IsDBNull(dr1("DSC_MEDICINE")), "", dr1("DSC_MEDICINE")), VbStrConv.ProperCase)) + " (" + Server.HtmlEncode(StrConv(dr1("Brand_Name"), VbStrConv.ProperCase)) + ")</td>")
                                End If

                                ' Multi-dose medicines load their dose lines by IP number, summary
                                ' serial and item code, and list each dose and frequency on its
                                ' own line.
                                If dr1("MultiDoseMark") = "Y" Then
                                    Dim dtMultidose As New DataTable
                                    dtMultidose = objdisbll.GetDischargeMedicineMultiDosageDt(Request("IpNo"), Val(dtdischargepatient.Rows(0)("ds_slno").ToString), dr1("itemcode"))
                                    Dim strDose As String = ""
                                    Dim strFreq As String = ""
                                    multidoseOption = True
                                    For Each dr2 As DataRow In dtMultidose.Rows
                                        ' Val treats non-numeric text as 0, so any dose line that
                                        ' is not a positive number makes the dosage cell fall back
                                        ' to the single VSN_QTY quantity.
                                        If Val(dr2("ItemMultiDose")) <= 0 Then
                                            multidoseOption = False
                                        End If
                                        ' Each line is the dose followed by the unit alias, for
                                        ' example 1 and 0.5 with alias "tab" give
                                        ' "1tab</br>0.5tab</br>". With no dose rows the flag stays
                                        ' True and the cell is empty.
                                        strDose = strDose & dr2("ItemMultiDose") & dr1("UomAlias") & "</br>"
                                        ' Frequency lines combine frequency, period and period
                                        ' days. They are listed even when the dosage cell falls
                                        ' back to VSN_QTY.
                                        strFreq = strFreq & Server.HtmlEncode(dr2("ItemMultiFreq").ToString & " " & dr2("ItemMultiPeriod").ToString & dr2("ItemMultiPeriodDays").ToString) & "</br>"
                                    Next

                                    If multidoseOption Then
                                        dscontent.AppendLine("<td class='TableData'>" & strDose & "</td>")
                                    Else
                                        dscontent.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr1("VSN_QTY")) = True OrElse dr1("VSN_QTY") = 0, "", dr1("VSN_QTY")) & dr1("UomAlias") & "</td>")
                                    End If
                                    dscontent.AppendLine("<td class='TableData'>" & strFreq & "</td>")
                                Else
                                    ' Single-dose rows show VSN_QTY followed by the unit, for
                                    ' example 2 and "ml" give "2ml". A null or zero quantity
                                    ' leaves only the unit alias.
                                    dscontent.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr1("VSN_QTY")) = True OrElse dr1("VSN_QTY") = 0, "", dr1("VSN_QTY")) & dr1("UomAlias") & "</td>")
                                    dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("Frequency").ToString) & "</td>")
                                End If
                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("Route").ToString) & "</td>")
                                ' Period shows DSN_DAYS and the period-type text. A null or zero
                                ' day count is blanked, and a null type becomes empty.
                                dscontent.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr1("DSN_DAYS")) = True OrElse dr1("DSN_DAYS") = 0, "", dr1("DSN_DAYS")) & " " & IIf(IsDBNull(dr1("PeriodTypeDesc")) = True, "", dr1("PeriodTypeDesc")) & "</td>")
                                dscontent.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr1("dsn_Number")) = True OrElse dr1("dsn_Number") = 0, "", dr1("dsn_Number")) & "</td>")
                                dscontent.AppendLine("<td class='TableData'>" & Server.HtmlEncode(dr1("Remarks").ToString) & "</td>")
                                dscontent.AppendLine("</tr>")
                                isPrescriptionShown = True
                            Next
                            dscontent.AppendLine("</Table>")
                        End If
                        ' When the prescription table has already carried the caption, the advice
                        ' text is written without a second heading. If no prescription row was
                        ' shown, the caption is written first.
                        If dtdischargepatient.Rows(0)("Dsc_advice").ToString.Trim <> "" Then
                            If isPrescriptionShown = False Then
                                dscontent.AppendLine("<p Class='DisHead' colspan='5'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")

                            End If
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("Dsc_advice").ToString) + " </p>")
                        End If

                    End If
                    '******************* Discharge Summary Review Settings ****************
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "REVIEW" Then
                        ' A stored review date is shown as "<caption> on" followed by the date in
                        ' dd/MM/yyyy.
                        If IsDBNull(dtdischargepatient.Rows(0)("ReviewDate")) = False Then

                            dscontent.AppendLine("<p style='width:70px;text-align:left;'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & " on</p>")
                            dscontent.AppendLine("<p style='text-align:left;'>" + CDate(dtdischargepatient.Rows(0)("ReviewDate")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " </p>")

                        End If

                        ' A review interval other than "0" adds a line such as "Review after 2
                        ' Weeks". Type 0 gives Days, 1 gives Weeks, and any other non-null value
                        ' gives Months.
                        If dtdischargepatient.Rows(0)("DSN_REVIEWDAYS").ToString <> "0" Then
                            Dim ReviewDetail As String
                            If IsDBNull(dtdischargepatient.Rows(0)("DSN_REVIEWTYPE")) = False Then

                                If dtdischargepatient.Rows(0)("DSN_REVIEWTYPE").ToString = 0 Then


                                    ReviewPeriodType = "Days"
                                ElseIf dtdischargepatient.Rows(0)("DSN_REVIEWTYPE").ToString = 1 Then
                                    ReviewPeriodType = "Weeks"
                                Else

                                    ReviewPeriodType = "Months"
                                End If
                            End If
                            If ReviewPeriodType <> "" Then

                                ReviewDetail = dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & " after " & dtdischargepatient.Rows(0)("DSN_REVIEWDAYS").ToString & " " & ReviewPeriodType
                            End If
                            dscontent.AppendLine("<p style='text-align:left;'>" & ReviewDetail & " </p>")
                        End If

                    End If

                    'Review
                    '*******************Discharge Summary Diet Starts**********************
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "DIET" Then
                        ' The diet line starts from DSN_DIABETIC: 0 gives Normal, 1 Diabetic, 2
                        ' CRF. A null value reads as 0 through Val. Any other number starts empty.
                        Dim dietvalue As String = ""
                        Dim DietType As Integer = Val(dtdischargepatient.Rows(0)("DSN_DIABETIC").ToString)

                        If DietType = 0 Then
                            dietvalue = "Normal Diet,"
                        ElseIf DietType = 1 Then
                            dietvalue = "Diabetic Diet,"
                        ElseIf DietType = 2 Then
                            dietvalue = "CRF Diet,"
                        End If
                        ' Each non-null, non-zero component is appended with its label: DSN_K as
                        ' calories, DSN_PROTIEN as protein, DSN_SALT as salt, DSN_cals as
                        ' potassium and DSN_fluids as fluids. For example, type 1 with DSN_K 1800
                        ' and salt 5 gives "Diabetic Diet,1800(C) Calories,5(gms) Salt,".
                        If IsDBNull(dtdischargepatient.Rows(0)("DSN_K")) = False Then
                            If dtdischargepatient.Rows(0)("DSN_K").ToString <> 0 Then
                                dietvalue = dietvalue & dtdischargepatient.Rows(0)("DSN_K").ToString & "(C) Calories,"
                            End If

                        End If
                        If IsDBNull(dtdischargepatient.Rows(0)("DSN_PROTIEN")) = False Then
                            If dtdischargepatient.Rows(0)("DSN_PROTIEN").ToString <> 0 Then
                                dietvalue = dietvalue & dtdischargepatient.Rows(0)("DSN_PROTIEN").ToString & " Protein,"
                            End If

                        End If
                        If IsDBNull(dtdischargepatient.Rows(0)("DSN_SALT")) = False Then
                            If dtdischargepatient.Rows(0)("DSN_SALT").ToString <> 0 Then
                                dietvalue = dietvalue & dtdischargepatient.Rows(0)("DSN_SALT").ToString & "(gms) Salt,"
                            End If

                        End If

                        If IsDBNull(dtdischargepatient.Rows(0)("DSN_cals")) = False Then
                            If dtdischargepatient.Rows(0)("DSN_cals").ToString <> 0 Then
                                dietvalue = dietvalue & dtdischargepatient.Rows(0)("DSN_cals").ToString & "(meqv) Potassium,"
                            End If

                        End If

                        If IsDBNull(dtdischargepatient.Rows(0)("DSN_fluids")) = False Then
                            If dtdischargepatient.Rows(0)("DSN_fluids").ToString <> 0 Then
                                dietvalue = dietvalue & dtdischargepatient.Rows(0)("DSN_fluids").ToString & "(Ltrs) Fluids"
                            End If

                        End If
                        ' Because types 0 to 2 always seed text, the diet heading appears for them
                        ' even when every component is zero.
                        If dietvalue <> "" Then
                            dscontent.AppendLine("<p Class='DisHead'>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='width:500px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + dietvalue + " </p>")

                        End If

                    End If
                    '*******************Discharge Summary Diet Ends**************************

                    '*******************Discharge Summary Other Investigations Starts**********************
                    If dtnewDsheading.Rows(i)("DTC_DESC").ToString.ToUpper = "OTHER INVESTIGATIONS" Then

                        ' The OTHER INVESTIGATIONS heading shows the PhysicalExam column.
                        If dtdischargepatient.Rows(0)("PhysicalExam").ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead''>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)("PhysicalExam").ToString) + " </p>")
                        End If
                    End If

                    '*******************Discharge Summary Other Investigations Ends**********************
                    ' New Fields 
                    If dtnewDsheading.Rows(i)("DTC_NEW") = "Y" Then
                        ' Rows marked DTC_NEW=Y name their own column through DTC_DBCOLUMNNAME.
                        ' The name is upper-cased and read from the summary row. A name that is
                        ' not a column of that row throws, and the Catch ends the render.
                        Dim DtcColumnName As String = ""
                        DtcColumnName = dtnewDsheading.Rows(i)("DTC_DBCOLUMNNAME")
                        DtcColumnName = DtcColumnName.ToUpper
                        If dtdischargepatient.Rows(0)(DtcColumnName).ToString.Trim <> "" Then
                            dscontent.AppendLine("<p Class='DisHead''>" & dtnewDsheading.Rows(i)("DTC_DISPLAYDESCRPT") & "</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtdischargepatient.Rows(0)(DtcColumnName).ToString) + " </p>")
                        End If

                    End If
                    ' Closes the per-row TblCourse table opened before the course section.
                    dscontent.AppendLine("</table>")
                Next


                '*****************************Death Details Start***************************'

                If isDeathSummary = True Then

                    ' Death details are looked up by the PT_NO and IpNo query values, not by the
                    ' loaded row. Only the first row is shown. Declared-by and immediate cause
                    ' always appear, and the antecedent and underlying causes only when not null.
                    Dim objDeath As New DeathDetailsBLL
                    Dim dtDeath As New DataTable
                    dtDeath = objDeath.GetDeathDetail(Request("PT_NO"), Request("IpNo"))
                    If dtDeath.Rows.Count > 0 Then
                        dscontent.AppendLine("<p Class='DisHead'>Declared By</p>")
                        dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtDeath.Rows(0)("docName").ToString) + " </p>")
                        dscontent.AppendLine("<p Class='DisHead'>Immediate Cause</p>")
                        dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtDeath.Rows(0)("DRC_TYPE").ToString) + " </p>")
                        If IsDBNull(dtDeath.Rows(0)("DRC_Antecedent_cause")) = False Then
                            dscontent.AppendLine("<p Class='DisHead'>Antecedent Cause</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtDeath.Rows(0)("DRC_Antecedent_cause").ToString) + " </p>")
                        End If
                        If IsDBNull(dtDeath.Rows(0)("DRC_Underlying_cause")) = False Then
                            dscontent.AppendLine("<p Class='DisHead'>Underlying Cause</p>")
                            dscontent.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" + Server.HtmlEncode(dtDeath.Rows(0)("DRC_Underlying_cause").ToString) + " </p>")
                        End If
                    End If

                End If
                '*****************************Death Details END***************************'

                dscontent.AppendLine("<div id='divDsLabResults' >")
                'LabResults
                Dim objlabResult As New LabResultBLL
                ' The lab-result layer's output for this doctor, patient and summary serial is
                ' placed in its own div. AdmitDate is passed in both date positions.
                dscontent.AppendLine(objlabResult.LoadLabResult(Request("DoCode"), Request("PT_NO"), dsslno, "", Request("AdmitDate"), Request("AdmitDate"), "", "", "", "", "DISCHARGE", "DS", "", Request("HIDEOTHERINHEAD"), "Treatment", "", "DS", "", Request("ViewType"), "N", False, False, "", "", "", "N").ToString())
                dscontent.AppendLine("</div>")

                'Radiology Results
                dscontent.AppendLine("<div id='divDsRadiologyResults' >")
                ' Radiology results for the patient and summary serial are added in the same way,
                ' in a separate div.
                dscontent.AppendLine(objlabResult.LoadRadiologyResult(Request("DoCode"), "N", "", "", "", "DISCHARGE", "", "", "", Request("PT_NO"), dsslno, "Y", "", "").ToString())
                dscontent.AppendLine("</div>")

                'Prepared,Approval & Signed Block
                Dim dtDrname As New DataTable
                Dim dtdocType As New DataTable

                ' The first signature block is built only when at least one of the prepared,
                ' signed or approved names is present. Its entries always follow the order
                ' prepared, signed, approved.
                If IsDBNull(dtdischargepatient.Rows(0)("PreparedDrName")) = False Or IsDBNull(dtdischargepatient.Rows(0)("SignedDrName")) = False Or IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrName")) = False Then
                    dscontentApproved.AppendLine("<div id='DivDSPrepared' width='100%' style='margin-top: 20px;margin-bottom: 20px;'>")

                    If IsDBNull(dtdischargepatient.Rows(0)("PreparedDrName")) = False Then
                        dscontentApproved.AppendLine("<div style='margin-top: 48px;margin-left: 28px;'><span style='width: 15%;display: inline-block;'>Prepared By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("PreparedDrName").ToString & "</span>")
                        If IsDBNull(dtdischargepatient.Rows(0)("PreparedDrQual")) = False Then
                            ' DrQualificationNewline=Y puts the qualification on its own indented
                            ' line. Otherwise it follows the name after a comma.
                            If hospitalsettings.DrQualificationNewline = "Y" Then
                                dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSPreparedDes'>" & dtdischargepatient.Rows(0)("PreparedDrQual") & "")

                            Else
                                dscontentApproved.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSPreparedDes'>, " & dtdischargepatient.Rows(0)("PreparedDrQual") & "")

                            End If
                        End If
                        dscontentApproved.AppendLine("</span>")
                        ' For surgeon summaries the empty branch skips the doctor-type lookup, so
                        ' no designation line is shown under the prepared doctor.
                        If Request("Surgeon") = "Y" Then
                        Else

                            dtdocType = objdisbll.GetDoctype(dtdischargepatient.Rows(0)("PreparedDrdtcode"))
                            If dtdocType.Rows.Count > 0 Then
                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then
                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%;' class='DS1'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                                End If

                            End If
                        End If
                        dscontentApproved.AppendLine("</div>")

                    End If

                    If IsDBNull(dtdischargepatient.Rows(0)("SignedDrName")) = False Then

                        dscontentApproved.AppendLine("<div style='margin-top: 48px;margin-left: 28px;'><span style='width: 15%;display: inline-block;'>Signed By</span> <span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("SignedDrName").ToString & "</span>")
                        If IsDBNull(dtdischargepatient.Rows(0)("SignedDrQual")) = False Then
                            If hospitalsettings.DrQualificationNewline = "Y" Then
                                dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSSignedDes'>" & dtdischargepatient.Rows(0)("SignedDrQual") & "")

                            Else
                                dscontentApproved.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSSignedDes'>, " & dtdischargepatient.Rows(0)("SignedDrQual") & "")

                            End If
                        End If
                        dscontentApproved.AppendLine("</span>")
                        If Request("Surgeon") = "Y" Then
                        Else

                            dtdocType = objdisbll.GetDoctype(dtdischargepatient.Rows(0)("SignedDrdtCode"))
                            If dtdocType.Rows.Count > 0 Then
                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then

                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%;'  class='DS2'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                                End If

                            End If

                        End If

                        dscontentApproved.AppendLine("</div>")

                    End If
                    ' The approved doctor's type is looked up regardless of the Surgeon flag.
                    ' DSC_SIGNAUTH=Y picks the layout that also shows the signature image.
                    If IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrName")) = False Then

                        dtdocType = objdisbll.GetDoctype(dtdischargepatient.Rows(0)("ApprovedDrdtCode"))
                        If dtdischargepatient.Rows(0)("DSC_SIGNAUTH") = "Y" Then

                            dscontentApproved.AppendLine("<div style='margin-left: 28px;margin-bottom: 20px;'><span style='width: 15%;display: inline-block;'>Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("ApprovedDrName").ToString & "</span>")
                            If IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrqual")) = False Then
                                If hospitalsettings.DrQualificationNewline = "Y" Then
                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSApprovedDes'>" & dtdischargepatient.Rows(0)("ApprovedDrqual") & "")

                                Else
                                    dscontentApproved.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'>, " & dtdischargepatient.Rows(0)("ApprovedDrqual") & "")

                                End If
                            End If
                            ' The signature image is requested from AjaxRequest.aspx with the
                            ' approving doctor's code.
                            dscontentApproved.AppendLine("</span><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & dtdischargepatient.Rows(0)("APPROVEDCODE") & "'>")
                            If dtdocType.Rows.Count > 0 Then


                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then

                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%;'  class='DS3'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                                End If

                            End If
                            dscontentApproved.AppendLine("</div>")
                        Else

                            dscontentApproved.AppendLine("<div style='margin-top: 48px;margin-left: 28px;margin-bottom: 20px;'><span style='width: 15%;display: inline-block;'>Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("ApprovedDrName").ToString & "</span>")
                            If IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrqual")) = False Then
                                If hospitalsettings.DrQualificationNewline = "Y" Then
                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSApprovedDes'>" & dtdischargepatient.Rows(0)("ApprovedDrqual") & "")

                                Else
                                    dscontentApproved.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'>, " & dtdischargepatient.Rows(0)("ApprovedDrqual") & "")

                                End If
                            End If

                            dscontentApproved.AppendLine("</span>")

                            If dtdocType.Rows.Count > 0 Then

                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then

                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;margin-left: 15%;'  class='DS3'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                                End If

                            End If

                            dscontentApproved.AppendLine("</div>")
                        End If

                    End If
                    dscontentApproved.AppendLine("</div>")

                End If
                ' A second signature block follows. It shows the summary's own doctor on the left,
                ' prepared-by on the right, then approved and signed. These names also appear in
                ' the first block when present.
                objCriteria.Clear()
                objCriteria.Add("DoCode", "=", dtdischargepatient.Rows(0)("do_code").ToString, "")
                dtDrname = objdoctorAdd.RetrieveAsDt(objCriteria, "")
                dscontentApproved.AppendLine("<div id='DivDSDoctor' width='100%' style='margin-top: 20px;margin-bottom: 20px;height: auto;'>")

                If dtDrname.Rows.Count > 0 Then

                    ' Designation of the summary's doctor, looked up from its DT_CODE. It is shown
                    ' only when the lookup returns a non-null DTC_DESC.
                    dtdocType = objdisbll.GetDoctype(dtDrname.Rows(0)("DT_CODE"))
                    If IsDBNull(dtDrname.Rows(0)("docname")) = False Then

                        dscontentApproved.AppendLine("<div style='margin-top: 48px;margin-left: 28px;width:48%;float:left;'><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtDrname.Rows(0)("docname").ToString & "</span>")
                        If IsDBNull(dtDrname.Rows(0)("DocQualification")) = False Then

                            dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'> " & dtDrname.Rows(0)("DocQualification") & "")

                        End If
                        dscontentApproved.AppendLine("</span>")

                        If dtdocType.Rows.Count > 0 AndAlso IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then

                            dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                        End If

                        dscontentApproved.AppendLine("</div>")
                        ' Prepared-by appears here only inside the branch for a non-null doctor
                        ' name, floated to the right at 40% width.
                        If IsDBNull(dtdischargepatient.Rows(0)("PreparedDrName")) = False Then
                            dscontentApproved.AppendLine("<div style='margin-top: 48px;margin-left: 28px;width:40%;float:right;'><span style='display: inline-block;width:50%;float:left;'>Prepared By</span>")
                            dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("PreparedDrName").ToString & "</span>")

                            If IsDBNull(dtdischargepatient.Rows(0)("PreparedDrQual")) = False Then

                                dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;' class='DSPreparedDes'> " & dtdischargepatient.Rows(0)("PreparedDrQual") & "")

                            End If


                            dscontentApproved.AppendLine("</span>")
                            If Request("Surgeon") = "Y" Then
                            Else

                                dtdocType = objdisbll.GetDoctype(dtdischargepatient.Rows(0)("PreparedDrdtcode"))
                                If dtdocType.Rows.Count > 0 Then
                                    If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then
                                        dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;'  class='DS1'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                                    End If

                                End If

                            End If
                            dscontentApproved.AppendLine("</div>")


                        End If
                    End If
                    ' Approved-by uses the same DSC_SIGNAUTH choice as the first block. The Y case
                    ' adds the signature image again.
                    If IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrName")) = False Then

                        dtdocType = objdisbll.GetDoctype(dtdischargepatient.Rows(0)("ApprovedDrdtCode"))
                        If dtdischargepatient.Rows(0)("DSC_SIGNAUTH") = "Y" Then

                            dscontentApproved.AppendLine("<div style='margin-left: 28px;width:48%;margin-bottom: 38px;display: inline-block;margin-top: 26px;'><span style='width: 18%;display: inline-block;'>Approved By</span></br><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("ApprovedDrName").ToString & "</span>")

                            If IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrqual")) = False Then

                                dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'> " & dtdischargepatient.Rows(0)("ApprovedDrqual") & "")

                            End If

                            dscontentApproved.AppendLine("</span><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & dtdischargepatient.Rows(0)("APPROVEDCODE") & "'>")
                            If dtdocType.Rows.Count > 0 Then
                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then
                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;'  class='DS3'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")

                                End If

                            End If


                            dscontentApproved.AppendLine("</div>")
                        Else
                            dscontentApproved.AppendLine("<div style='margin-left: 28px;width:48%;margin-bottom: 38px;display: inline-block;margin-top: 26px;'><span style='width: 20%;display: inline-block;'>Approved By</span></br><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("ApprovedDrName").ToString & "</span>")


                            If IsDBNull(dtdischargepatient.Rows(0)("ApprovedDrqual")) = False Then

                                dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'> " & dtdischargepatient.Rows(0)("ApprovedDrqual") & "")

                            End If
                            dscontentApproved.AppendLine("</span>")
                            If dtdocType.Rows.Count > 0 Then
                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then
                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;'  class='DS3'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")

                                End If

                            End If


                            dscontentApproved.AppendLine("</div>")
                        End If

                    End If

                    ' Signed-by comes last. Its designation is skipped for surgeon summaries, as
                    ' for prepared-by.
                    If IsDBNull(dtdischargepatient.Rows(0)("SignedDrName")) = False Then




                        dscontentApproved.AppendLine("<div style='margin-left: 28px;width:48%;margin-bottom: 38px;'></br><span style='width: 18%;display: inline-block;'>Signed By</span> </br><span style='font-weight: bold;font-size: 12px;'>Dr. " & dtdischargepatient.Rows(0)("SignedDrName").ToString & "</span>")


                        If IsDBNull(dtdischargepatient.Rows(0)("SignedDrQual")) = False Then

                            dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;' class='DSSignedDes'> " & dtdischargepatient.Rows(0)("SignedDrQual") & "")

                        End If

                        dscontentApproved.AppendLine("</span>")
                        If Request("Surgeon") = "Y" Then
                        Else

                            dtdocType = objdisbll.GetDoctype(dtdischargepatient.Rows(0)("SignedDrdtCode"))
                            If dtdocType.Rows.Count > 0 Then
                                If IsDBNull(dtdocType.Rows(0)("DTC_DESC")) = False Then
                                    dscontentApproved.AppendLine("</br><span style='font-weight: bold;font-size: 12px;' class='DS2'>" & dtdocType.Rows(0)("DTC_DESC").ToString & "</span>")
                                End If

                            End If
                        End If

                        dscontentApproved.AppendLine("</div>")
                    End If

                End If
                ' Closes DivDSDoctor. It is opened whether or not the doctor lookup returned a
                ' row.
                dscontentApproved.AppendLine("</div>")
                '******** Emergency Contact No *********
                dtDrname = objdisbll.GetEmergencyContactNo

                ' The emergency-contact footer is written only when the first row's EMERGENCY_PHNO
                ' is not null.
                If dtDrname.Rows.Count > 0 Then
                    If IsDBNull(dtDrname.Rows(0)("EMERGENCY_PHNO")) = False Then

                        dscontentApproved.AppendLine("<div id='DivDSFooter' style='margin-top: 46px;margin-bottom: 20px;height:50px;text-align: center;font-weight: bold;display: inline-block;width:100%;border-top: 1px solid rgb(14, 152, 218);'>")
                        dscontentApproved.AppendLine("<span style='display: inline-block;margin-top: 10px;'>For Emergency Please Contact : " & dtDrname.Rows(0)("EMERGENCY_PHNO") & "</span>")
                        dscontentApproved.AppendLine("</div>")
                    End If
                End If
                ' Closes the wrapper div opened at the top of the body.
                dscontent.AppendLine("</div>") '*** Discharge summary Main div END
                ' The panel fragment is placed ahead of the body. In the side panel it was removed
                ' from the body, so it appears once, before everything else.
                DivDischarge.InnerHtml = strDoctorPanelHtml + dscontent.ToString()
                DivApproved.InnerHtml = dscontentApproved.ToString()
            End If


        Catch ex As Exception
            Dim objUty As New GenFunction

            ' The log entry records the method name, the exception message and the request URL.
            ' The exception is not rethrown, so the page still loads.
            objUty.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

End Class
