Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Security.Cryptography
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.Configuration
Imports Cylaza.Sysatro.PdfGenerator

Partial Public Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

#Region "Variables"


    Public Sub LoadDischargeSummary()
        Dim strUtc_desc As String
        Dim objDisch_Serv As New IPDischargeBLL
        Dim dtHospital As New DataTable
        Dim objhospitalBll As New HospitalBLL
        Dim oDsIP As New DataTable
        Dim strDepartmentDischarge As New Text.StringBuilder
        Dim strDSPrepared As New Text.StringBuilder
        Dim objDoc As New DoctorBLL
        Dim dtUnit As New DataTable
        Dim MortalityReport As Boolean = False
        Dim strpreMainDoc As String = ""
        Dim doctorbll As New DoctorBLL
        Dim oDt As New DataTable
        Dim oCriteria As New Criteria
        Dim strHospName As String = ""
        Dim strHospFullAddr As String = ""
        Dim objDS As New DischargeSummaryBLL
        Dim objDisch As New IPDischargeBLL
        Dim objSetBLL As New SettingsBLL
        Dim objOldHsB As New HospitalSettingsDto
        Dim dtReffDoctor As New DataTable
        Dim SingleDoc As Integer = 0
        Dim SingleDocRight As Integer = 0
        Dim strSpcDesc As String = ""
        Dim strIpNo As String = Request.Item("IpNo")
        Dim strDsSlNo As Long = Val(Request.Item("DsSlno"))
        Dim strPt_No As String = Request.Item("Pt_No")
        Dim strDoCode As String = Request.Item("DoCode")
        Dim strDSC_Empprepared As String = "N"
        Dim dt As New DataTable
        Dim strhtmlFileDisch As String = "DischargeSummaryPrint.html"
        Dim OldDischformats As Boolean = False
        Dim strHospadr1 As String = ""
        Dim strHospadr2 As String = ""
        Dim strHospadr3 As String = ""
        Dim strHospadr4 As String = ""
        Dim strHospadrPh As String = ""
        Dim strHospadrMl As String = ""
        Dim strDepartment As String = ""
        Dim strReportHeader As String = ""
        Dim strDepCode As String = ""
        Dim _strDisDtls As New Text.StringBuilder
        Dim NewDischformats As Boolean = False
        Dim objGenFun As New GenFunction
        Dim strDoctorHTML As New Text.StringBuilder
        Dim printTables As New PrintTableList
        Dim FldDoctorPanel As New PrintTable
        Dim FldDisApp As New PrintTable
        Dim FldDivDeath As New PrintTable
        Dim FldDisAdvice As New PrintTable
        Dim strEntryMode As String = ""
        Dim objDrSettings As New DoctorSettingsDto
        Dim strSpCode As String = ""
        Dim strMainOrdr As String = ""
        Try
            If Request.Item("CallFrom") = "WEDISCH" And Request.Item("Call") <> "PREVLOAD" Then
                strIpNo = hidIpNo.Value
                strDoCode = hidDoCode.Value
                strDsSlNo = Val(hidDsSlNo.Value)
            End If
            If Request.Item("CallFrom") = "WEDISCH" Then

                If Request.Item("Popup") = "Y" Then
                    RunScript("$('#topbar').css('margin-top','-74px');$('#divTools1').css('margin-top','-45px');$('#DivDischarge').css('margin-top','25px');", True)
                Else
                    RunScript("$('#topbar').css('margin-top','-79px');$('#divTools1').css('margin-top','-45px');", True)
                End If

            End If
            Dim strCVSLNO, strTRSLNo As String
            strCVSLNO = Request.Item("CVSLNO")
            strTRSLNo = Request.Item("TRSLNo")
            If strDsSlNo = 0 And strIpNo <> "" Then


                dt = objDS.GetDischargeSummary(strIpNo, strCVSLNO, strTRSLNo, strDoCode)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    strDsSlNo = dt.Rows.Item(0).Item("Ds_slno")

                Else
                    imgPdfPrint.Visible = False
                    imgPrint.Visible = False
                    RunScript("$('#divTools1').hide();$('.cssNoContent').show();", True)

                    DivDischarge.InnerHtml = "<div class='cssNoContent'>Discharge summary not prepared</div>"
                    Return
                End If
            End If
            objOldHsB = objSetBLL.GetHospitalSettings()
            If Request.Item("Surgeon") = "Y" Then
                oDsIP = objDisch.LoadDischargeSummary(strPt_No, strIpNo, strDsSlNo, True)
            Else
                oDsIP = objDisch.LoadDischargeSummary(strPt_No, strIpNo, strDsSlNo, False)
            End If

            Dim dtMenuList As New DataTable
            Dim objMenu As New MenuBLL

            Dim OriginalDisSummaryPrint, AllowAccessDSBeforeAdmittedDtFlag As Boolean
            OriginalDisSummaryPrint = False
            AllowAccessDSBeforeAdmittedDtFlag = False

            dtMenuList = objMenu.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "DS", "S", "")
            If dtMenuList.Rows.Count > 0 Then
                If dtMenuList.Select("CMENU_UNIQUEID='ALLOW_ORIGINAL_SUMMARY_PRINT'", "").Length > 0 Then
                    OriginalDisSummaryPrint = True
                End If
                If dtMenuList.Select("CMENU_UNIQUEID='ALLOW_ACCESS_SUMMARY'", "").Length > 0 Then
                    AllowAccessDSBeforeAdmittedDtFlag = True
                End If
            End If
            If objOldHsB.dDsAccessFrom <> Nothing Then
                If HttpContext.Current.Session("USERNAME") = "DSOFT" Or HttpContext.Current.Session("USERNAME") = "SUPERVISOR" Or AllowAccessDSBeforeAdmittedDtFlag Then
                Else
                    If oDsIP.Rows.Count > 0 Then
                        If oDsIP.Rows(0).Item("IPD_DATE") < objOldHsB.dDsAccessFrom Then
                            imgPdfPrint.Visible = False
                            imgPrint.Visible = False

                            RunScript("$('#divTools1').hide();$('.cssNoContent').show();", True)
                            DivDischarge.InnerHtml = "<div class='cssNoContent'>No Rights to access Discharge summary</div>"
                            Return
                        End If
                    End If
                End If

            End If

            imgPdfPrint.Visible = False
            If oDsIP.Rows.Count > 0 Then
                dtHospital = objhospitalBll.RetrieveAsDt(oCriteria, oDsIP.Rows(0).Item("DSC_MHCODE").ToString)
            Else
                dtHospital = objhospitalBll.RetrieveAsDt()

            End If
            objDrSettings = objSetBLL.GetDoctorSettings(strDoCode)

            strHospName = dtHospital.Rows.Item(0).Item("HospitalName")
            If Not IsDBNull(dtHospital.Rows.Item(0).Item("HospitalAddress1")) Then
                strHospFullAddr = dtHospital.Rows.Item(0).Item("HospitalAddress1")
                strHospadr1 = dtHospital.Rows.Item(0).Item("HospitalAddress1")
            End If
            If Not IsDBNull(dtHospital.Rows.Item(0).Item("HospitalAddress2")) Then
                If strHospFullAddr.Trim.Length > 0 Then
                    strHospFullAddr = strHospFullAddr + "<br/> " & dtHospital.Rows.Item(0).Item("HospitalAddress2")
                    strHospadr2 = dtHospital.Rows.Item(0).Item("HospitalAddress2")
                Else
                    strHospFullAddr = dtHospital.Rows.Item(0).Item("HospitalAddress2")
                    strHospadr2 = dtHospital.Rows.Item(0).Item("HospitalAddress2")
                End If
            End If

            If Not IsDBNull(dtHospital.Rows.Item(0).Item("HospitalAddress3")) Then
                If strHospFullAddr.Trim.Length > 0 Then
                    strHospFullAddr = strHospFullAddr + "<br/> " & dtHospital.Rows.Item(0).Item("HospitalAddress3")
                    strHospadr3 = dtHospital.Rows.Item(0).Item("HospitalAddress3")
                Else
                    strHospFullAddr = dtHospital.Rows.Item(0).Item("HospitalAddress3")
                    strHospadr3 = dtHospital.Rows.Item(0).Item("HospitalAddress3")

                End If
            End If
            If Not IsDBNull(dtHospital.Rows.Item(0).Item("HospitalAddress4")) Then
                If strHospFullAddr.Trim.Length > 0 Then
                    strHospFullAddr = strHospFullAddr + "<br/> " & dtHospital.Rows.Item(0).Item("HospitalAddress4")
                    strHospadr4 = dtHospital.Rows.Item(0).Item("HospitalAddress4")
                Else
                    strHospFullAddr = dtHospital.Rows.Item(0).Item("HospitalAddress4")
                    strHospadr4 = dtHospital.Rows.Item(0).Item("HospitalAddress4")
                End If
            End If
            If Not IsDBNull(dtHospital.Rows.Item(0).Item("HospitalPhone")) Then
                If strHospFullAddr.Trim.Length > 0 Then
                    strHospFullAddr = strHospFullAddr + "<br/>Phone : " & dtHospital.Rows.Item(0).Item("HospitalPhone")
                    strHospadrPh = dtHospital.Rows.Item(0).Item("HospitalPhone")
                Else
                    strHospFullAddr = "<br/>Phone: " & dtHospital.Rows.Item(0).Item("HospitalPhone")
                    strHospadrPh = dtHospital.Rows.Item(0).Item("HospitalPhone")
                End If
            End If
            If Not IsDBNull(dtHospital.Rows.Item(0).Item("HospitalEmail")) Then
                If strHospFullAddr.Trim.Length > 0 Then
                    strHospFullAddr = strHospFullAddr + "<br/> Email : " & dtHospital.Rows.Item(0).Item("HospitalEmail")
                    strHospadrMl = dtHospital.Rows.Item(0).Item("HospitalEmail")
                Else
                    strHospFullAddr = "Email : " & dtHospital.Rows.Item(0).Item("HospitalEmail")
                    strHospadrMl = dtHospital.Rows.Item(0).Item("HospitalEmail")
                End If
            End If

            If oDsIP.Rows.Count > 0 Then
                hdnDsslno.Value = Val(oDsIP.Rows.Item(0).Item("Ds_slno").ToString)

                oCriteria.Add("DoCode", "=", oDsIP.Rows.Item(0).Item("do_code").ToString, "")
                oDt = doctorbll.RetrieveAsDt(oCriteria, oDsIP.Rows.Item(0).Item("DSC_MHCODE").ToString)
                If oDsIP.Rows.Item(0).Item("DEATHREGDATE").ToString <> "" Then
                    MortalityReport = True
                End If
                Dim dtDepHead As New DataTable
                dtDepHead = objDS.GetDepartmentCode(strDoCode)

                If dtDepHead.Rows.Count > 0 Then
                    strDepCode = dtDepHead.Rows(0).Item("dp_code")
                    strSpCode = dtDepHead.Rows(0).Item("sp_code")
                    dtDepHead = objDS.GetDischargeTemp(dtDepHead.Rows(0).Item("dp_code"), "", "O", "", MortalityReport, "", 0)
                End If
                Dim dtHtmlFile As New DataTable
                dtHtmlFile = objDisch.GetDepHtmlfilename(strDepCode, strSpCode)
                If dtHtmlFile.Rows.Count > 0 Then
                    If Not IsDBNull(dtHtmlFile.Rows(0).Item("DDC_HTMLFILENAME")) Then
                        strhtmlFileDisch = dtHtmlFile.Rows(0).Item("DDC_HTMLFILENAME")
                    End If
                End If
                'Check file name mapping in settings based on Dpc
                Dim objFileInfo As FileInfo
                Dim strDSFolder As String = Server.MapPath("~") & "\html\DischargeSummaryHtmls\"
                objFileInfo = New FileInfo(strDSFolder & strhtmlFileDisch)
                If objFileInfo.Exists Then
                    OldDischformats = True
                    imgPdfPrint.Visible = True
                    RunScript("$('#imgPdfPrint').show();", True)
                    RunScript("$('#imgPrint').hide();", True)
                Else
                    strDSFolder = Server.MapPath("~") & "\html\"
                    objFileInfo = New FileInfo(strDSFolder & strhtmlFileDisch)
                    If objFileInfo.Exists Then
                        NewDischformats = True
                        imgPdfPrint.Visible = True
                        imgPrint.Visible = False

                        RunScript("$('#imgPdfPrint').show();", True)
                        RunScript("$('#imgPrint').hide();", True)
                    End If
                End If
                Dim strHtmlTemplate As String = ""
                If OldDischformats Or NewDischformats Then

                    Dim reader As StreamReader = objFileInfo.OpenText()
                    strHtmlTemplate = Server.HtmlDecode(reader.ReadToEnd())
                    reader.Close()
                End If
                If strHtmlTemplate.IndexOf("<!--PDFFORMAT=N-->") >= 0 Then
                    RunScript("$('#imgPdfPrint').hide();", True)
                    RunScript("$('#imgPrint').show();", True)
                    imgPdfPrint.Visible = False
                    imgPrint.Visible = True
                Else
                    imgPdfPrint.Visible = True
                    RunScript("$('#imgPdfPrint').show();", True)
                    RunScript("$('#imgPrint').hide();", True)
                End If
                If MortalityReport Then
                    strHtmlTemplate = strHtmlTemplate.Replace("[deathflag]", "0")
                End If

                Dim oDoc As New DataTable
                oDoc = objDoc.GetDoctorInfo(oDsIP.Rows.Item(0).Item("DO_CODE").ToString)
                If oDoc.Rows.Count > 0 Then
                    strHtmlTemplate = strHtmlTemplate.Replace("[AdmitDoctor]", oDoc.Rows.Item(0).Item("Doc_Name").ToString)
                Else
                    strHtmlTemplate = strHtmlTemplate.Replace("[AdmitDoctor]", "")
                End If

                Dim MultiDoc1 As New DataTable

                Dim strAsstDocBold, strMainDocQualBold As String

                If Request.Item("SidePanel") = "Y" Then
                    strAsstDocBold = "<b>"
                    strMainDocQualBold = ""
                Else
                    strAsstDocBold = ""
                    strMainDocQualBold = "<b>"
                End If


                If Not IsDBNull(oDsIP.Rows(0)("EntryMode")) Then
                    If oDsIP.Rows(0)("EntryMode") = "N" Then
                        strEntryMode = "N"
                    Else
                        strEntryMode = "O"
                    End If

                Else
                    strEntryMode = "O"
                End If
                Dim chkDeptDoctor As String = "N"
                If Len(Request.Item("DeptOnly")) > 0 Then
                    chkDeptDoctor = Request.Item("DeptOnly")
                    If chkDeptDoctor = "Y" Then
                        strMainOrdr = "RANK,SPC_DESC"
                    End If

                End If
                If strEntryMode = "N" Then
                    MultiDoc1 = objDisch_Serv.LoadDepartmentDoctorsList(Val(oDsIP.Rows.Item(0).Item("Ds_slno").ToString), strIpNo, chkDeptDoctor)
                Else
                    MultiDoc1 = objDisch_Serv.LoadDepartmentDoctors(Val(oDsIP.Rows.Item(0).Item("Ds_slno").ToString), strIpNo, chkDeptDoctor)
                End If
                If strHtmlTemplate <> "" Then
                    printTables = objGenFun.GetPrintTable(strHtmlTemplate)
                    FldDoctorPanel = printTables.GetPrintTable("[DivDocPanel]")
                End If

                If Request.Item("PanelType") = "Y" Then
                    LoadDepartmentPanel(printTables, FldDoctorPanel, MultiDoc1, strMainOrdr, strEntryMode, strDoctorHTML, chkDeptDoctor)
                Else
                    If MultiDoc1.Rows.Count > 0 Then

                        If chkDeptDoctor = "N" Then
                            'Single DPT 
                            If Request.Item("SingleDept") = "Y" Then
                                Dim dblSplitcount As Int64 = MultiDoc1.Rows.Count / 2
                                Dim iSplitcounter As Int32 = 1

                                MultiDoc1.Columns("leftright").ReadOnly = False
                                For Each dr As DataRow In MultiDoc1.Rows
                                    If iSplitcounter <= dblSplitcount Then
                                        dr("leftright") = "LEFT"
                                    Else
                                        dr("leftright") = "RIGHT"
                                    End If
                                    iSplitcounter = iSplitcounter + 1
                                Next
                            End If


                            If Request.Item("LeftRight") = "Y" Then
                                MultiDoc1.Columns("leftright").ReadOnly = False
                                For Each row1 As DataRow In MultiDoc1.Rows
                                    If Val(row1("DOCRANK") & "") Mod 2 = 0 Then
                                        row1("leftright") = "LEFT"
                                    Else
                                        row1("leftright") = "RIGHT"
                                    End If
                                Next
                            End If
                        Else
                            If Request.Item("LeftRight") = "Y" Then
                                MultiDoc1.Columns("leftright").ReadOnly = False
                                For Each row1 As DataRow In MultiDoc1.Rows
                                    If Val(row1("DOCRANK") & "") Mod 2 = 0 Then
                                        row1("leftright") = "LEFT"
                                    Else
                                        row1("leftright") = "RIGHT"
                                    End If
                                Next
                            Else

                                MultiDoc1.Columns("leftright").ReadOnly = False
                                For Each row1 As DataRow In MultiDoc1.Rows
                                    row1("leftright") = "LEFT"
                                Next
                            End If

                        End If

                        Dim strPreSpcDesc As String = ""
                        If printTables.PrintTables.Count > 0 Then

                            strDoctorHTML.AppendLine("<div id='DstopPanel' style='font-weight:bold;margin-top:20px;' >[DocPanel]</div>")

                            If FldDoctorPanel.HeaderRowStyle = "" Then
                                strDoctorHTML.Replace("[DocPanel]", "")
                            Else
                                strDoctorHTML.Replace("[DocPanel]", FldDoctorPanel.HeaderRowStyle)
                            End If

                            Dim strLeftPanl As String = ""

                            If MultiDoc1.Select("leftright='LEFT'").Count > 0 Then
                                For Each ptfld As PrintField In FldDoctorPanel.Fields

                                    If ptfld.Visible = True Then
                                        Select Case ptfld.Id
                                            Case "LeftPanel"
                                                strLeftPanl = ptfld.ItemStyle
                                        End Select
                                    End If
                                Next

                                strDoctorHTML.AppendLine("<div id='divDsDrPanel' style='" & strLeftPanl & "'>")
                                For Each row As DataRow In MultiDoc1.Select("leftright='LEFT'", strMainOrdr)


                                    If strpreMainDoc <> row("MainDoc_Name") Then


                                        For Each row1 As DataRow In MultiDoc1.Select("leftright='LEFT' and MainDoc_Name='" & row("MainDoc_Name").ToString.Replace("'", "''") & "'", strMainOrdr)

                                            strSpcDesc = row1("Spc_desc").ToString

                                            If row("MainDoc_Name") = row1("ASSTDOC_NAME") Then

                                                For Each ptfld As PrintField In FldDoctorPanel.Fields
                                                    If ptfld.Visible = True Then
                                                        Select Case ptfld.Id
                                                            Case "SpecName"
                                                                If strSpcDesc <> strPreSpcDesc Then
                                                                    strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'  ><b>" & strSpcDesc & "</b></span>")
                                                                End If
                                                                strPreSpcDesc = strSpcDesc
                                                            Case "Doctor"
                                                                strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Dr. " & row("MainDoc_Name") & " </b></span>")
                                                            Case "break"
                                                                strDoctorHTML.AppendLine(" <br/>")
                                                            Case "Qualification"
                                                                If strEntryMode = "N" Then
                                                                    strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "' > <b>" & row("MainDocQual") & "  </b></span>")
                                                                Else

                                                                    strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'><b>" & row("MAINDOC_QUAL") & "</b>  </span>")
                                                                End If
                                                            Case "DocType"
                                                                strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'> <b>" & row1("DTC_DESC") & "  </b> </span>")

                                                        End Select
                                                    End If
                                                Next
                                                SingleDoc = 1
                                            End If
                                        Next
                                    End If
                                    If row("ASSTDOC_NAME") <> row("MainDoc_Name") Then
                                        For Each ptfld As PrintField In FldDoctorPanel.Fields
                                            If ptfld.Visible = True Then
                                                Select Case ptfld.Id
                                                    Case "Doctor"
                                                        strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'>Dr. " & row("ASSTDOC_NAME") & " </span>")
                                                    Case "break"
                                                        strDoctorHTML.AppendLine(" <br/>")
                                                    Case "Qualification"
                                                        strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'>" & row("Doc_Qual") & "  </span>")
                                                    Case "DocType"
                                                        strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'>" & row("DTC_DESC") & "  </span>")

                                                End Select
                                            End If
                                        Next
                                    End If

                                    strpreMainDoc = row("MainDoc_Name")
                                Next
                                strDoctorHTML.AppendLine(" </div>")
                            End If
                            strpreMainDoc = ""

                            Dim strRightPanl As String = ""
                            If MultiDoc1.Select("leftright='RIGHT'").Count > 0 Then
                                For Each ptfld As PrintField In FldDoctorPanel.Fields

                                    If ptfld.Visible = True Then
                                        Select Case ptfld.Id
                                            Case "RightPanel"
                                                strRightPanl = ptfld.ItemStyle
                                        End Select
                                    End If
                                Next
                                strDoctorHTML.AppendLine("<div id='TblDoctorRight' style='float:Left;" & strRightPanl & "' >")
                                strPreSpcDesc = ""
                                For Each row As DataRow In MultiDoc1.Select("leftright='RIGHT'", strMainOrdr)
                                    If strpreMainDoc <> row("MainDoc_Name") Then

                                        For Each row1 As DataRow In MultiDoc1.Select("leftright='RIGHT' and MainDoc_Name='" & row("MainDoc_Name").ToString.Replace("'", "''") & "'", strMainOrdr)
                                            strSpcDesc = row1("Spc_desc").ToString
                                            If row("MainDoc_Name") = row1("ASSTDOC_NAME") Then

                                                For Each ptfld As PrintField In FldDoctorPanel.Fields
                                                    If ptfld.Visible = True Then
                                                        Select Case ptfld.Id
                                                            Case "SpecName"
                                                                If Request.Item("SingleDept") = "Y" Then
                                                                    strDoctorHTML.AppendLine(" <span ></span><br/>")

                                                                Else
                                                                    strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'  ><b>" & strSpcDesc & "</b></span><br/>")

                                                                End If
                                                            Case "Doctor"
                                                                strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & " ' ><b>Dr. " & row("MainDoc_Name") & " </b></span>")
                                                            Case "break"
                                                                strDoctorHTML.AppendLine(" <br/>")
                                                            Case "Qualification"
                                                                If strEntryMode = "N" Then
                                                                    strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "' > <b>" & row("MainDocQual") & "  </b></span>")
                                                                Else
                                                                    strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'><b>" & row("MAINDOC_QUAL") & "</b>  </span>")
                                                                End If
                                                            Case "DocType"
                                                                strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'> <b>" & row1("DTC_DESC") & "  </b> </span>")

                                                        End Select
                                                    End If
                                                Next
                                                SingleDocRight = 1
                                            End If
                                        Next
                                    End If
                                    If row("ASSTDOC_NAME") <> row("MainDoc_Name") Then

                                        For Each ptfld As PrintField In FldDoctorPanel.Fields
                                            If ptfld.Visible = True Then
                                                Select Case ptfld.Id
                                                    Case "Doctor"
                                                        strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'>Dr. " & row("ASSTDOC_NAME") & " </span>")
                                                    Case "break"
                                                        strDoctorHTML.AppendLine(" <br/>")
                                                    Case "Qualification"
                                                        strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'>" & row("Doc_Qual") & "  </span>")
                                                    Case "DocType"
                                                        strDoctorHTML.AppendLine(" <span style='" & ptfld.ItemStyle & "'>" & row("DTC_DESC") & "  </span>")

                                                End Select
                                            End If
                                        Next

                                    End If

                                    strpreMainDoc = row("MainDoc_Name")
                                Next
                                strDoctorHTML.AppendLine(" </div>")

                            End If




                        Else
                            strDoctorHTML.AppendLine("<div id='DstopPanel' style='font-weight:bold;margin-top:20px;' >PANEL OF DOCTORS</div>")
                            strDoctorHTML.AppendLine("<div id='divDsDrPanel' style='display: inline-block;width: 100%;'>")

                            strDoctorHTML.AppendLine("<table   id='TblDoctor' width='50%' style='float: left' >")
                            strDoctorHTML.AppendLine("<tr style='height:20px'><td></td>")
                            strDoctorHTML.AppendLine("</tr>")

                            For Each row As DataRow In MultiDoc1.Select("leftright='LEFT'")
                                If strpreMainDoc <> row("MainDoc_Name") Then

                                    For Each row1 As DataRow In MultiDoc1.Select("leftright='LEFT' and MainDoc_Name='" & row("MainDoc_Name").ToString.Replace("'", "''") & "'")
                                        strSpcDesc = row1("Spc_desc").ToString

                                        If row("MainDoc_Name") = row1("ASSTDOC_NAME") Then
                                            strDoctorHTML.AppendLine("<tr style='height:20px'>")
                                            strDoctorHTML.AppendLine("<th style='width:30%;text-align:left;'><u>" & row1("Spc_desc") & " </u></th>")
                                            strDoctorHTML.AppendLine("</tr>")
                                            If objOldHsB.DrQualificationNewline = "Y" Then
                                                strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " </b></td></tr>")
                                                If strEntryMode = "N" Then
                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & row("MainDocQual") & " </td></tr>")
                                                Else
                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & row("MAINDOC_QUAL") & " </td></tr>")
                                                End If
                                            Else
                                                If strEntryMode = "N" Then

                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " " & row("MainDocQual") & " </b></td></tr>")
                                                Else
                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " " & row("MAINDOC_QUAL") & " </b></td></tr>")
                                                End If

                                            End If
                                            strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & row1("DTC_DESC") & " </td></tr>")
                                            If Request.Item("SidePanel") = "Y" Then
                                                strDoctorHTML.AppendLine("<tr></tr><tr></tr>")
                                            End If
                                            SingleDoc = 1
                                        End If
                                    Next
                                    If SingleDoc = 0 And strEntryMode = "N" Then
                                        strDoctorHTML.AppendLine("<tr style='height:20px'>")
                                        strDoctorHTML.AppendLine("<th style='width:30%;text-align:left;'><u>" & strSpcDesc & " </u></th>")
                                        strDoctorHTML.AppendLine("</tr>")
                                    End If
                                End If

                                If row("ASSTDOC_NAME") <> row("MainDoc_Name") Then
                                    strDoctorHTML.AppendLine("<tr style='height:20px'>")

                                    If objOldHsB.DrQualificationNewline = "Y" Then
                                        strDoctorHTML.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "Dr. " & row("ASSTDOC_NAME") & " </td></tr>")
                                        strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & row("Doc_Qual") & " </td>")
                                    Else
                                        strDoctorHTML.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "Dr. " & row("ASSTDOC_NAME") & " " & row("Doc_Qual") & " </td>")
                                    End If
                                    strDoctorHTML.AppendLine("</tr>")
                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & row("DTC_DESC") & " </td></tr>")
                                    If Request.Item("SidePanel") = "Y" Then
                                        strDoctorHTML.AppendLine("<tr></tr><tr></tr>")
                                    End If

                                End If
                                strpreMainDoc = row("MainDoc_Name")
                            Next
                            strDoctorHTML.AppendLine("</table>")

                            strDoctorHTML.AppendLine("<table   id='TblDoctorRight'  width='50%'  style='float: right'>")
                            strDoctorHTML.AppendLine("<tr style='height:20px'><td></td>")
                            strDoctorHTML.AppendLine("</tr>")

                            strpreMainDoc = ""
                            For Each row As DataRow In MultiDoc1.Select("leftright='RIGHT'")
                                If strpreMainDoc <> row("MainDoc_Name") Then
                                    For Each row1 As DataRow In MultiDoc1.Select("leftright='RIGHT' and MainDoc_Name='" & row("MainDoc_Name").ToString.Replace("'", "''") & "'")
                                        strSpcDesc = row1("Spc_desc").ToString
                                        If row("MainDoc_Name") = row1("ASSTDOC_NAME") Then
                                            strDoctorHTML.AppendLine("<tr style='height:20px'>")
                                            If Request.Item("SingleDept") = "Y" Then
                                                strDoctorHTML.AppendLine("<th></th>")

                                            Else

                                                strDoctorHTML.AppendLine("<th style='width:30%;text-align:left;'><u>" & row1("Spc_desc") & " </u></th>")
                                            End If
                                            strDoctorHTML.AppendLine("</tr>")
                                            If objOldHsB.DrQualificationNewline = "Y" Then
                                                strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & "  </b></td></tr>")
                                                If strEntryMode = "N" Then
                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & row("MainDocQual") & " </td></tr>")
                                                Else
                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & strMainDocQualBold & "" & row("MAINDOC_QUAL") & " </td></tr>")
                                                End If
                                            Else
                                                If strEntryMode = "N" Then

                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " " & row("MainDocQual") & " </b></td></tr>")
                                                Else
                                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'><b>Dr. " & row("MainDoc_Name") & " " & row("MAINDOC_QUAL") & " </b></td></tr>")
                                                End If

                                            End If
                                            strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & row1("DTC_DESC") & " </td></tr>")
                                            If Request.Item("SidePanel") = "Y" Then
                                                strDoctorHTML.AppendLine("<tr></tr><tr></tr>")
                                            End If
                                            SingleDocRight = 1

                                        End If
                                    Next
                                    If Request.Item("SingleDept") = "Y" Then
                                    Else
                                        If SingleDocRight = 0 And strEntryMode = "N" Then
                                            strDoctorHTML.AppendLine("<tr style='height:20px'>")
                                            strDoctorHTML.AppendLine("<th style='width:30%;text-align:left;'><u>" & strSpcDesc & " </u></th>")

                                            strDoctorHTML.AppendLine("</tr>")
                                        End If

                                    End If
                                End If
                                If row("ASSTDOC_NAME") <> row("MainDoc_Name") Then
                                    strDoctorHTML.AppendLine("<tr style='height:20px'>")

                                    If objOldHsB.DrQualificationNewline = "Y" Then
                                        strDoctorHTML.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "Dr. " & row("ASSTDOC_NAME") & " </td></tr>")
                                        strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & row("Doc_Qual") & " </td>")
                                    Else
                                        strDoctorHTML.AppendLine("<td style='width:30%;text-align:left;'>" & strAsstDocBold & "Dr. " & row("ASSTDOC_NAME") & " " & row("Doc_Qual") & " </td>")
                                    End If
                                    strDoctorHTML.AppendLine("</tr>")
                                    strDoctorHTML.AppendLine("<tr><td style='width:30%;text-align:left;'>" & row("DTC_DESC") & " </td></tr>")
                                    If Request.Item("SidePanel") = "Y" Then
                                        strDoctorHTML.AppendLine("<tr></tr><tr></tr>")
                                    End If
                                End If
                                strpreMainDoc = row("MainDoc_Name")
                            Next
                            strDoctorHTML.AppendLine("</table>")
                            strDoctorHTML.AppendLine("</div>")

                        End If

                    Else
                        If Request.Item("SidePanel") = "Y" Then
                            RunScript("$('#DivDischarge').css('width','100%');", True)
                        End If
                    End If
                End If

                If OldDischformats Then
                    If oDt.Rows.Count > 0 Then
                        strDepartment = "DEPARTMENT OF " + oDt.Rows(0).Item("DPC_DESC").ToString.ToUpper

                    End If
                    If MortalityReport And Request.Item("Mortality") = "Y" Then
                        strReportHeader = "MORTALITY REPORT"
                    Else
                        If MortalityReport Then
                            strReportHeader = "DEATH SUMMARY"
                        Else
                            If (oDsIP.Rows(0).Item("Tr_slno").ToString <> "" Or oDsIP.Rows(0).Item("cv_slno").ToString <> "") And Request.Item("referHead") = "Y" Then
                                strReportHeader = "DISCHARGE SUMMARY"
                            ElseIf oDsIP.Rows(0).Item("Tr_slno").ToString <> "" Or oDsIP.Rows(0).Item("cv_slno").ToString <> "" Then
                                strReportHeader = "TREATMENT SUMMARY"
                            Else
                                strReportHeader = "DISCHARGE SUMMARY"
                            End If
                        End If
                    End If
                Else
                    If NewDischformats Then
                        If oDt.Rows.Count > 0 Then

                            If oDt.Rows(0).Item("dpc_HeadDisSummprint").ToString <> "" Then
                                strDepartment = oDt.Rows(0).Item("dpc_HeadDisSummprint").ToString

                            Else
                                strDepartment = "DEPARTMENT OF " + oDt.Rows(0).Item("DPC_DESC").ToString.ToUpper

                            End If

                        End If
                        If MortalityReport Then
                            strReportHeader = "DEATH SUMMARY"
                        Else
                            If (oDsIP.Rows(0).Item("Tr_slno").ToString <> "" Or oDsIP.Rows(0).Item("cv_slno").ToString <> "") And Request.Item("referHead") = "Y" Then
                                strReportHeader = "DISCHARGE SUMMARY"
                            ElseIf oDsIP.Rows(0).Item("Tr_slno").ToString <> "" Or oDsIP.Rows(0).Item("cv_slno").ToString <> "" Then
                                strReportHeader = "TREATMENT SUMMARY"
                            Else
                                strReportHeader = "DISCHARGE SUMMARY"
                            End If
                        End If
                    Else
                        dtUnit = objDS.GetUnitDetails(strDoCode)
                        strUtc_desc = ""
                        If dtUnit.Rows.Count > 0 Then
                            For Each row3 As DataRow In dtUnit.Select("DO_CODE='" & strDoCode & "'")

                                strUtc_desc = "- " & row3("UTC_DESC")
                            Next
                        End If
                        strDepartmentDischarge.AppendLine("<div id='DivDischargeSub' Style='height: 96%;width=100%;padding:4px'>")
                        If objOldHsB.LoadHospitalHeadInDS Then
                            strDepartmentDischarge.AppendLine("<div id='DivDisTopMargin' style='margin-top:25px;'></div>")
                            strDepartmentDischarge.AppendLine("<table class='TableData '  id='TblLogo'  style='float: left;width:10%'>")

                            strDepartmentDischarge.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                            strDepartmentDischarge.AppendLine("<th width='8%'>")
                            strDepartmentDischarge.AppendLine("<img alt='' style='padding-right: 10px;' src='../img/HospitalLogo.png' width='74' height='87'/>")

                            strDepartmentDischarge.AppendLine("</th>")
                            strDepartmentDischarge.AppendLine("</tr>")
                            strDepartmentDischarge.AppendLine("</table>")

                            strDepartmentDischarge.AppendLine("<table class='TableData '  id='TblHosp'  style='width:75%;float:left;' >")
                            strDepartmentDischarge.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                            strDepartmentDischarge.AppendLine("<th style='text-align:left;' >" & strHospName & "</th>")
                            strDepartmentDischarge.AppendLine("</tr>")
                            strDepartmentDischarge.AppendLine("<tr style='height:30px;font-size: 15px;'>")
                            strDepartmentDischarge.AppendLine("<th style='text-align:left;'>" & strHospFullAddr & "</th>")
                            strDepartmentDischarge.AppendLine("</tr>")
                            strDepartmentDischarge.AppendLine("</table>")
                            strDepartmentDischarge.AppendLine("<table class='TableData '  id='TblNABH' style='float: right;width:10%;display:none;'>")
                            strDepartmentDischarge.AppendLine("<tr style='height:30px;font-size: 23px;'>")
                            strDepartmentDischarge.AppendLine("<th width='8%'>")
                            strDepartmentDischarge.AppendLine("<img alt=''  src='../Labresult/img/nabh-national.jpg' width='74' height='87'/>")

                            strDepartmentDischarge.AppendLine("</th>")
                            strDepartmentDischarge.AppendLine("</tr>")
                            strDepartmentDischarge.AppendLine("</table>")
                        Else
                            strDepartmentDischarge.AppendLine("<div id='DivDisHeadTop' Style='width=100%;'>")
                            strDepartmentDischarge.AppendLine("</div>")
                        End If

                        strDepartmentDischarge.AppendLine("<table width='100%' border='0' class='HeadStyle' cellspacing='0' cellpadding='1'> <tbody>")
                        strDepartmentDischarge.AppendLine("<tr>")
                        If MortalityReport Then
                            strDepartmentDischarge.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>DEATH SUMMARY</th>")
                            strDepartmentDischarge.AppendLine("</tr><table class='TableData '  id='TblDisSummary'  width='100%' >")
                            Dim strdpc As String = ""
                            If oDt.Rows.Count > 0 Then
                                strdpc = oDt.Rows(0).Item("dpc_HeadDisSummprint").ToString
                            End If
                            If strdpc <> "" Then
                                strDepartmentDischarge.AppendLine("<tr style='height:25px'>")
                                strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & strdpc & " " & strUtc_desc & "</th>")
                                strDepartmentDischarge.AppendLine("</tr>")
                            Else
                                strDepartmentDischarge.AppendLine("<tr style='height:25px'>")
                                If oDt.Rows.Count > 0 Then

                                    If Request.Item("SidePanel") = "Y" Then
                                        strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & oDt.Rows(0).Item("DPC_DESC").ToString.ToUpper & " " & strUtc_desc & "</th>")
                                    Else
                                        strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & oDt.Rows(0).Item("DPC_DESC").ToString & " " & strUtc_desc & "</th>")
                                    End If
                                Else
                                    strDepartmentDischarge.AppendLine("<th></th>")
                                End If
                                strDepartmentDischarge.AppendLine("</tr>")
                            End If
                            strDepartmentDischarge.AppendLine("</table>")
                        Else


                            If oDsIP.Rows.Item(0).Item("Tr_slno").ToString <> "" Or oDsIP.Rows.Item(0).Item("cv_slno").ToString <> "" Then
                                If Request.Item("referHead") = "Y" Then
                                    strDepartmentDischarge.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>DISCHARGE SUMMARY</th>")
                                Else
                                    strDepartmentDischarge.AppendLine("<th style='text-align:center;font-size: medium;' colspan='6'>TREATMENT SUMMARY</th>")
                                End If

                                strDepartmentDischarge.AppendLine("<table class='TableData '  id='TblDisSummary'  width='100%' >")
                                Dim strdpc As String = ""
                                If oDt.Rows.Count > 0 Then
                                    strdpc = oDt.Rows(0).Item("dpc_HeadDisSummprint").ToString
                                End If
                                If strdpc <> "" Then
                                    strDepartmentDischarge.AppendLine("<tr style='height:25px'>")
                                    strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & strdpc & " " & strUtc_desc & "</th>")
                                    strDepartmentDischarge.AppendLine("</tr>")
                                Else
                                    strDepartmentDischarge.AppendLine("<tr style='height:25px'>")
                                    If oDt.Rows.Count > 0 Then

                                        If Request.Item("SidePanel") = "Y" Then
                                            strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & oDt.Rows(0).Item("DPC_DESC").ToString.ToUpper & " " & strUtc_desc & "</th>")
                                        Else
                                            strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & oDt.Rows(0).Item("DPC_DESC").ToString & " " & strUtc_desc & "</th>")
                                        End If
                                    Else
                                        strDepartmentDischarge.AppendLine("<th></th>")
                                    End If
                                    strDepartmentDischarge.AppendLine("</tr>")
                                End If
                                strDepartmentDischarge.AppendLine("</table>")
                            Else
                                strDepartmentDischarge.AppendLine("<div style='margin-top:10px;'></div>")
                                strDepartmentDischarge.AppendLine("<th style='text-align:center;font-size: medium;background-color: rgb(39, 147, 246);' colspan='6'>DISCHARGE SUMMARY</th>")
                                strDepartmentDischarge.AppendLine("<table class='TableData '  id='TblDisSummary'  width='100%' >")
                                Dim strdpc As String = ""
                                If oDt.Rows.Count > 0 Then
                                    strdpc = oDt.Rows(0).Item("dpc_HeadDisSummprint").ToString
                                End If
                                If strdpc <> "" Then
                                    strDepartmentDischarge.AppendLine("<tr style='height:25px'>")
                                    strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & strdpc & " " & strUtc_desc & "</th>")
                                    strDepartmentDischarge.AppendLine("</tr>")
                                Else
                                    strDepartmentDischarge.AppendLine("<tr style='height:25px'>")
                                    If oDt.Rows.Count > 0 Then

                                        If Request.Item("SidePanel") = "Y" Then
                                            strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & oDt.Rows(0).Item("DPC_DESC").ToString.ToUpper & " " & strUtc_desc & "</th>")
                                        Else
                                            strDepartmentDischarge.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & oDt.Rows(0).Item("DPC_DESC").ToString & " " & strUtc_desc & "</th>")
                                        End If
                                    Else
                                        strDepartmentDischarge.AppendLine("<th></th>")
                                    End If
                                    strDepartmentDischarge.AppendLine("</tr>")
                                End If
                                strDepartmentDischarge.AppendLine("</table>")
                            End If
                        End If

                        If Request.Item("PATFIRST") = "Y" Then
                            If IsDBNull(oDsIP.Rows(0).Item("DEATHREGDATE")) = False Then
                                strDepartmentDischarge.AppendLine(GenarateIpPatientInfo(oDsIP.Rows(0).Item("DEATHREGDATE"), False))
                            Else
                                strDepartmentDischarge.AppendLine(GenarateIpPatientInfo(Nothing, objOldHsB.DsApprDateInstDisDate))
                            End If

                        End If


                        If Not (OldDischformats) And Not (NewDischformats) Then
                            strDepartmentDischarge.AppendLine(strDoctorHTML.ToString)
                        End If
                    End If

                    Dim flg As Boolean = False

                    If dtUnit.Rows.Count > 0 Then
                        strDepartmentDischarge.AppendLine("<table   id='TblDoctor' width='100%' style='float: left;border: 1px solid rgb(214, 211, 211);' >")
                        strDepartmentDischarge.AppendLine("<tr style='height:20px'><td></td>")
                        strDepartmentDischarge.AppendLine("</tr>")

                        For Each row As DataRow In dtUnit.Select("DUC_HEAD='Y'")
                            strDepartmentDischarge.AppendLine("<tr style='height:20px'>")
                            If flg = False Then
                                strDepartmentDischarge.AppendLine("<td style='width:20%;text-align:left;'><b>Unit Head</b></td>")
                                flg = True
                            Else
                                strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'></td>")
                            End If
                            strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                            strDepartmentDischarge.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & row("DOC_NAME") & " </b></td>")
                            strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'><b>OP Days</b></td>")
                            strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                            strDepartmentDischarge.AppendLine("<td style='width:20%;text-align:left;'>" & StrConv(row("UTC_OPDAYS").ToString, VbStrConv.ProperCase) & " </td>")

                            strDepartmentDischarge.AppendLine("</tr>")
                        Next
                        flg = False


                        For Each row1 As DataRow In dtUnit.Select("DUC_DOCDESIGNATION='PR'")
                            strDepartmentDischarge.AppendLine("<tr style='height:20px'>")

                            If flg = False Then
                                strDepartmentDischarge.AppendLine("<td style='width:20%;text-align:left;'><b>Professor</b></td>")
                                flg = True
                            Else
                                strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'></td>")
                            End If
                            strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                            strDepartmentDischarge.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & row1("DOC_NAME") & " </b></td>")
                            strDepartmentDischarge.AppendLine("</tr>")

                        Next

                        flg = False

                        For Each row2 As DataRow In dtUnit.Select("DUC_DOCDESIGNATION='AC'")
                            strDepartmentDischarge.AppendLine("<tr style='height:20px'>")

                            If flg = False Then
                                strDepartmentDischarge.AppendLine("<td style='width:20%;text-align:left;'><b>Associate Professor</b></td>")
                                flg = True
                            Else
                                strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'></td>")
                            End If
                            strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                            strDepartmentDischarge.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & row2("DOC_NAME") & " </b></td>")
                            strDepartmentDischarge.AppendLine("</tr>")
                        Next
                        flg = False

                        For Each row3 As DataRow In dtUnit.Select("DUC_DOCDESIGNATION='AS'")
                            strDepartmentDischarge.AppendLine("<tr style='height:20px'>")

                            If flg = False Then
                                strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'><b>Assistant Professor</b></td>")
                                flg = True
                            Else
                                strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'></td>")
                            End If
                            strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                            strDepartmentDischarge.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & row3("DOC_NAME") & " </b></td>")
                            strDepartmentDischarge.AppendLine("</tr>")
                        Next
                        flg = False
                        If IsDBNull(oDsIP.Rows(0)("SeniorResDrName")) = False Then
                            strDepartmentDischarge.AppendLine("<tr style='height:20px'>")
                            strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'><b>Senior Resident</b></td>")
                            strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                            strDepartmentDischarge.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & oDsIP.Rows(0).Item("SeniorResDrName") & " </b></td>")
                            strDepartmentDischarge.AppendLine("</tr>")
                        End If
                        strDepartmentDischarge.AppendLine("</table>")

                        strDepartmentDischarge.AppendLine("<Table id='TableLine' width='100%' style='padding-bottom: 7px;'>")
                        strDepartmentDischarge.AppendLine("<tr>")
                        strDepartmentDischarge.AppendLine("<td style='width:30%;border-top:1px solid rgb(231, 231, 231);'> </td>")
                        strDepartmentDischarge.AppendLine("</tr>")
                        strDepartmentDischarge.AppendLine("</table>")
                    ElseIf IsDBNull(oDsIP.Rows(0)("SeniorResDrName")) = False Then
                        strDepartmentDischarge.AppendLine("<table   id='TblDoctor' width='100%' style='float: left' >")
                        strDepartmentDischarge.AppendLine("<tr style='height:20px'><td></td>")
                        strDepartmentDischarge.AppendLine("</tr>")
                        strDepartmentDischarge.AppendLine("<tr style='height:20px'>")
                        strDepartmentDischarge.AppendLine("<td style='width:10%;text-align:left;'><b>Senior Resident</b></td>")
                        strDepartmentDischarge.AppendLine("<td style='width:2%'>:</td>")
                        strDepartmentDischarge.AppendLine("<td style='width:30%;text-align:left;'><b>Dr. " & oDsIP.Rows(0).Item("SeniorResDrName") & " </b></td>")
                        strDepartmentDischarge.AppendLine("</tr>")
                        strDepartmentDischarge.AppendLine("</table>")

                        strDepartmentDischarge.AppendLine("<Table id='TableLine' width='100%' style='padding-bottom: 7px;'>")
                        strDepartmentDischarge.AppendLine("<tr>")
                        strDepartmentDischarge.AppendLine("<td style='width:30%;border-top:1px solid rgb(231, 231, 231);'> </td>")
                        strDepartmentDischarge.AppendLine("</tr>")
                        strDepartmentDischarge.AppendLine("</table>")
                    End If


                    If Request.Item("PATFIRST") <> "Y" And Not (NewDischformats) Then
                        If IsDBNull(oDsIP.Rows(0).Item("DEATHREGDATE")) = False Then
                            strDepartmentDischarge.AppendLine(GenarateIpPatientInfo(oDsIP.Rows(0).Item("DEATHREGDATE"), False))
                        Else
                            strDepartmentDischarge.AppendLine(GenarateIpPatientInfo(Nothing, objOldHsB.DsApprDateInstDisDate))
                        End If

                    End If
                    If IsDBNull(oDsIP.Rows(0).Item("ref_do_code")) = False Then
                        dtReffDoctor = objDS.GetReffDoctors("", oDsIP.Rows(0).Item("ref_do_code"))

                        If dtReffDoctor.Rows.Count > 0 Then
                            strDepartmentDischarge.AppendLine("<Table id='TblRefDoc' width='100%' style='font-weight:bold;'>")
                            strDepartmentDischarge.AppendLine("<tr>")
                            strDepartmentDischarge.AppendLine("<td style='width: 102px;'>Referred Doctor</td>")
                            strDepartmentDischarge.AppendLine("<td style='width: 10px;'>:</td>")
                            strDepartmentDischarge.AppendLine("<td>Dr. " & dtReffDoctor.Rows(0).Item("Docname") & "</td>")
                            strDepartmentDischarge.AppendLine("</tr>")
                            strDepartmentDischarge.AppendLine("</table>")

                        End If
                    End If

                End If

                Dim DivArrange As Boolean = False

                If OldDischformats Or NewDischformats Then

                    DivArrange = True
                    printTables = objGenFun.GetPrintTable(strHtmlTemplate)

                    If strHtmlTemplate <> "" And MortalityReport = True Then
                        FldDivDeath = printTables.GetPrintTable("[DivDeath]")
                    End If

                    FldDisAdvice = printTables.GetPrintTable("[AdviceOnDischarge]")

                End If
                Dim sPrescCapital As String = "N"
                If strHtmlTemplate.IndexOf("<!--[sPrescCapital=Y]-->") > 0 Then
                    sPrescCapital = "Y"
                End If
                strDepartmentDischarge.Append(LoadDSContent(dtDepHead, oDsIP, strDoCode, strIpNo, _strDisDtls, DivArrange, MortalityReport, FldDivDeath, FldDisAdvice, sPrescCapital))

                If Not IsDBNull(oDsIP.Rows(0).Item("DSC_EMPPREPARED")) Then
                    strDSC_Empprepared = oDsIP.Rows(0).Item("DSC_EMPPREPARED")
                End If
                Dim dtEmergencyContact As New DataTable
                Dim dtdoctype As New DataTable
                Dim strPreparedBy As String = ""
                If Not IsDBNull(oDsIP.Rows(0).Item("PreparedDrName")) Or Not IsDBNull(oDsIP.Rows(0).Item("SignedDrName")) Or Not IsDBNull(oDsIP.Rows(0).Item("ApprovedDrName")) Or Not IsDBNull(oDsIP.Rows(0).Item("PREPAREDCODE")) Then
                    If NewDischformats Or OldDischformats Then

                        printTables = objGenFun.GetPrintTable(strHtmlTemplate)
                        FldDisApp = printTables.GetPrintTable("[DisApproval]")

                        If printTables.PrintTables.Count > 0 AndAlso Not FldDisApp Is Nothing Then

                            If FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                strDSPrepared.AppendLine("<div id='DivDSPrepared'  style='width:120%;margin-top: 20px;margin-bottom: 20px;box-sizing: border-box;'>")
                            Else
                                strDSPrepared.AppendLine("<div id='DivDSPrepared'  style='margin-top: 20px;margin-bottom: 20px;box-sizing: border-box;'>")
                            End If
                            If Not IsDBNull(oDsIP.Rows(0).Item("PreparedDrName")) Or Not IsDBNull(oDsIP.Rows(0).Item("PREPAREDCODE")) Then
                                If FldDisApp.HeaderRowStyle = "Horizontal" Then
                                    strDSPrepared.AppendLine("<div id='Divprepared' style='width:40%;float:left;'>")
                                ElseIf FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                    strDSPrepared.AppendLine("<div id='Divprepared' style='width:50%;float:left;'>")
                                End If
                                For Each ptfld As PrintField In FldDisApp.Fields
                                    If ptfld.Visible = True Then
                                        Select Case ptfld.Id
                                            Case "Caption"
                                                strDSPrepared.AppendLine(" <br/>")
                                                Dim strArr() As String = ptfld.Title.Split("~")
                                                If strArr.Length > 0 Then
                                                    If strArr(0) = "" Or strArr(0) = "Caption" Then
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Prepared By:   </b></span>")
                                                    Else
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & strArr(0) & "</b></span>")
                                                    End If
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Prepared By:   </b></span>")
                                                End If
                                            Case "Signature"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                            Case "Doctor"
                                                If strDSC_Empprepared = "Y" And Not IsDBNull(oDsIP.Rows(0).Item("PREPAREDCODE")) Then
                                                    strPreparedBy = objDisch_Serv.GetEmployeName(oDsIP.Rows(0).Item("PREPAREDCODE"))
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & strPreparedBy & " </b></span>")
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b> Dr." & oDsIP.Rows(0).Item("PreparedDrName").ToString & " </b></span>")
                                                End If
                                            Case "break"
                                                strDSPrepared.AppendLine(" <br/>")
                                            Case "Qualification"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & oDsIP.Rows(0).Item("PreparedDrQual").ToString & " </b></span>")
                                            Case "DocType"
                                                If strDSC_Empprepared <> "Y" And Not IsDBNull(oDsIP.Rows(0).Item("PreparedDrdtcode")) Then
                                                    dtdoctype = objDisch.GetDoctype(oDsIP.Rows(0).Item("PreparedDrdtcode"))
                                                    If dtdoctype.Rows.Count > 0 Then

                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & " </b></span>")

                                                    Else
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                    End If
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                End If

                                            Case "RegNo"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & oDsIP.Rows(0).Item("PreparedRegno").ToString & " </b></span>")

                                            Case "Speciality"
                                                Dim dtd As New DataTable
                                                If strDSC_Empprepared <> "Y" And Not IsDBNull(oDsIP.Rows(0).Item("PREPAREDCODE")) Then
                                                    dtd = objDoc.GetDoctorInfo(oDsIP.Rows(0).Item("PREPAREDCODE").ToString)
                                                    If dtd.Rows.Count > 0 Then
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & dtd.Rows(0).Item("spc_desc").ToString & " </b></span>")
                                                    End If
                                                End If

                                        End Select
                                    End If
                                Next
                                If FldDisApp.HeaderRowStyle = "Horizontal" Or FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                    strDSPrepared.AppendLine("</div>")
                                End If

                            End If
                            If Not IsDBNull(oDsIP.Rows(0).Item("SignedDrName")) Then
                                If FldDisApp.HeaderRowStyle = "Horizontal" Then
                                    strDSPrepared.AppendLine("<div id='DivSigned' style='width:50%;float:left;'>")
                                ElseIf FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                    strDSPrepared.AppendLine("<div id='DivSigned' style='width:50%;float:left;'>")
                                End If
                                For Each ptfld As PrintField In FldDisApp.Fields
                                    If ptfld.Visible = True Then
                                        Select Case ptfld.Id
                                            Case "Caption"
                                                strDSPrepared.AppendLine(" <br/>")
                                                Dim strArr() As String = ptfld.Title.Split("~")
                                                If strArr.Length > 1 Then
                                                    If strArr(1) = "" Or strArr(1) = "Caption" Then
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Signed By:   </b></span>")
                                                    Else
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & strArr(1) & "</b></span>")
                                                    End If
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Signed By:   </b></span>")
                                                End If
                                            Case "Signature"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                            Case "Doctor"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b> Dr." & oDsIP.Rows(0).Item("SignedDrName").ToString & " </b></span>")
                                            Case "break"
                                                strDSPrepared.AppendLine(" <br/>")
                                            Case "Qualification"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & oDsIP.Rows(0).Item("SignedDrQual").ToString & " </b></span>")
                                            Case "DocType"


                                                If Request.Item("Surgeon") <> "Y" Then
                                                    If Not IsDBNull(oDsIP.Rows(0).Item("SignedDrdtCode")) Then
                                                        dtdoctype = objDisch.GetDoctype(oDsIP.Rows(0).Item("SignedDrdtCode"))
                                                        If dtdoctype.Rows.Count > 0 Then

                                                            strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & " </b></span>")

                                                        Else
                                                            strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                        End If
                                                    Else
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                    End If
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                End If

                                            Case "RegNo"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & oDsIP.Rows(0).Item("SignedRegno").ToString & " </b></span>")

                                            Case "Speciality"
                                                Dim dtd As New DataTable
                                                dtd = objDoc.GetDoctorInfo(oDsIP.Rows(0).Item("SIGNEDCODE").ToString)
                                                If dtd.Rows.Count > 0 Then
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & dtd.Rows(0).Item("spc_desc").ToString & " </b></span>")
                                                End If
                                        End Select
                                    End If
                                Next
                                If FldDisApp.HeaderRowStyle = "Horizontal" Or FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                    strDSPrepared.AppendLine("</div>")
                                End If

                            End If
                            If Not IsDBNull(oDsIP.Rows(0).Item("ApprovedDrName")) Then
                                If FldDisApp.HeaderRowStyle = "Horizontal" Then
                                    strDSPrepared.AppendLine("<div id='DivApprovalDetail' style='width:100%;float:right;'>")
                                ElseIf FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                    strDSPrepared.AppendLine("<div id='DivApprovalDetail' style='width:70%;float:left;'>")
                                End If
                                For Each ptfld As PrintField In FldDisApp.Fields
                                    If ptfld.Visible = True Then
                                        Select Case ptfld.Id
                                            Case "Caption"
                                                strDSPrepared.AppendLine(" <br/>")
                                                Dim strArr() As String = ptfld.Title.Split("~")
                                                If strArr.Length > 2 Then
                                                    If strArr(2) = "" Or strArr(2) = "Caption" Then
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Approved By:   </b></span>")
                                                    Else
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & strArr(2) & "</b></span>")
                                                    End If
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>Approved By:   </b></span>")
                                                End If
                                            Case "Signature"
                                                If oDsIP.Rows(0).Item("DSC_SIGNAUTH").ToString = "Y" Then
                                                    Dim bytSignature As Byte()
                                                    Dim dtSign As New DataTable
                                                    dtSign = doctorbll.GetDoctorSignature(oDsIP.Rows(0).Item("APPROVEDCODE").ToString)
                                                    If dtSign.Rows.Count > 0 Then
                                                        If Not IsDBNull(dtSign.Rows(0).Item("sig")) AndAlso CType(dtSign.Rows(0).Item("sig"), Byte()).Length > 0 Then
                                                            bytSignature = dtSign.Rows(0).Item("SIG")
                                                            If IsValidImage(bytSignature) Then
                                                                Dim imageUrl As String = "data:image/png;base64," & Convert.ToBase64String(bytSignature)
                                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><img src='" & imageUrl & "' alt=''/></span>")

                                                            End If
                                                        End If
                                                    End If

                                                End If

                                            Case "Doctor"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b> Dr." & oDsIP.Rows(0).Item("ApprovedDrName").ToString & " </b></span>")
                                            Case "break"
                                                strDSPrepared.AppendLine(" <br/>")
                                            Case "Qualification"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & oDsIP.Rows(0).Item("ApprovedDrqual").ToString & " </b></span>")
                                            Case "DocType"

                                                If Request.Item("Surgeon") <> "Y" Then
                                                    If Not IsDBNull(oDsIP.Rows(0).Item("ApprovedDrdtCode")) Then
                                                        dtdoctype = objDisch.GetDoctype(oDsIP.Rows(0).Item("ApprovedDrdtCode"))
                                                        If dtdoctype.Rows.Count > 0 Then

                                                            strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ><b>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & " </b></span>")

                                                        Else
                                                            strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                        End If
                                                    Else
                                                        strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                    End If
                                                Else
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' ></span>")
                                                End If
                                            Case "RegNo"
                                                strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & oDsIP.Rows(0).Item("Approvedregno").ToString & " </b></span>")
                                            Case "Speciality"
                                                Dim dtd As New DataTable
                                                dtd = objDoc.GetDoctorInfo(oDsIP.Rows(0).Item("APPROVEDCODE").ToString)
                                                If dtd.Rows.Count > 0 Then
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & dtd.Rows(0).Item("spc_desc").ToString & " </b></span>")
                                                End If

                                            Case "ApprovedDate"
                                                If Not IsDBNull(oDsIP.Rows(0).Item("APRVD_DATE")) Then
                                                    strDSPrepared.AppendLine(" <span style='" & ptfld.ItemStyle & "' >" & ptfld.Title & "<b>" & objGenFun.GetDateString(oDsIP.Rows(0).Item("APRVD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & " </b></span>")
                                                End If

                                        End Select
                                    End If
                                Next
                                If FldDisApp.HeaderRowStyle = "Horizontal" Or FldDisApp.HeaderRowStyle = "HorizontalNoWidth" Then
                                    strDSPrepared.AppendLine("</div>")
                                End If

                            End If
                            strDSPrepared.AppendLine(" </div>")
                        End If


                    Else

                        strDSPrepared.AppendLine("<div id='DivDSPrepared' width='100%' style='margin-top: 20px;margin-bottom: 20px;'>")
                        If strDSC_Empprepared = "Y" And Not IsDBNull(oDsIP.Rows(0).Item("PREPAREDCODE")) Then
                            strPreparedBy = objDisch_Serv.GetEmployeName(oDsIP.Rows(0).Item("PREPAREDCODE"))
                            strDSPrepared.AppendLine("<div style='margin-top: 48px;margin-left: 28px;width:100%;'><span style='width: 15%;display: inline-block;'>Prepared By</span><span style='font-weight: bold;font-size: 12px;'>" & strPreparedBy & "</span>")

                            strDSPrepared.AppendLine("</div>")
                        ElseIf Not IsDBNull(oDsIP.Rows(0).Item("PreparedDrName")) Then
                            strDSPrepared.AppendLine("<div style='margin-top: 48px;margin-left: 28px;'><span style='width:15%;display: inline-block;'>Prepared By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " & oDsIP.Rows(0).Item("PreparedDrName").ToString & "</span>")

                            If Not IsDBNull(oDsIP.Rows(0).Item("PreparedDrQual")) Then

                                If objOldHsB.DrQualificationNewline = "Y" Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%;' class='DSPreparedDes'>" & oDsIP.Rows(0).Item("PreparedDrQual") & "</span>")
                                Else
                                    strDSPrepared.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSPreparedDes'>, " & oDsIP.Rows(0).Item("PreparedDrQual") & "</span>")
                                End If
                            End If
                            If Request.Item("Surgeon") <> "Y" Then
                                dtdoctype = objDisch.GetDoctype(oDsIP.Rows(0).Item("PreparedDrdtcode"))
                                If dtdoctype.Rows.Count > 0 AndAlso Not IsDBNull(dtdoctype.Rows(0).Item("DTC_DESC")) Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%;' class='DS1'>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & "</span>")
                                End If
                            End If


                            If Not IsDBNull(oDsIP.Rows(0).Item("PreparedRegno")) Then
                                strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSPreparedDes PreparedRegNo'>Reg.No :" & oDsIP.Rows(0).Item("PreparedRegno") & "</span>")

                            End If

                            strDSPrepared.AppendLine("</div>")
                        End If


                        If Not IsDBNull(oDsIP.Rows(0).Item("SignedDrName")) Then
                            If oDsIP.Rows(0).Item("DSC_SIGNAUTH") = "Y" Then
                                strDSPrepared.AppendLine("<div style='margin-top: 48px;margin-left: 28px;margin-bottom: 50px;'><span style='width: 15%;display: inline-block;'>Signed By</span> <span style='font-weight: bold;font-size: 12px;'>Dr. " & oDsIP.Rows(0).Item("SignedDrName").ToString & "</span>")
                            Else
                                strDSPrepared.AppendLine("<div style='margin-top: 48px;margin-left: 28px;'><span style='width: 15%;display: inline-block;'>Signed By</span> <span style='font-weight: bold;font-size: 12px;'>Dr. " & oDsIP.Rows(0).Item("SignedDrName").ToString & "</span>")

                            End If
                            If Not IsDBNull(oDsIP.Rows(0).Item("SignedDrQual")) Then

                                If objOldHsB.DrQualificationNewline = "Y" Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSSignedDes'>" & oDsIP.Rows(0).Item("SignedDrQual") & "</span>")
                                Else
                                    strDSPrepared.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSSignedDes'>, " & oDsIP.Rows(0).Item("SignedDrQual") & "</span>")
                                End If
                            End If
                            If Request.Item("Surgeon") <> "Y" Then
                                dtdoctype = objDisch.GetDoctype(oDsIP.Rows(0).Item("SignedDrdtCode"))
                                If dtdoctype.Rows.Count > 0 AndAlso Not IsDBNull(dtdoctype.Rows(0).Item("DTC_DESC")) Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%;'  class='DS2'>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & "</span>")
                                End If
                            End If

                            If Not IsDBNull(oDsIP.Rows(0).Item("SignedRegno")) Then
                                strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSPreparedDes SignedRegNo'>Reg.No :" & oDsIP.Rows(0).Item("SignedRegno") & "</span>")

                            End If

                            strDSPrepared.AppendLine("</div>")
                        End If

                        If Not IsDBNull(oDsIP.Rows(0).Item("ApprovedDrName")) Then
                            dtdoctype = objDisch.GetDoctype(oDsIP.Rows(0).Item("ApprovedDrdtCode"))

                            If oDsIP.Rows(0).Item("DSC_SIGNAUTH") = "Y" Then
                                strDSPrepared.AppendLine("<div style='margin-left: 28px;margin-bottom: 20px;'>")
                                strDSPrepared.AppendLine("<img style='margin-left: 15%;' SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & oDsIP.Rows(0).Item("APPROVEDCODE") & "'/>")

                                strDSPrepared.AppendLine("<br/><span style='width: 15%;display: inline-block;'>Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " & oDsIP.Rows(0).Item("ApprovedDrName").ToString & "</span>")
                                If Not IsDBNull(oDsIP.Rows(0).Item("ApprovedDrqual")) Then

                                    If objOldHsB.DrQualificationNewline = "Y" Then
                                        strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSApprovedDes'>" & oDsIP.Rows(0).Item("ApprovedDrqual") & "</span>")
                                    Else
                                        strDSPrepared.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'>, " & oDsIP.Rows(0).Item("ApprovedDrqual") & "</span>")
                                    End If
                                End If
                                If dtdoctype.Rows.Count > 0 AndAlso Not IsDBNull(dtdoctype.Rows(0).Item("DTC_DESC")) Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%;'  class='DS3'>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & "</span>")
                                End If


                                If Not IsDBNull(oDsIP.Rows(0).Item("Approvedregno")) Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSPreparedDes ApprovedRegNo'>Reg.No :" & oDsIP.Rows(0).Item("Approvedregno") & "</span>")

                                End If

                                strDSPrepared.AppendLine("</div>")
                            Else
                                strDSPrepared.AppendLine("<div style='margin-top: 48px;margin-left: 28px;margin-bottom: 20px;'><span style='width: 15%;display: inline-block;'>Approved By</span><span style='font-weight: bold;font-size: 12px;'>Dr. " & oDsIP.Rows(0).Item("ApprovedDrName").ToString & "</span>")

                                If Not IsDBNull(oDsIP.Rows(0).Item("ApprovedDrqual")) Then

                                    If objOldHsB.DrQualificationNewline = "Y" Then
                                        strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSApprovedDes'>" & oDsIP.Rows(0).Item("ApprovedDrqual") & "</span>")
                                    Else
                                        strDSPrepared.AppendLine("<span style='font-weight: bold;font-size: 12px;' class='DSApprovedDes'>, " & oDsIP.Rows(0).Item("ApprovedDrqual") & "</span>")
                                    End If
                                End If
                                If dtdoctype.Rows.Count > 0 AndAlso Not IsDBNull(dtdoctype.Rows(0).Item("DTC_DESC")) Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%;'  class='DS3'>" & dtdoctype.Rows(0).Item("DTC_DESC").ToString & "</span>")

                                End If


                                If Not IsDBNull(oDsIP.Rows(0).Item("Approvedregno")) Then
                                    strDSPrepared.AppendLine("<br/><span style='font-weight: bold;font-size: 12px;margin-left: 15%' class='DSPreparedDes ApprovedRegNo'>Reg.No :" & oDsIP.Rows(0).Item("Approvedregno") & "</span>")

                                End If
                                strDSPrepared.AppendLine("</div>")
                            End If
                        End If

                        strDSPrepared.AppendLine("</div>")
                    End If

                End If
                If OldDischformats Or NewDischformats Then

                    strHtmlTemplate = strHtmlTemplate.Replace("[HospName]", strHospName)
                    strHtmlTemplate = strHtmlTemplate.Replace("[HospAdr1]", strHospadr1)

                    strHtmlTemplate = strHtmlTemplate.Replace("[HospAdr2]", strHospadr2)
                    strHtmlTemplate = strHtmlTemplate.Replace("[HospAdr3]", strHospadr3)
                    strHtmlTemplate = strHtmlTemplate.Replace("[HospAdr4]", strHospadr4)
                    strHtmlTemplate = strHtmlTemplate.Replace("[HospPhone]", strHospadrPh)
                    strHtmlTemplate = strHtmlTemplate.Replace("[HospEmail]", strHospadrMl)

                    strHtmlTemplate = strHtmlTemplate.Replace("[RptHeader]", strReportHeader)
                    strHtmlTemplate = strHtmlTemplate.Replace("[DepartmentName]", strDepartment)
                    Dim strPatInfo As String
                    strPatInfo = PateintDetails("N")
                    If strPatInfo <> "" Then
                        Dim strArr As String() = Split(strPatInfo, "~")
                        strHtmlTemplate = strHtmlTemplate.Replace("[PatID]", HttpUtility.HtmlEncode(strPt_No.ToString()))
                        strHtmlTemplate = strHtmlTemplate.Replace("[PatGenAge]", strArr(0))
                        strHtmlTemplate = strHtmlTemplate.Replace("[PatName]", strArr(1))
                        strHtmlTemplate = strHtmlTemplate.Replace("[PatPhone]", strArr(2))
                        strHtmlTemplate = strHtmlTemplate.Replace("[PatAddr1]", strArr(3))
                        strHtmlTemplate = strHtmlTemplate.Replace("[AdmDate]", strArr(4))
                        strHtmlTemplate = strHtmlTemplate.Replace("[PatAddr2]", strArr(5))
                        If MortalityReport = True Then
                            strHtmlTemplate = strHtmlTemplate.Replace("[CaptionDisDate]", "Death Date")
                            If Request.Item("DateOnly") = "Y" Then
                                strHtmlTemplate = strHtmlTemplate.Replace("[DisDate]", objGenFun.GetDateString(oDsIP.Rows(0).Item("DEATHREGDATE"), "dd/MM/yyyy"))
                            Else
                                strHtmlTemplate = strHtmlTemplate.Replace("[DisDate]", objGenFun.GetDateString(oDsIP.Rows(0).Item("DEATHREGDATE"), "dd/MM/yyyy hh:mm:ss tt"))
                            End If

                        Else
                            strHtmlTemplate = strHtmlTemplate.Replace("[CaptionDisDate]", "Date of Discharge")
                            strHtmlTemplate = strHtmlTemplate.Replace("[DisDate]", strArr(6))
                        End If

                        strHtmlTemplate = strHtmlTemplate.Replace("[Patmob]", strArr(7))
                        strHtmlTemplate = strHtmlTemplate.Replace("[WardBed]", strArr(8))
                        strHtmlTemplate = strHtmlTemplate.Replace("[Consultant]", strArr(9))
                        strHtmlTemplate = strHtmlTemplate.Replace("[IpNo]", HttpUtility.HtmlEncode(strIpNo))
                        strHtmlTemplate = strHtmlTemplate.Replace("[SurgDate]", strArr(10))
                        strHtmlTemplate = strHtmlTemplate.Replace("[ConsultantQual]", strArr(11))
                    End If
                    strHtmlTemplate = strHtmlTemplate.Replace("[MConsultantDoctor]", "Dr. ")

                    strHtmlTemplate = strHtmlTemplate.Replace("[RDate]", objGenFun.GetDateString(Date.Now, "dd/MM/yyyy"))

                    strHtmlTemplate = strHtmlTemplate.Replace("[Place]", strHospadr2)
                    strHtmlTemplate = strHtmlTemplate.Replace("[DisDetails]", strDepartmentDischarge.ToString())
                    strHtmlTemplate = strHtmlTemplate.Replace("[DisApproval]", strDSPrepared.ToString())

                    strHtmlTemplate = strHtmlTemplate.Replace("[DivDocPanel]", strDoctorHTML.ToString())

                    If objDrSettings.DirectOPDNumber <> "" Then
                        strHtmlTemplate = strHtmlTemplate.Replace("[OPDNumber]", objDrSettings.DirectOPDNumber)
                    Else
                        strHtmlTemplate = strHtmlTemplate.Replace("[OPDNumber]", "")
                    End If

                    If Not IsDBNull(oDsIP.Rows(0).Item("APRVD_DATE")) Then
                        strHtmlTemplate = strHtmlTemplate.Replace("[ApprovedDate]", objGenFun.GetDateString(oDsIP.Rows(0).Item("APRVD_DATE"), "dd/MM/yyyy hh:mm:ss tt"))
                    Else
                        strHtmlTemplate = strHtmlTemplate.Replace("[ApprovedDate]", "")

                    End If
                    Dim prntcnt As Integer
                    prntcnt = objDS.GetdischargePrintCount(strDsSlNo)
                    If prntcnt > 1 Then
                        If Not OriginalDisSummaryPrint Then
                            strHtmlTemplate = strHtmlTemplate.Replace("[DuplicatePrint]", "(Duplicate)")
                        Else
                            strHtmlTemplate = strHtmlTemplate.Replace("[DuplicatePrint]", "")
                        End If
                    Else
                        strHtmlTemplate = strHtmlTemplate.Replace("[DuplicatePrint]", "")
                    End If
                    DivDischarge.InnerHtml = strHtmlTemplate
                    RunScript("$('.DashContent').hide();", True)


                    If objDrSettings.EnableTextSelection = True Then

                        objGenFun.RunScript(Me, "AddSelectClass();", True)

                        hdnDocSelEnable.Value = "Y"
                    Else

                        hdnDocSelEnable.Value = "N"
                    End If
                    If Request.Item("Pdfprint") = "Y" Then

                        If objDS.UpdatedischargePrintCopy(strDsSlNo, prntcnt) = True Then
                        End If
                        Dim objPdfGenerator As New PDFGenerator
                        objPdfGenerator.SourceHtmlString = strHtmlTemplate

                        Dim FileName As String = "DischargeSummary.pdf"
                        objPdfGenerator.GenerateAndDownloadPdf(FileName, False, False)
                        Dim errorstr As String = objPdfGenerator.ErrorString
                        If errorstr.Trim.Length > 0 Then
                            Dim fs As FileStream = Nothing
                            Dim FilePath As String = Server.MapPath("../Errorlog/") & "DIS_" & Date.Now.ToString("ddMMyyyyHHmmss") & ".html"
                            If Not File.Exists(FilePath) Then
                                fs = File.Create(FilePath)
                            End If
                            Dim sw As New StreamWriter(fs)
                            sw.Write(DivDischarge.InnerHtml)
                            sw.Close()
                            fs.Dispose()
                            Throw New Exception(errorstr)
                        End If
                    End If
                    Exit Sub
                Else


                    If Not IsDBNull(Request.Item("MLC")) Then
                        If Request.Item("MLC") = "Y" Then

                            Dim dtfooter As DataTable
                            dtfooter = objDS.Loadfooter(strDoCode)
                            If dtfooter.Rows.Count > 0 Then
                                strDSPrepared.AppendLine("<div id='Divsignature1' style='margin-top: 12px;margin-bottom: -15px;height:40px;text-align: center;font-weight: bold;display: inline-block;width:100%;border-top: 1px solid rgb(14, 152, 218);'>")
                                If Not IsDBNull(dtfooter.Rows(0).Item("ADMITTED")) Then
                                    If strUtc_desc <> "" Then
                                        strDSPrepared.AppendLine("<table style='width:100%'><tr><td style='width:15%;text-align: start;'>Treating Unit</td><td>:</td><td style='width:30%;text-align: start;'> " & strUtc_desc.Replace("- ", "") & "</td>")
                                    Else

                                        strDSPrepared.AppendLine("<table style='width:100%'><tr><td style='width:15%;text-align: start;'>Treating Doctor</td><td>:</td><td style='width:30%;text-align: start;'> " & dtfooter.Rows(0).Item("ADMITTED") & "</td>")
                                    End If
                                End If
                                If Not IsDBNull(dtfooter.Rows(0).Item("HEAD")) Then
                                    strDSPrepared.AppendLine("<td style='width:15%;'></td><td style='width:10%;'>Unit Chief </td><td>:</td><td style='width:30%;text-align: start;'>" & dtfooter.Rows(0).Item("HEAD") & "</td></tr>")
                                End If
                                strDSPrepared.AppendLine("<tr><td colspan='7'></td></tr><tr><td style='text-align: start;'>Signature</td><td>:</td><td></td>")
                                strDSPrepared.AppendLine("<td></td><td>Signature</td><td>:</td></tr> </table>")
                                strDSPrepared.AppendLine("</div>")
                            End If
                        End If
                        If Request.Item("MLC") = "Y" Then
                            dtEmergencyContact = objDisch.GetEmergencyDepartmentContactNo(strDoCode)
                            If dtEmergencyContact.Rows.Count > 0 Then
                                If Not IsDBNull(dtEmergencyContact.Rows(0).Item("EMERGENCY")) Then
                                    strDSPrepared.AppendLine("<div id='DivDSFooter' style='margin-top: 46px;margin-bottom: 20px;height:50px;text-align: center;font-weight: bold;display: inline-block;width:100%;border-top: 1px solid rgb(14, 152, 218);'>")
                                    strDSPrepared.AppendLine("<span style='display: inline-block;margin-top: 10px;'>In case of emergency please contact to : " & dtEmergencyContact.Rows(0).Item("EMERGENCY") & "</span>")
                                    If Not IsDBNull(dtEmergencyContact.Rows(0).Item("DEPARTMENTPHONE")) Then
                                        strDSPrepared.AppendLine("<span style='display: inline-block;margin-top: 10px;'> , Department phone : " & dtEmergencyContact.Rows(0).Item("DEPARTMENTPHONE") & "</span>")
                                    End If
                                    strDSPrepared.AppendLine("</div>")
                                End If
                            End If
                        ElseIf strEntryMode = "N" Then
                            dtEmergencyContact = objDisch.GetEmergencyContactNo()

                            If dtEmergencyContact.Rows.Count > 0 Then

                                If Not IsDBNull(dtEmergencyContact.Rows(0).Item("cpc_dsfootertext")) Then
                                    strDSPrepared.AppendLine("<div id='DivDSFooter' style='margin-top: 46px;margin-bottom: 20px;height:50px;text-align: center;font-weight: bold;display: inline-block;width:100%;border-top: 1px solid rgb(14, 152, 218);'>")

                                    strDSPrepared.AppendLine("<span style='margin-top: 10px;white-space: pre-wrap;'> " & dtEmergencyContact.Rows(0).Item("cpc_dsfootertext") & "</span>")
                                    strDSPrepared.AppendLine("</div>")
                                    strDSPrepared.AppendLine("<label  id='lblFoothide' >Hide Footer</label>")
                                End If
                            End If
                        Else
                            dtEmergencyContact = objDisch.GetEmergencyContactNo()

                            If dtEmergencyContact.Rows.Count > 0 Then
                                If Not IsDBNull(dtEmergencyContact.Rows(0).Item("EMERGENCY_PHNO")) Then
                                    strDSPrepared.AppendLine("<div id='DivDSFooter' style='margin-top: 46px;margin-bottom: 20px;height:50px;text-align: center;font-weight: bold;display: inline-block;width:100%;border-top: 1px solid rgb(14, 152, 218);'>")
                                    strDSPrepared.AppendLine("<span style='display: inline-block;margin-top: 10px;'>For Emergency Please Contact : " & dtEmergencyContact.Rows(0).Item("EMERGENCY_PHNO") & "</span>")
                                    strDSPrepared.AppendLine("</div>")
                                End If
                            End If
                        End If
                    End If

                End If

                strDepartmentDischarge.AppendLine("</div>")

                DivDischarge.InnerHtml = strDepartmentDischarge.ToString()
                DivApproved.InnerHtml = strDSPrepared.ToString()
                If objDrSettings.EnableTextSelection = True Then

                    objGenFun.RunScript(Me, "AddSelectClass();", True)

                    hdnDocSelEnable.Value = "Y"
                Else

                    hdnDocSelEnable.Value = "N"
                End If

                Dim objHospSettB As New HospitalSettingsDto
                Dim objdb As New DischargeSummaryBLL
                Dim objpatB As New PatientFileBLL
                Dim struri As String
                Dim strHtmpath As String = ""
                Dim strImageList As New Text.StringBuilder
                Dim webserverpath As String
                Dim dtFilePath As DataTable

                '' Load Images 

                objHospSettB = objSetBLL.GetHospitalSettings()
                webserverpath = ConfigurationManager.AppSettings("PatientFileFolder")
                If IsNothing(webserverpath) Then
                    webserverpath = "DischargeSummaryFiles/"
                Else
                    If String.IsNullOrEmpty(webserverpath) Then
                        webserverpath = ""
                    Else
                        webserverpath = webserverpath + "/"
                    End If
                End If
                struri = webserverpath + strPt_No & "/"
                strHtmpath = strPt_No + "/"
                oDsIP = objdb.Loadfile(strPt_No, hdnDsslno.Value)
                dtFilePath = objpatB.GetScannedFilePath(strPt_No)
                If dtFilePath.Rows.Count > 0 Then
                    If Not IsDBNull(dtFilePath.Rows(0).Item("SFC_HTTPPATH")) Then
                        objHospSettB.WebImagePath = IIf(IsDBNull(dtFilePath.Rows(0).Item("SFC_HTTPPATH")), "", dtFilePath.Rows(0).Item("SFC_HTTPPATH"))
                    End If
                End If

                For Each row As DataRow In oDsIP.Rows
                    If row("FileType") = "Image" Then

                        strImageList.AppendLine("<img src='" + objHospSettB.WebImagePath + "/" + HttpUtility.HtmlEncode(struri) + "/" & row("FTPFILENAME") & "' alt='' /> <br/>")

                    End If
                Next
                DivDsImages.InnerHtml = strImageList.ToString()
                ' Load Images End 
            Else
                If Request.Item("CallFrom") = "WEDISCH" Then
                    RunScript("$('#DivPageToolBar,#topbar').hide();", True)

                    RunScript("$('#divTools1').hide();$('.cssNoContent').show();", True)

                    DivDischarge.InnerHtml = "<div class='cssNoContent'>There is no previous discharge summary available.</div>"
                End If

            End If
        Catch ex As Exception
            Dim objErrLog As GenFunction
            objErrLog = New GenFunction()
            objErrLog.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

End Class
