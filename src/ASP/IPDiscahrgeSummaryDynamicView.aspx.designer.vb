Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScopeAttribute()>
    Public Class emr_ipdiscahrgesummarydynamicview_aspx
        Inherits Global.EMR_IPDiscahrgeSummaryDynamicView

        Private Shared __initialized As Boolean

        Private Shared __stringResource As Object

        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/EMR/IPDiscahrgeSummaryDynamicView.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/EMR/IPDiscahrgeSummaryDynamicView.aspx"
                dependencies(1) = "~/EMR/IPDiscahrgeSummaryDynamicView.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControl__control2() As HtmlTitle
            Dim ctrl As HtmlTitle = New HtmlTitle()
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControl__control3() As HtmlLink
            Dim ctrl As HtmlLink = New HtmlLink()
            ctrl.Href = "../CSS/StyleReport.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim ctrl As HtmlLink = New HtmlLink()
            ctrl.Href = "../CSS/EMRPatientRecord.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim ctrl As HtmlLink = New HtmlLink()
            ctrl.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim ctrl As HtmlLink = New HtmlLink()
            ctrl.Href = "../css/EMRStyle.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim ctrl As HtmlLink = New HtmlLink()
            ctrl.Href = "../CSS/jquery.datetimepicker.css"
            CType(ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlHead1() As HtmlHead
            Dim ctrl As HtmlHead = New HtmlHead("head")
            Me.Head1 = ctrl
            ctrl.ID = "Head1"
            Dim titleCtrl As HtmlTitle = Me.__BuildControl__control2()
            Dim cssLink1, cssLink2, cssLink3, cssLink4, cssLink5 As HtmlLink
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(titleCtrl)
            cssLink1 = Me.__BuildControl__control3()
            parser.AddParsedSubObject(cssLink1)
            cssLink2 = Me.__BuildControl__control4()
            parser.AddParsedSubObject(cssLink2)
            cssLink3 = Me.__BuildControl__control5()
            parser.AddParsedSubObject(cssLink3)
            cssLink4 = Me.__BuildControl__control6()
            parser.AddParsedSubObject(cssLink4)
            cssLink5 = Me.__BuildControl__control7()
            parser.AddParsedSubObject(cssLink5)
            ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__RenderHead1))
            Return ctrl
        End Function

        Private Sub __RenderHead1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 0, 266, True)
            parameterContainer.Controls(4).RenderControl(__w)
            __w.Write(vbCrLf & "    <script type=""text/javascript"" src=""../jqueryui/js/date.js""></script>" & vbCrLf & "    <script src=""../jqueryui/js/jquery.datetimepicker.js"" type=""text/javascript""></script>" & vbCrLf & "    ")
            parameterContainer.Controls(5).RenderControl(__w)
            Me.WriteUTF8ResourceString(__w, 266, 6433, True)
            __w.Write(JsString(Request("Export")))
            __w.Write("' == ""Y"") {" & vbCrLf & "                $("".aWord"").show();" & vbCrLf & "            };" & vbCrLf & "            if ('")
            __w.Write(JsString(Request("popupsummary")))
            __w.Write("' == ""Y"") {" & vbCrLf & "                $(""#divTools1"").hide();" & vbCrLf & "            };" & vbCrLf & "            $('body').on('click', '#divprintpdfformat', '', function () {" & vbCrLf & "                PrintDSpdf();" & vbCrLf & "            });" & vbCrLf & vbCrLf & "            if ($(""#hdnDigitalBill"").val() == ""Y"" && '")
            __w.Write(JsString(Request("CallFrom")))
            Me.WriteUTF8ResourceString(__w, 6699, 553, True)
            __w.Write(JsString(Request("CallFrom")))
            __w.Write("' == ""IP"") {" & vbCrLf & "                $('#divTools1').hide();" & vbCrLf & "                $('.TitleDisplay,#imgbtnclose').hide();" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(JsString(Request("Popup")))
            __w.Write("' == 'Y') {" & vbCrLf & "                $('.TitleDisplay,#imgbtnclose').hide();" & vbCrLf & "                $('#PGBorder').css({ 'margin-top': '0px' });" & vbCrLf & "                $('#topbar').css({ 'margin-top': '-115px !important' });" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(JsString(Request("FromEntry")))
            __w.Write("' == 'Y') {" & vbCrLf & "                $('#divTools1').hide();" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' == ""Y"") {" & vbCrLf & "                $(""p"").css(""margin-bottom"", ""-2px"");" & vbCrLf & "            }" & vbCrLf & "            //------------------------------By Alex ------>" & vbCrLf & vbCrLf & "            if ('")
            __w.Write(JsString(Request("CallFrom")))
            __w.Write("' == ""WEDISCH"") {" & vbCrLf & "                $(""#imgbtnclose"").hide();" & vbCrLf & "            }" & vbCrLf & "            if ('")
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' == ""Y"") {" & vbCrLf & "                if ('")
            __w.Write(JsString(Request("PageCallFrom")))
            Me.WriteUTF8ResourceString(__w, 7252, 260, True)
            __w.Write(JsString(Request("CallFrom")))
            Me.WriteUTF8ResourceString(__w, 7512, 706, True)
            __w.Write(JsString(Request("Call")))
            Me.WriteUTF8ResourceString(__w, 8218, 543, True)
            __w.Write(JsString(Request("DsSlno")))
            __w.Write("' !== """") {" & vbCrLf & "                    $('#IPDateSelDiv ul li').removeClass('MenuActive');" & vbCrLf & "                    $('#IPDateSelDiv ul li').each(function () {" & vbCrLf & "                        if ($(this).attr('data-dsslno') == '")
            __w.Write(JsString(Request("DsSlno")))
            Me.WriteUTF8ResourceString(__w, 8761, 1737, True)
            __w.Write(JsString(Request("PATFIRST")))
            __w.Write("' + ""&SidePanel="" + '")
            __w.Write(JsString(Request("SidePanel")))
            __w.Write("' + ""&NewCall="" + '")
            __w.Write(JsString(Request("NewCall")))
            __w.Write("' + ""&MLC="" + '")
            __w.Write(JsString(Request("MLC")))
            __w.Write("' + ""&ViewType="" + '")
            __w.Write(JsString(Request("ViewType")))
            __w.Write("' + ""&DispDDate="" + '")
            __w.Write(JsString(Request("DispDDate")))
            __w.Write("' + ""&Call=PREVLOAD&NewMode="" + '")
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' + ""&CallFrom=WEDISCH&Pt_No="" + '")
            __w.Write(JsString(Request("pt_no")))
            Me.WriteUTF8ResourceString(__w, 10498, 263, True)
            __w.Write(JsString(Request("DeptOnly")))
            __w.Write("' + ""&popupsummary="" + '")
            __w.Write(JsString(Request("popupsummary")))
            __w.Write("' + ""&popup="" + '")
            __w.Write(JsString(Request("popup")))
            __w.Write("' + ""&PanelType="" + '")
            __w.Write(JsString(Request("PanelType")))
            __w.Write("';" & vbCrLf & "                    window.open(RequestUrl, '_self');" & vbCrLf & vbCrLf & "                });" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            if ('")
            __w.Write(JsString(Request("OPIP")))
            Me.WriteUTF8ResourceString(__w, 10761, 480, True)
            __w.Write(JsString(Request("SidePanel")))
            Me.WriteUTF8ResourceString(__w, 11241, 647, True)
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' == ""Y"") {" & vbCrLf & vbCrLf & "                if ('")
            __w.Write(JsString(Request("PageCallFrom")))
            Me.WriteUTF8ResourceString(__w, 11888, 1726, True)
            __w.Write(JsString(Request("Pt_No")))
            __w.Write("' + ""&IpNo="" + '")
            __w.Write(JsString(Request("IpNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(JsString(Request("DoCode")))
            __w.Write("' + ""&AdmitDate="" + '")
            __w.Write(JsString(Request("AdmitDate")))
            __w.Write("' + ""&OPIP="" + '")
            __w.Write(JsString(Request("OPIP")))
            __w.Write("' + ""&Cmodule="" + '")
            __w.Write(JsString(Request("Cmodule")))
            __w.Write("' + ""&CVSLNO="" + '")
            __w.Write(JsString(Request("CvSlno")))
            __w.Write("' + ""&TRSLNo="" + '")
            __w.Write(JsString(Request("TrSlno")))
            __w.Write("' + ""&Pdfprint=Y&DsSlno="" + '")
            __w.Write(JsString(Request("DsSlno")))
            __w.Write("' + ""&CallFrom="" + '")
            __w.Write(JsString(Request("CallFrom")))
            __w.Write("';" & vbCrLf & "            url = url + ""&PATFIRST="" + '")
            __w.Write(JsString(Request("PATFIRST")))
            __w.Write("' + ""&PATFIRST="" + '")
            __w.Write(JsString(Request("PATFIRST")))
            __w.Write("' + ""&NewCall="" + '")
            __w.Write(JsString(Request("NewCall")))
            __w.Write("' + ""&MLC="" + '")
            __w.Write(JsString(Request("MLC")))
            __w.Write("' + ""&ViewType="" + '")
            __w.Write(JsString(Request("ViewType")))
            __w.Write("' + ""&DispDDate="" + '")
            __w.Write(JsString(Request("DispDDate")))
            __w.Write("' + ""&NewMode="" + '")
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' + ""&HIDEOTHERINHEAD="" + '")
            __w.Write(JsString(Request("HIDEOTHERINHEAD")))
            __w.Write("' + ""&HideSurgery="" + '")
            __w.Write(JsString(Request("HideSurgery")))
            __w.Write("' + ""&DateOnly="" + '")
            __w.Write(JsString(Request("DateOnly")))
            __w.Write("' + ""&LeftRight="" + '")
            __w.Write(JsString(Request("LeftRight")))
            __w.Write("' + ""&SingleDept="" + '")
            __w.Write(JsString(Request("SingleDept")))
            __w.Write("' + ""&HideRepeatHead="" + '")
            __w.Write(JsString(Request("HideRepeatHead")))
            __w.Write("' + ""&DeptOnly="" + '")
            __w.Write(JsString(Request("DeptOnly")))
            __w.Write("' + ""&PanelType="" + '")
            __w.Write(JsString(Request("PanelType")))
            Me.WriteUTF8ResourceString(__w, 13614, 1013, True)
            __w.Write(JsString(Request("SidePanel")))
            Me.WriteUTF8ResourceString(__w, 14627, 586, True)
            __w.Write(JsString(Request("Pt_No")))
            __w.Write("' + ""!!IpNo="" + '")
            __w.Write(JsString(Request("IpNo")))
            __w.Write("' + ""!!DoCode="" + '")
            __w.Write(JsString(Request("DoCode")))
            __w.Write("'   + ""!!CVSLNO="" + '")
            __w.Write(JsString(Request("CvSlno")))
            __w.Write("' + ""!!TRSLNo="" + '")
            __w.Write(JsString(Request("TrSlno")))
            __w.Write("' + ""!!Pdfprint=Y!!DsSlno="" + '")
            __w.Write(JsString(Request("DsSlno")))
            __w.Write("';" & vbCrLf & "            url = url + ""&NewCall="" + '")
            __w.Write(JsString(Request("NewCall")))
            __w.Write("' + ""&ViewType="" + '")
            __w.Write(JsString(Request("ViewType")))
            __w.Write("' + ""&DispDDate="" + '")
            __w.Write(JsString(Request("DispDDate")))
            __w.Write("' + ""&NewMode="" + '")
            __w.Write(JsString(Request("NewMode")))
            __w.Write("' + ""&HIDEOTHERINHEAD="" + '")
            __w.Write(JsString(Request("HIDEOTHERINHEAD")))
            __w.Write("' + ""&HideSurgery="" + '")
            __w.Write(JsString(Request("HideSurgery")))
            __w.Write("' + ""&DateOnly="" + '")
            __w.Write(JsString(Request("DateOnly")))
            __w.Write("' + ""&LeftRight="" + '")
            __w.Write(JsString(Request("LeftRight")))
            __w.Write("' + ""&SingleDept="" + '")
            __w.Write(JsString(Request("SingleDept")))
            __w.Write("' + ""&HideRepeatHead="" + '")
            __w.Write(JsString(Request("HideRepeatHead")))
            __w.Write("' + ""&DeptOnly="" + '")
            __w.Write(JsString(Request("DeptOnly")))
            __w.Write("' + ""&PanelType="" + '")
            __w.Write(JsString(Request("PanelType")))
            __w.Write("';" & vbCrLf & "            ShowDigitalBillDialog('DS', '")
            __w.Write(JsString(Request("IpNo")))
            __w.Write("', '")
            __w.Write(JsString(Request("DoCode")))
            __w.Write("', $(""#hdnEmail"").val(), $(""#hdnMobile"").val(), '")
            __w.Write(JsString(Request("Pt_No")))
            Me.WriteUTF8ResourceString(__w, 15213, 1153, True)
        End Sub

        Private Shared Function JsString(ByVal value As String) As String
            Return Global.System.Web.HttpUtility.JavaScriptStringEncode(value)
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlscriptmanager1() As ScriptManager
            Dim ctrl As ScriptManager = New ScriptManager()
            Me.scriptmanager1 = ctrl
            ctrl.ID = "scriptmanager1"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdnDsslno() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnDsslno = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnDsslno"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdndivHeight() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdndivHeight = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdndivHeight"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdnDigitalBill() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnDigitalBill = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnDigitalBill"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdnPtname() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnPtname = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnPtname"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdnMobile() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnMobile = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnMobile"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdnEmail() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnEmail = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnEmail"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlspnDate() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("span")
            Me.spnDate = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-left: 5px;" & vbCrLf & "                color: white;")
            ctrl.ID = "spnDate"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlspnDoctor() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("span")
            Me.spnDoctor = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-left: 5px; color: white;")
            ctrl.ID = "spnDoctor"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlSpnHospitalHead() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("span")
            Me.SpnHospitalHead = ctrl
            ctrl.ID = "SpnHospitalHead"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "font-size: 12px;" & vbCrLf & "                            color: #E0E0E0; font-weight: normal;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl("Hospital/Clinic:"))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlSpnHospital() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("span")
            Me.SpnHospital = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "padding-left: 5px;" & vbCrLf & "                                color: white; font-size: 12px;")
            ctrl.ID = "SpnHospital"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlIPDateSelDiv() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.IPDateSelDiv = ctrl
            ctrl.ID = "IPDateSelDiv"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlimgPdfPrint() As HtmlImage
            Dim ctrl As HtmlImage = New HtmlImage()
            Me.imgPdfPrint = ctrl
            ctrl.Src = "../Img/Icon_Print.jpg"
            ctrl.Alt = "Print"
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Print Report")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "border: none;")
            ctrl.ID = "imgPdfPrint"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlimgDigitalBill() As HtmlImage
            Dim ctrl As HtmlImage = New HtmlImage()
            Me.imgDigitalBill = ctrl
            ctrl.Src = "../Img/print.png"
            ctrl.Alt = "Print"
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Digital Bill")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "border: none;")
            ctrl.ID = "imgDigitalBill"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlimgExport() As HtmlImage
            Dim ctrl As HtmlImage = New HtmlImage()
            Me.imgExport = ctrl
            ctrl.Src = "../Img/Word16.png"
            ctrl.Alt = "Export"
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Export Report")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "border: none;")
            ctrl.ID = "imgExport"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlimgPrint() As HtmlImage
            Dim ctrl As HtmlImage = New HtmlImage()
            Me.imgPrint = ctrl
            ctrl.Src = "../Img/Icon_Print.jpg"
            ctrl.Alt = "Print"
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Print Report")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "border: none;")
            ctrl.ID = "imgPrint"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlimgbtnclose() As HtmlImage
            Dim ctrl As HtmlImage = New HtmlImage()
            Me.imgbtnclose = ctrl
            ctrl.ID = "imgbtnclose"
            ctrl.Alt = "Close"
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Close")
            ctrl.Src = "../img/Icon_Close.jpg"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "border: none;")
            CType(ctrl, IAttributeAccessor).SetAttribute("onclick", "")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlbtprint() As HtmlInputButton
            Dim ctrl As HtmlInputButton = New HtmlInputButton()
            Me.btprint = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
            ctrl.ID = "btprint"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
            ctrl.Value = "Print"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlbtnExport() As HtmlInputButton
            Dim ctrl As HtmlInputButton = New HtmlInputButton()
            Me.btnExport = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
            ctrl.ID = "btnExport"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
            ctrl.Value = "Export"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControldivTools1() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divTools1 = ctrl
            ctrl.ID = "divTools1"
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "tblReportTools")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "vertical-align: middle; right: 7px;position: fixed;")
            Dim imgPdfPrintCtrl, imgDigitalBillCtrl, imgExportCtrl, imgPrintCtrl, imgbtncloseCtrl As HtmlImage
            Dim btprintCtrl, btnExportCtrl As HtmlInputButton
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <a href=""javascript:PrintDSpdf();"" class='aPrintpdf'>" & vbCrLf & "            "))
            imgPdfPrintCtrl = Me.__BuildControlimgPdfPrint()
            parser.AddParsedSubObject(imgPdfPrintCtrl)
            parser.AddParsedSubObject(New LiteralControl("</a> " & vbCrLf & "        <a href=""javascript:PrintDigitalBill();"" class='aDigitalBill' style=""margin-top: 3px; float: right;margin-left: 3px;display:none;"">" & vbCrLf & "            "))
            imgDigitalBillCtrl = Me.__BuildControlimgDigitalBill()
            parser.AddParsedSubObject(imgDigitalBillCtrl)
            parser.AddParsedSubObject(New LiteralControl("Digital Summary</a> " & vbCrLf & "        <a href=""javascript:$('#btnExport').click();"" class='aWord' style=""margin-top: 3px; float: right;margin-left: 3px;display:none;"">" & vbCrLf & "            "))
            imgExportCtrl = Me.__BuildControlimgExport()
            parser.AddParsedSubObject(imgExportCtrl)
            parser.AddParsedSubObject(New LiteralControl("Export</a> " & vbCrLf & "        <a href=""javascript:printcount();javascript:window.print();"" class=""NormalPrint"">" & vbCrLf & "            "))
            imgPrintCtrl = Me.__BuildControlimgPrint()
            parser.AddParsedSubObject(imgPrintCtrl)
            parser.AddParsedSubObject(New LiteralControl("</a> <a href=""javascript:$('#imgbtnclose').click();"">" & vbCrLf & "                    "))
            imgbtncloseCtrl = Me.__BuildControlimgbtnclose()
            parser.AddParsedSubObject(imgbtncloseCtrl)
            parser.AddParsedSubObject(New LiteralControl("</a>" & vbCrLf & "                               " & vbCrLf & "        "))
            btprintCtrl = Me.__BuildControlbtprint()
            parser.AddParsedSubObject(btprintCtrl)
            parser.AddParsedSubObject(New LiteralControl("  " & vbCrLf & "        "))
            btnExportCtrl = Me.__BuildControlbtnExport()
            parser.AddParsedSubObject(btnExportCtrl)
            parser.AddParsedSubObject(New LiteralControl("              " & vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlDivDischarge() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.DivDischarge = ctrl
            ctrl.ID = "DivDischarge"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%; padding: 0px;margin-top: 40px;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControldivLabResults() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divLabResults = ctrl
            ctrl.ID = "divLabResults"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "margin-top: 50px;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControldivRadiologyResults() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divRadiologyResults = ctrl
            ctrl.ID = "divRadiologyResults"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlDivDsImages() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.DivDsImages = ctrl
            ctrl.ID = "DivDsImages"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 100%; padding: 0px; float: left; padding-top: 15px;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlDivApproved() As HtmlGenericControl
            Dim ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.DivApproved = ctrl
            ctrl.ID = "DivApproved"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 100%; padding: 0px; float: left; padding-top: 15px;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhdnDocSelEnable() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnDocSelEnable = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnDocSelEnable"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhidTreatmentFDate() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidTreatmentFDate = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidTreatmentFDate"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhidTreatmentTDate() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidTreatmentTDate = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidTreatmentTDate"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhidIpNo() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidIpNo = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidIpNo"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhidmhcode() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidmhcode = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidmhcode"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhidDoCode() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidDoCode = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidDoCode"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlhidDsSlNo() As HtmlInputHidden
            Dim ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hidDsSlNo = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidDsSlNo"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Function __BuildControlfrmDisSummary() As HtmlForm
            Dim ctrl As HtmlForm = New HtmlForm()
            Me.frmDisSummary = ctrl
            ctrl.ID = "frmDisSummary"
            Dim scriptmanager1Ctrl As ScriptManager
            Dim spnHospitalHeadCtrl, spnHospitalCtrl, ipDateSelDivCtrl, divTools1Ctrl, divDischargeCtrl, divLabResultsCtrl, divRadiologyResultsCtrl, divDsImagesCtrl, divApprovedCtrl As HtmlGenericControl
            Dim hdnDocSelEnableCtrl, hdnDsslnoCtrl, hidTreatmentFDateCtrl, hidTreatmentTDateCtrl, hidIpNoCtrl, hidmhcodeCtrl, hidDoCodeCtrl, hidDsSlNoCtrl, hdndivHeightCtrl, hdnDigitalBillCtrl, hdnPtnameCtrl, hdnMobileCtrl, hdnEmailCtrl As HtmlInputHidden
            Dim spnDateCtrl, spnDoctorCtrl As HtmlGenericControl
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            scriptmanager1Ctrl = Me.__BuildControlscriptmanager1()
            parser.AddParsedSubObject(scriptmanager1Ctrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(16366, 271, True))
            hdnDsslnoCtrl = Me.__BuildControlhdnDsslno()
            parser.AddParsedSubObject(hdnDsslnoCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hdndivHeightCtrl = Me.__BuildControlhdndivHeight()
            parser.AddParsedSubObject(hdndivHeightCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hdnDigitalBillCtrl = Me.__BuildControlhdnDigitalBill()
            parser.AddParsedSubObject(hdnDigitalBillCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hdnPtnameCtrl = Me.__BuildControlhdnPtname()
            parser.AddParsedSubObject(hdnPtnameCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hdnMobileCtrl = Me.__BuildControlhdnMobile()
            parser.AddParsedSubObject(hdnMobileCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hdnEmailCtrl = Me.__BuildControlhdnEmail()
            parser.AddParsedSubObject(hdnEmailCtrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(16637, 332, True))
            spnDateCtrl = Me.__BuildControlspnDate()
            parser.AddParsedSubObject(spnDateCtrl)
            parser.AddParsedSubObject(New LiteralControl(" <span id=""spnDocCaption"" style=""color: #E0E0E0;" & vbCrLf & "                    font-weight: normal;"">Doctor :</span>"))
            spnDoctorCtrl = Me.__BuildControlspnDoctor()
            parser.AddParsedSubObject(spnDoctorCtrl)
            parser.AddParsedSubObject(New LiteralControl(" "))
            spnHospitalHeadCtrl = Me.__BuildControlSpnHospitalHead()
            parser.AddParsedSubObject(spnHospitalHeadCtrl)
            spnHospitalCtrl = Me.__BuildControlSpnHospital()
            parser.AddParsedSubObject(spnHospitalCtrl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(16969, 853, True))
            ipDateSelDivCtrl = Me.__BuildControlIPDateSelDiv()
            parser.AddParsedSubObject(ipDateSelDivCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "    </div>" & vbCrLf & "    "))
            divTools1Ctrl = Me.__BuildControldivTools1()
            parser.AddParsedSubObject(divTools1Ctrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class=""Clear""></div>" & vbCrLf & "    " & vbCrLf & "    "))
            divDischargeCtrl = Me.__BuildControlDivDischarge()
            parser.AddParsedSubObject(divDischargeCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class=""DashContent"" style=""margin-bottom: 0px; overflow: visible;"">" & vbCrLf & "      " & vbCrLf & "        "))
            divLabResultsCtrl = Me.__BuildControldivLabResults()
            parser.AddParsedSubObject(divLabResultsCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            divRadiologyResultsCtrl = Me.__BuildControldivRadiologyResults()
            parser.AddParsedSubObject(divRadiologyResultsCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
            divDsImagesCtrl = Me.__BuildControlDivDsImages()
            parser.AddParsedSubObject(divDsImagesCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            divApprovedCtrl = Me.__BuildControlDivApproved()
            parser.AddParsedSubObject(divApprovedCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hdnDocSelEnableCtrl = Me.__BuildControlhdnDocSelEnable()
            parser.AddParsedSubObject(hdnDocSelEnableCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hidTreatmentFDateCtrl = Me.__BuildControlhidTreatmentFDate()
            parser.AddParsedSubObject(hidTreatmentFDateCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hidTreatmentTDateCtrl = Me.__BuildControlhidTreatmentTDate()
            parser.AddParsedSubObject(hidTreatmentTDateCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hidIpNoCtrl = Me.__BuildControlhidIpNo()
            parser.AddParsedSubObject(hidIpNoCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hidmhcodeCtrl = Me.__BuildControlhidmhcode()
            parser.AddParsedSubObject(hidmhcodeCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hidDoCodeCtrl = Me.__BuildControlhidDoCode()
            parser.AddParsedSubObject(hidDoCodeCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            hidDsSlNoCtrl = Me.__BuildControlhidDsSlNo()
            parser.AddParsedSubObject(hidDsSlNoCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""divpdf""></div>" & vbCrLf & "    "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_ipdiscahrgesummarydynamicview_aspx)
            Me.InitializeCulture()
            Dim headCtrl As HtmlHead
            Dim formCtrl As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            headCtrl = Me.__BuildControlHead1()
            parser.AddParsedSubObject(headCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            formCtrl = Me.__BuildControlfrmDisSummary()
            parser.AddParsedSubObject(formCtrl)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 475031877
        End Function

        <System.Diagnostics.DebuggerNonUserCodeAttribute()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
