#Region "Imports"
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Globalization
Imports System.Data
Imports System.Drawing
Imports System.IO
#End Region
Partial Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page
    Protected WithEvents hdnPtname As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMobile As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnEmail As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents spnDate As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents spnDoctor As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents SpnHospitalHead As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents SpnHospital As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents IPDateSelDiv As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents DivDischarge As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' hidIpNo, hidDoCode and hidDsSlNo hold the IP number, doctor code and summary serial number
    ''' of the first discharge row. PateintDetails reads hidIpNo and hidDoCode when CallFrom is
    ''' WEDISCH and Call is not PREVLOAD, so in that mode LoadPreviousDischarges must run first.
    ''' </summary>
    Protected WithEvents hidIpNo As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidDoCode As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidDsSlNo As System.Web.UI.HtmlControls.HtmlInputHidden


    ''' <summary>
    ''' Lists every previous discharge for the requested Pt_No and DoCode as list items and writes
    ''' the markup into IPDateSelDiv. Each item carries data-* attributes (IP number, doctor code,
    ''' admission date, discharge date, summary serial) for client script to read. Unless Call is
    ''' PREVLOAD, it also fills the header spans and hidden fields. Exceptions are logged and
    ''' swallowed, so a failure before the final assignment leaves IPDateSelDiv unchanged.
    ''' </summary>
    Private Sub LoadPreviousDischarges()
        Dim sHTML As String = ""
        Dim dtPrevDis As New DataTable()
        Dim obj_GenFun As New GenFunction
        Dim obj_DischargeSum As New DischargeSummaryBLL
        Dim _DataAttrs As String = ""
        Dim count As Integer = 0
        Try
            dtPrevDis = obj_DischargeSum.GetPreviousDischarges(Request("Pt_No"), Request("DoCode"))

            sHTML += "<ul id='tblPrevDisch' style='padding-left: 0px; margin-top: 0px;'>"
            ' row has no declared type, so it is Object and row("IP_NO") is resolved late-bound.
            For Each row In dtPrevDis.Rows
                _DataAttrs = ""
                ' Database nulls become empty strings, and the values are attribute-encoded
                ' because they sit inside double-quoted attributes. A DBNull IP_NO gives
                ' data-ipno="".
                _DataAttrs = _DataAttrs & " data-ipno=""" & System.Web.HttpUtility.HtmlAttributeEncode(Convert.ToString(IIf(IsDBNull(row("IP_NO")), "", row("IP_NO")))) & """"
                _DataAttrs = _DataAttrs & " data-docode=""" & System.Web.HttpUtility.HtmlAttributeEncode(Convert.ToString(IIf(IsDBNull(row("do_code")), "", row("do_code")))) & """"
                ' Dates use the invariant culture with a fixed pattern, so 5 March 2024 always
                ' renders as 05/03/2024, whatever the server culture.
                _DataAttrs += " data-admdate=""" & CDate(row("AdmitDate")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & """"
                ' A null actual discharge date yields an empty data-disdate rather than a
                ' formatted date.
                _DataAttrs = _DataAttrs & " data-disdate=""" & If(IsDBNull(row("DiscActualDate")), "", CDate(row("DiscActualDate")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & """"
                _DataAttrs = _DataAttrs & " data-dsslno=""" & System.Web.HttpUtility.HtmlAttributeEncode(Convert.ToString(IIf(IsDBNull(row("DS_SLNO")), "", row("DS_SLNO")))) & """"

                ' The header and hidden fields are taken from Rows(0), not from the current row,
                ' so they always describe the first discharge returned. Every iteration reassigns
                ' the same values.
                If Request("Call") <> "PREVLOAD" Then
                    If Not IsDBNull(dtPrevDis.Rows(0)("IP_NO")) Then
                        hidIpNo.Value = dtPrevDis.Rows(0)("IP_NO").ToString
                    End If

                    If Not IsDBNull(dtPrevDis.Rows(0)("DS_SLNO")) Then
                        hidDsSlNo.Value = dtPrevDis.Rows(0)("DS_SLNO").ToString
                    End If

                    If Not IsDBNull(dtPrevDis.Rows(0)("do_code")) Then
                        hidDoCode.Value = dtPrevDis.Rows(0)("do_code").ToString
                    End If

                    spnDoctor.InnerText = "Dr. " & dtPrevDis.Rows(0)("DOC_NAME")
                    ' The actual discharge date is preferred, with the planned DischargeDate as
                    ' fallback. If both are null, spnDate keeps whatever text it already had.
                    If Not IsDBNull(dtPrevDis.Rows(0)("DiscActualDate")) Then
                        spnDate.InnerText = obj_GenFun.GetDateString(CDate(dtPrevDis.Rows(0)("DiscActualDate")), "dd/MM/yyyy")
                    ElseIf Not IsDBNull(dtPrevDis.Rows(0)("DischargeDate")) Then
                        spnDate.InnerText = obj_GenFun.GetDateString(CDate(dtPrevDis.Rows(0)("DischargeDate")), "dd/MM/yyyy")
                    End If
                    ' With no hospital or clinic name, the whole hospital header span is hidden
                    ' instead of showing an empty label.
                    If Not IsDBNull(dtPrevDis.Rows(0)("MHC_DESC")) Then
                        SpnHospital.InnerText = dtPrevDis.Rows(0)("MHC_DESC")
                    Else
                        SpnHospitalHead.Visible = False
                    End If


                End If

                ' Only the first item (count 0) gets MenuActive, so the selected entry matches the
                ' first-row values written into the header above.
                If count = 0 Then
                    sHTML += " <li class='MenuActive' " & _DataAttrs & "  style='height: 40px;'>"
                Else
                    sHTML += " <li " & _DataAttrs & "  style='height: 40px;'>"
                End If
                ' The date column is emitted only when an actual discharge date exists. Otherwise
                ' the doctor block becomes the leftmost floated element.
                If Not IsDBNull(row("DiscActualDate")) Then
                    sHTML += "<div style='float: left; padding: 9px;box-sizing: border-box;width: 100px;'>"
                    sHTML += "<span class='DClass'>" & CDate(row("DiscActualDate")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</span> "
                    sHTML += "</div>"
                End If
                sHTML += "<div style='float: left;float: left;  margin-left: 5px; border-left: 1px solid;padding: 5px;'>"
                ' The doctor name is HTML-encoded because it goes into element text. Null names
                ' give "Dr. " with nothing after it.
                sHTML = sHTML & "<span class='DDClass'>Dr. " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(row("DOC_NAME")), "", row("DOC_NAME")))) & "</span>"

                ' An empty MHClass span is still written when there is no hospital, so every item
                ' has the same structure.
                If Not IsDBNull(row("MHC_DESC")) Then
                    sHTML = sHTML & "<span class='MHClass'>Hospital/Clinic : " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(row("MHC_DESC")), "", row("MHC_DESC")))) & "</span> "
                Else
                    sHTML += "<span class='MHClass'></span> "
                End If
                sHTML += "</div></li>"
                count += 1
            Next

            sHTML += "</ul>"

            IPDateSelDiv.InnerHtml = sHTML
        Catch ex As Exception
            obj_GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Returns patient details for one admission as 12 tilde-separated fields, or only the doctor's
    ''' name when _DocnmOnly is "Y". The fields are gender/age, name, landline, address1, admit
    ''' date, address2 with address3, discharge date, mobile, ward/bed, doctor, surgery dates and
    ''' qualification. Each field is emitted even when empty, so positions stay fixed. It returns ""
    ''' when no in-patient row is found or on any exception.
    ''' </summary>
    Private Function PateintDetails(Optional ByVal _DocnmOnly As String = "N") As String
        Dim OBJ_INPAT As New InPatientBLL
        Dim DtInfo As New DataTable
        Dim dt_pinfo As New DataTable
        Dim _Name As String = ""
        Dim obj_GenFun As New GenFunction
        Dim dt_discharge As New DataTable
        Dim obj_ipdischarge As New IPDischargeBLL
        Dim SurDate As Date
        Dim StrLoc As String = ""
        Try

            ' Admission choice: in WEDISCH mode (unless PREVLOAD), hidIpNo is used whether or not
            ' IpNo is given. Otherwise an explicit IpNo is used, or failing that the first entry
            ' of the patient's admissions list.
            If Request("IpNo") Is Nothing Then
                If Request("CallFrom") = "WEDISCH" And Request("Call") <> "PREVLOAD" Then
                    DtInfo = OBJ_INPAT.GetInPatientInfo(hidIpNo.Value)
                Else
                    dt_pinfo = OBJ_INPAT.GetPatientAdmissonsList(Request("Pt_No"))
                End If

                ' dt_pinfo has rows only on the admissions-list path. On the hidIpNo path it is
                ' still the new empty table, so the DtInfo loaded there is kept.
                If dt_pinfo.Rows.Count > 0 Then
                    DtInfo = OBJ_INPAT.GetInPatientInfo(dt_pinfo.Rows(0)("IP_NO").ToString)
                End If
            Else
                If Request("CallFrom") = "WEDISCH" And Request("Call") <> "PREVLOAD" Then
                    DtInfo = OBJ_INPAT.GetInPatientInfo(hidIpNo.Value)
                Else
                    DtInfo = OBJ_INPAT.GetInPatientInfo(Request.QueryString("IpNo").ToString)
                End If
            End If

            If DtInfo.Rows.Count > 0 Then
                Dim dt As New DataTable()
                ' Only the first surgery row is used. If none exists or its date is null, SurDate
                ' stays at the default Date, which the check further down relies on.
                dt = OBJ_INPAT.GetSurgeryDate(CStr(DtInfo.Rows(0)("InPatient_ID")))
                If dt.Rows.Count > 0 Then
                    If IsDBNull(dt.Rows(0)("SurDate")) = False Then
                        SurDate = CDate(dt.Rows(0)("SurDate"))
                    End If
                End If


                ' Doctor-name-only mode returns before any other field is built and before the
                ' hidden inputs are set.
                If _DocnmOnly = "Y" Then
                    If Not IsDBNull(DtInfo.Rows(0)("DoctorName")) Then
                        _Name = DtInfo.Rows(0)("DoctorName")
                    Else
                        _Name = ""
                    End If

                    Return _Name
                End If

                If Not IsDBNull(DtInfo.Rows(0)("Sex")) And Not IsDBNull(DtInfo.Rows(0)("YearAge")) Then

                    ' Age uses the largest nonzero unit. YearAge "0" with MonthAge "4" gives
                    ' "<gender> / 4 Months". YearAge "0", MonthAge "0" and DayAge "12" gives
                    ' "<gender> / 12 Days". Both Sex and YearAge must be non-null, otherwise the
                    ' first field is empty.
                    _Name = obj_GenFun.GetGender(DtInfo.Rows(0)("Sex")) & " / " & IIf(DtInfo.Rows(0)("YearAge").ToString = "0", IIf(DtInfo.Rows(0)("MonthAge").ToString() = "0", DtInfo.Rows(0)("DayAge").ToString() & " Days", DtInfo.Rows(0)("MonthAge").ToString() & " Months"), DtInfo.Rows(0)("YearAge").ToString() & " Years")
                Else
                    _Name = ""
                End If

                If Not IsDBNull(DtInfo.Rows(0)("PatientName")) Then
                    _Name = _Name & "~" & System.Web.HttpUtility.HtmlEncode(DtInfo.Rows(0)("PatientName").ToString.ToUpper)
                Else
                    _Name = _Name & "~"
                End If

                If Not IsDBNull(DtInfo.Rows(0)("PTC_LOPHONE")) Then
                    _Name = _Name & "~" & System.Web.HttpUtility.HtmlEncode(DtInfo.Rows(0)("PTC_LOPHONE").ToString)
                Else
                    _Name = _Name & "~"
                End If

                If Not IsDBNull(DtInfo.Rows(0)("address1")) Then
                    ' ProperCase turns "12 MAIN ROAD" into "12 Main Road" before encoding.
                    _Name = _Name & "~" & System.Web.HttpUtility.HtmlEncode(StrConv(DtInfo.Rows(0)("address1"), VbStrConv.ProperCase))
                Else
                    _Name = _Name & "~"
                End If
                If Not IsDBNull(DtInfo.Rows(0)("AdmitDate")) Then

                    ' DateOnly=Y drops the time part. Otherwise the 12-hour time with seconds is
                    ' added. The same switch applies to the discharge date below.
                    If Request("DateOnly") = "Y" Then
                        _Name = _Name & "~" & obj_GenFun.GetDateString(CDate(DtInfo.Rows(0)("AdmitDate")), "dd/MM/yyyy")
                    Else
                        _Name = _Name & "~" & obj_GenFun.GetDateString(CDate(DtInfo.Rows(0)("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt")
                    End If

                Else
                    _Name = _Name & "~"
                End If
                If Not IsDBNull(DtInfo.Rows(0)("address2")) Then
                    _Name = _Name & "~" & System.Web.HttpUtility.HtmlEncode(StrConv(DtInfo.Rows(0)("address2"), VbStrConv.ProperCase)) & ""
                    If Not IsDBNull(DtInfo.Rows(0)("address3")) Then
                        ' address3 is joined onto address2 inside the same field with a comma, and
                        ' only when it is non-empty. For example, "LAKE VIEW" and "NORTH" give
                        ' "Lake View,North".
                        _Name = _Name & "" & System.Web.HttpUtility.HtmlEncode(IIf(DtInfo.Rows(0)("address3") = "", "", "," & StrConv(DtInfo.Rows(0)("address3"), VbStrConv.ProperCase)))
                    End If
                Else
                    _Name = _Name & "~"
                End If
                If Not IsDBNull(DtInfo.Rows(0)("DischargeDate")) Then
                    If Request("DateOnly") = "Y" Then
                        _Name = _Name & "~" & obj_GenFun.GetDateString(CDate(DtInfo.Rows(0)("DischargeDate")), "dd/MM/yyyy")
                    Else
                        _Name = _Name & "~" & obj_GenFun.GetDateString(CDate(DtInfo.Rows(0)("DischargeDate")), "dd/MM/yyyy hh:mm:ss tt")
                    End If
                Else
                    ' With no discharge date on the admission, the date comes from the discharge
                    ' record instead. It is used only when APPROVED is "Y"; otherwise the field is
                    ' left empty.
                    If Request("CallFrom") = "WEDISCH" And Request("Call") <> "PREVLOAD" Then
                        dt_pinfo = obj_ipdischarge.GetDischargeDate("", hidIpNo.Value, hidDoCode.Value, "", "")
                    Else
                        dt_pinfo = obj_ipdischarge.GetDischargeDate(Request("Pt_No").ToString, DtInfo.Rows(0)("IP_NO").ToString, Request.QueryString("DoCode").ToString, Request("CVslno"), Request("TrSlno"))
                    End If
                    If dt_pinfo.Rows(0)("APPROVED").ToString = "Y" Then
                        If Not dt_pinfo Is Nothing AndAlso Not IsDBNull(dt_pinfo.Rows(0)("disdate")) Then
                            If Request("DateOnly") = "Y" Then
                                _Name = _Name & "~" & obj_GenFun.GetDateString(CDate(dt_pinfo.Rows(0)("disdate")), "dd/MM/yyyy")
                            Else
                                _Name = _Name & "~" & obj_GenFun.GetDateString(CDate(dt_pinfo.Rows(0)("disdate")), "dd/MM/yyyy hh:mm:ss tt")
                            End If
                        Else
                            _Name = _Name & "~"
                        End If
                    Else
                        _Name = _Name & "~"
                    End If
                End If
                If Not IsDBNull(DtInfo.Rows(0)("PTC_MOBILE")) Then
                    _Name = _Name & "~" & System.Web.HttpUtility.HtmlEncode(DtInfo.Rows(0)("PTC_MOBILE").ToString)
                Else
                    _Name = _Name & "~"
                End If
                ' Location is NursingStation/BedNo, or whichever one exists. For example, "Ward A"
                ' and "12" give "Ward A/12".
                If Not IsDBNull(DtInfo.Rows(0)("NursingStation")) Then
                    StrLoc = DtInfo.Rows(0)("NursingStation")
                End If
                If Not IsDBNull(DtInfo.Rows(0)("BedNo")) Then

                    If StrLoc <> "" Then
                        StrLoc = StrLoc & "/" & DtInfo.Rows(0)("BedNo")
                    Else
                        StrLoc = DtInfo.Rows(0)("BedNo")
                    End If

                End If

                If StrLoc <> "" Then
                    _Name = _Name & "~" & StrLoc
                Else
                    _Name = _Name & "~"
                End If

                If Not IsDBNull(DtInfo.Rows(0)("DoctorName")) Then
                    _Name = _Name & "~" & "Dr. " & DtInfo.Rows(0)("DoctorName")
                Else
                    _Name = _Name & "~"
                End If
                Dim OTStr As String = ""
                Dim dtotdate As New DataTable()
                Dim OBJ_CLINICAL As New ClinicalSummaryBLL
                ' Consecutive rows sharing an OTNOTE_CODE are collapsed, so only the first row of
                ' each run adds its date. Codes A, A, B with dates d1, d1, d2 produce "d1, d2". A
                ' code that reappears later, after a different one, is added again.
                dtotdate = OBJ_CLINICAL.GetSurgeryDetails(Request("IPno"), Request("Pt_no"), Request("DoCode"), "", Nothing)
                If dtotdate.Rows.Count > 0 Then
                    Dim _OtNoteCode As String = ""
                    For Each drow As DataRow In dtotdate.Rows
                        If _OtNoteCode <> drow("OTNOTE_CODE").ToString Then
                            If OTStr <> "" Then
                                OTStr = OTStr & ", "
                            End If
                            If Not IsDBNull(drow("OT_DATE")) Then
                                OTStr = OTStr & obj_GenFun.GetDateString(CDate(drow("OT_DATE")), "dd/MM/yyyy")
                            End If
                        End If
                        ' The tracked code is updated even when OT_DATE is null. A null-dated
                        ' first row therefore also suppresses the dates of later rows with the
                        ' same code.
                        _OtNoteCode = drow("OTNOTE_CODE")
                    Next

                End If

                ' Comparing with Nothing means comparing with the default Date, so this is true
                ' only when a surgery date was actually read. The result is the full date-time
                ' followed by ",<OT dates>" when any exist.
                If SurDate <> Nothing Then
                    _Name = _Name & "~" & SurDate.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) & IIf(OTStr <> "", "," & OTStr, "")
                Else
                    _Name = _Name & "~" & IIf(OTStr <> "", OTStr, "")
                End If

                ' ToString turns a null qualification into an empty final field, so the field
                ' count stays at 12.
                _Name = _Name & "~" & DtInfo.Rows(0)("doc_qual").ToString

                ' The hidden email, name and mobile inputs are filled only on the full-details
                ' path, not in doctor-name-only mode.
                hdnEmail.Value = DtInfo.Rows(0)("PTC_EMAIL").ToString
                hdnPtname.Value = DtInfo.Rows(0)("PatientName").ToString
                hdnMobile.Value = DtInfo.Rows(0)("PTC_MOBILE").ToString


            End If

            Return _Name

        Catch ex As Exception
            obj_GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Converts the rendered DivDischarge markup to a PDF and sends it for download as
    ''' DischargeSummary.pdf. If the generator reports error text, the markup is saved to a
    ''' timestamped HTML file under ../Errorlog for inspection. An exception is then raised so the
    ''' local catch logs the message; nothing is shown to the user.
    ''' </summary>
    Protected Sub btprint_ServerClick(sender As Object, e As EventArgs) Handles btprint.ServerClick

        Try
            Dim generator As New Cylaza.Sysatro.PdfGenerator.PDFGenerator()
            generator.SourceHtmlString = DivDischarge.InnerHtml

            'Specifiy PDF file name, you can use session or some id to keep the name unique
            Dim PDFFileName As String = "DischargeSummary.pdf"
            ' Call the PDF generator and specify the file name along with open option
            generator.GenerateAndDownloadPdf(PDFFileName, False, False)
            Dim ErrorMessage As String = generator.ErrorString

            If ErrorMessage.Trim.Length > 0 Then
                Dim _fs As FileStream = Nothing
                ' The name is timestamped to the second, for example DIS_05032024143015.html, so
                ' two failures within the same second map to the same path.
                Dim sPath = Server.MapPath("../Errorlog/") & "DIS_" & DateTime.Now.ToString("ddMMyyyyHHmmss") & ".html"
                If (Not File.Exists(sPath)) Then
                    _fs = File.Create(sPath)
                End If
                Dim writer As StreamWriter = New StreamWriter(_fs)
                writer.Write(DivDischarge.InnerHtml)
                writer.Close()
                _fs.Dispose()
                ' This throw goes only to the catch below, which turns the generator's error text
                ' into a log entry.
                Throw New Exception(ErrorMessage)
            End If
        Catch ex As Exception
            Dim obj_genFun As New GenFunction
            obj_genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try

    End Sub

End Class
