' Produces the downloadable and printable parts of an inpatient discharge summary page. It exports
' the rendered discharge section as a Word-typed download, builds an HTML doctor panel grouped by
' specialty into a StringBuilder the caller supplies, checks whether a byte array holds a loadable
' image, and offers a page method that records a print of a summary. The export path starts at the
' btnExport server click, which calls ExportToWord; the DocDownload query value picks the route.
' LoadDepartmentPanel first rewrites each doctor row's leftright column from query flags and then
' reads that column to split each specialty into a left and a right block, so the assignment has
' to run before the rendering loop. Errors in the export and panel code are logged through
' GenFunction and not rethrown.
#Region "Namespace"
Imports System.IO
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.Services
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Web.UI.WebControls.WebControl
Imports Cylaza.Sysatro.PdfGenerator
#End Region

Partial Public Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True only when System.Drawing can decode the bytes as an image, and disposes the
    ''' decoded image at once because only the attempt matters. A Nothing array makes the
    ''' MemoryStream constructor throw ArgumentNullException, which derives from ArgumentException,
    ''' so it is also logged and gives False. Other exception types are not caught here and reach
    ''' the caller.
    ''' </summary>
    Public Shared Function IsValidImage(ByVal bytes As Byte()) As Boolean
        Dim ocommon As New GenFunction
        Try
            Using ms As New System.IO.MemoryStream(bytes)
                Image.FromStream(ms).Dispose()
            End Using
        Catch ex As ArgumentException
            ocommon.AddToLogFile("Method Name : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception Name: " & ex.Message & " Exception Source : " & ex.Source, Nothing, "", "")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sends the discharge section (DivDischarge) to the browser as
    ''' DischargeSummary_&lt;Pt_No&gt;.doc. With DocDownload=Y, the section's inner HTML goes to
    ''' PDFGenerator, which produces the download. Otherwise the control itself, including its own
    ''' tag, is rendered to HTML and written to the response under the Word MIME type.
    ''' </summary>
    Public Sub ExportToWord()
        Try
            If Request("DocDownload") = "Y" Then
                Dim DocFileName As String
                Dim dischargeSummaryPdf As New PDFGenerator()
                dischargeSummaryPdf.SourceHtmlString = Me.DivDischarge.InnerHtml
                DocFileName = "DischargeSummary_" & Request("Pt_No") & ".doc"
                dischargeSummaryPdf.GenerateAndDownloadPdf(DocFileName, True, False)

            Else
                Dim fileName As String = "DischargeSummary_" & Request("Pt_No") & ".doc"
                Dim stringWrite As New System.IO.StringWriter()
                Dim htmlWrite As New HtmlTextWriter(stringWrite)
                ' Clearing first drops any page output already buffered, so the attachment holds
                ' only the rendered section.
                Response.Clear()
                Response.Charset = ""
                ' The attachment disposition makes the browser save the body under fileName
                ' instead of showing it in the page.
                Response.AddHeader("content-disposition", "attachment; filename=" & fileName)
                Response.ContentType = "application/vnd.ms-word"

                ' RenderControl writes the div's markup into the StringWriter through htmlWrite
                ' rather than into the page, so it can be sent as the whole response body.
                Me.DivDischarge.RenderControl(htmlWrite)

                Response.Write(stringWrite.ToString())
                ' Stops page processing here, so no further page markup is appended after the
                ' rendered section.
                Response.End()
            End If
        Catch ex As Exception
            ' Failures are logged with the request URL and swallowed, so the click ends without an
            ' error page.
            Dim commonFunction As New GenFunction()
            commonFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Protected Sub btnExport_ServerClick(sender As Object, e As System.EventArgs) Handles btnExport.ServerClick
        ' ExportToWord chooses the download route from the query string, so this handler needs no
        ' arguments.
        Me.ExportToWord()
    End Sub


    ''' <summary>
    ''' Appends the doctor panel HTML to _dsPanel, grouping doctors by specialty and, within each
    ''' specialty, into a left block and a floated right block. The sPanelOrder argument is
    ''' overwritten at once, so rows are always ordered by specialty and then rank. pTableList only
    ''' decides whether anything is rendered, while pTable supplies the header text and the visible
    ''' fields whose order and styles shape each entry.
    ''' </summary>
    Public Sub LoadDepartmentPanel(ByVal pTableList As PrintTableList, ByVal pTable As PrintTable, ByVal _dtDoctors As DataTable, ByVal sPanelOrder As String, ByVal _EntryMode As String, ByRef _dsPanel As System.Text.StringBuilder, ByVal sDeptSettingsOnly As String)
        Dim sName As String = "", sSpecialization As String = "", OldSpecialization As String = "", _MainSpecialization As String = ""
        Dim Tr As DataRow
        Try
            sPanelOrder = "SPC_DESC,DOCRANK"
            ' Sets the leftright column that the rendering loop uses to choose a block. When
            ' sDeptSettingsOnly is N and neither query flag is Y, the values already in the data
            ' are kept.
            If sDeptSettingsOnly = "N" Then
                If Request("SingleDept") = "Y" Then
                    ' The / operator gives a Double, which VB converts to Long with banker's
                    ' rounding. For example, 5 rows give 2.5 → 2, so rows 1–2 go LEFT and rows 3–5
                    ' go RIGHT, while 7 rows give 3.5 → 4, so rows 1–4 go LEFT.
                    Dim colCount1 As Long = _dtDoctors.Rows.Count / 2
                    Dim cnt1 As Integer = 1
                    ' The column is made writable first, because assigning to a read-only
                    ' DataColumn throws.
                    _dtDoctors.Columns("leftright").ReadOnly = False
                    For Each Tr In _dtDoctors.Rows
                        If cnt1 <= colCount1 Then
                            Tr("leftright") = "LEFT"
                        Else
                            Tr("leftright") = "RIGHT"
                        End If
                        cnt1 = cnt1 + 1
                    Next
                End If
                ' Runs after the SingleDept split, so when both flags are Y the rank parity
                ' replaces the half split. Even DOCRANK goes LEFT and odd goes RIGHT. Val of an
                ' empty or non-numeric rank is 0, so such rows land LEFT; for example, ranks 1, 2,
                ' 3 give RIGHT, LEFT, RIGHT.
                If Request("LeftRight") = "Y" Then

                    _dtDoctors.Columns("leftright").ReadOnly = False
                    For Each Tr In _dtDoctors.Rows
                        If Val(Tr("DOCRANK") & "") Mod 2 = 0 Then
                            Tr("leftright") = "LEFT"
                        Else
                            Tr("leftright") = "RIGHT"
                        End If
                    Next
                End If
            Else
                ' Outside the N mode the only choices are rank parity (LeftRight=Y) or every
                ' doctor on the left.
                If Request("LeftRight") = "Y" Then
                    _dtDoctors.Columns("leftright").ReadOnly = False
                    For Each Tr In _dtDoctors.Rows
                        If Val(Tr("DOCRANK") & "") Mod 2 = 0 Then
                            Tr("leftright") = "LEFT"
                        Else
                            Tr("leftright") = "RIGHT"
                        End If
                    Next
                Else
                    _dtDoctors.Columns("leftright").ReadOnly = False
                    For Each Tr In _dtDoctors.Rows
                        Tr("leftright") = "LEFT"
                    Next
                End If
            End If
            Dim Fld As PrintField
            ' Nothing at all is appended when the print table list is empty.
            If pTableList.PrintTables.Count > 0 Then

                ' The placeholder is replaced across the whole builder, so any [DocPanel] text
                ' already in _dsPanel gets the same value. The header text becomes the div's
                ' content, not its style.
                _dsPanel.AppendLine("<div id='DstopPanel' style='font-weight:bold;margin-top:20px;' >[DocPanel]</div>")
                If pTable.HeaderRowStyle = "" Then
                    _dsPanel.Replace("[DocPanel]", "")
                Else
                    _dsPanel.Replace("[DocPanel]", pTable.HeaderRowStyle)
                End If
                Dim DrTr As DataRow
                Dim sLftStyle As String = ""

                ' Rows are walked sorted by specialty, and _MainSpecialization remembers the last
                ' one handled. Each run of equal specialties is therefore rendered once, and the
                ' sort makes that one run per specialty.
                For Each DrTr In _dtDoctors.Select("", "Spc_desc")

                    If _MainSpecialization <> DrTr("Spc_desc") Then

                        ' Single quotes are doubled because the value sits inside a quoted
                        ' DataTable.Select filter literal; a value such as Women's Health would
                        ' otherwise end the literal early.
                        If _dtDoctors.Select("leftright='LEFT' and spc_desc='" & Replace(DrTr("spc_desc") & "", "'", "''") & "'").Count > 0 Then

                            ' The left block's style comes from a visible LeftPanel field. If
                            ' several are visible the last one in field order wins, and the style
                            ' stays empty when there is none.
                            For Each Fld In pTable.Fields
                                If Fld.Visible Then
                                    Select Case Fld.Id
                                        Case "LeftPanel"
                                            sLftStyle = Fld.ItemStyle
                                    End Select
                                End If
                            Next
                            _dsPanel.AppendLine("<div id='divDsDrPanel' style='" & sLftStyle & "'>")
                            Dim Tr_dtDoctors As DataRow
                            ' sName holds the previous row's main doctor, so a main doctor's bold
                            ' entry is written only when the main name changes from the row
                            ' before. A row that names a separate assistant also adds that
                            ' assistant at its own place in rank order.
                            For Each Tr_dtDoctors In _dtDoctors.Select("leftright='LEFT' and spc_desc='" & Replace(DrTr("spc_desc") & "", "'", "''") & "'", sPanelOrder)
                                If sName <> Tr_dtDoctors("MainDoc_Name") Then
                                    Dim Tr1_dtDoctors As DataRow
                                    ' Among this main doctor's rows, only a row whose assistant
                                    ' name equals the main name stands for the doctor in their own
                                    ' right, and only that row produces the bold entry.
                                    For Each Tr1_dtDoctors In _dtDoctors.Select("leftright='LEFT' and spc_desc='" & Replace(DrTr("spc_desc") & "", "'", "''") & "' and MainDoc_Name='" & Replace(Tr_dtDoctors("MainDoc_Name") & "", "'", "''") & "'", sPanelOrder)

                                        sSpecialization = Tr1_dtDoctors("Spc_desc").ToString
                                        If Tr_dtDoctors("MainDoc_Name") = Tr1_dtDoctors("ASSTDOC_NAME") Then

                                            ' Entries follow the order of pTable.Fields, so the
                                            ' print template sets the order of name,
                                            ' qualification, type and line breaks. Only visible
                                            ' fields are written.
                                            For Each Fld In pTable.Fields
                                                If Fld.Visible Then
                                                    Select Case Fld.Id
                                                        Case "SpecName"
                                                            ' The specialty title is written only when it
                                                            ' differs from the last one written, so it appears
                                                            ' once per left block.
                                                            If sSpecialization <> OldSpecialization Then
                                                                _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'  ><b>" & sSpecialization & "</b></span>")
                                                            End If
                                                            OldSpecialization = sSpecialization
                                                        Case "Doctor"
                                                            _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "' ><b>Dr. " & Tr_dtDoctors("MainDoc_Name") & " </b></span>")
                                                        Case "break"
                                                            _dsPanel.AppendLine(" <br/>")
                                                        Case "Qualification"
                                                            ' _EntryMode only moves the trailing spaces inside
                                                            ' or outside the bold tag.
                                                            If _EntryMode = "N" Then
                                                                _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "' > <b>" & Tr_dtDoctors("Doc_Qual") & "  </b></span>")
                                                            Else
                                                                _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'><b>" & Tr_dtDoctors("Doc_Qual") & "</b>  </span>")
                                                            End If
                                                        Case "DocType"
                                                            _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'> <b>" & Tr1_dtDoctors("DTC_DESC") & "  </b> </span>")
                                                    End Select
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                                ' A row whose assistant differs from its main doctor lists that
                                ' assistant in plain, non-bold text, with no specialty title.
                                If Tr_dtDoctors("ASSTDOC_NAME") <> Tr_dtDoctors("MainDoc_Name") Then
                                    For Each Fld In pTable.Fields
                                        If Fld.Visible Then
                                            Select Case Fld.Id
                                                Case "Doctor"
                                                    _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'>Dr. " & Tr_dtDoctors("ASSTDOC_NAME") & " </span>")
                                                Case "break"
                                                    _dsPanel.AppendLine(" <br/>")
                                                Case "Qualification"
                                                    _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'>" & Tr_dtDoctors("Doc_Qual") & "  </span>")
                                                Case "DocType"
                                                    _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'>" & Tr_dtDoctors("DTC_DESC") & "  </span>")
                                            End Select
                                        End If
                                    Next
                                End If
                                sName = Tr_dtDoctors("MainDoc_Name")
                            Next
                            _dsPanel.AppendLine(" </div>")
                        End If

                        ' Clearing sName means the first main doctor of the right block always
                        ' gets a bold entry, even if that doctor was the last one seen on the
                        ' left.
                        sName = ""
                        Dim sRightStyleDoctor As String = ""
                        If _dtDoctors.Select("leftright='RIGHT' and spc_desc='" & Replace(DrTr("spc_desc") & "", "'", "''") & "'").Count > 0 Then
                            For Each Fld In pTable.Fields
                                If Fld.Visible Then
                                    Select Case Fld.Id
                                        Case "RightPanel"
                                            sRightStyleDoctor = Fld.ItemStyle
                                    End Select
                                End If
                            Next
                            ' float:Left is placed ahead of the template style so the right block
                            ' sits beside the left one. The Clear div written after both blocks
                            ' ends the float before the next specialty.
                            _dsPanel.AppendLine("<div id='TblDoctorRight' style='float:Left;" & sRightStyleDoctor & "' >")
                            OldSpecialization = ""
                            Dim Tr_dtDoctors As DataRow
                            For Each Tr_dtDoctors In _dtDoctors.Select("leftright='RIGHT' and spc_desc='" & Replace(DrTr("spc_desc") & "", "'", "''") & "'", sPanelOrder)
                                If sName <> Tr_dtDoctors("MainDoc_Name") Then
                                    Dim Tr1_dtDoctors As DataRow
                                    For Each Tr1_dtDoctors In _dtDoctors.Select("leftright='RIGHT' and spc_desc='" & Replace(DrTr("spc_desc") & "", "'", "''") & "' and MainDoc_Name='" & Replace(Tr_dtDoctors("MainDoc_Name") & "", "'", "''") & "'", sPanelOrder)

                                        sSpecialization = Tr1_dtDoctors("Spc_desc").ToString
                                        If Tr_dtDoctors("MainDoc_Name") = Tr1_dtDoctors("ASSTDOC_NAME") Then
                                            For Each Fld In pTable.Fields
                                                If Fld.Visible Then
                                                    Select Case Fld.Id
                                                        ' The right block never writes the specialty title,
                                                        ' because this case is empty.
                                                        Case "SpecName"
                                                        Case "Doctor"
                                                            _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & " ' ><b>Dr. " & Tr_dtDoctors("MainDoc_Name") & " </b></span>")
                                                        Case "break"
                                                            _dsPanel.AppendLine(" <br/>")
                                                        Case "Qualification"
                                                            If _EntryMode = "N" Then
                                                                _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "' > <b>" & Tr_dtDoctors("Doc_Qual") & "  </b></span>")
                                                            Else
                                                                _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'><b>" & Tr_dtDoctors("Doc_Qual") & "</b>  </span>")
                                                            End If
                                                        Case "DocType"
                                                            _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'> <b>" & Tr1_dtDoctors("DTC_DESC") & "  </b> </span>")
                                                    End Select
                                                End If
                                            Next

                                        End If

                                    Next
                                End If
                                If Tr_dtDoctors("ASSTDOC_NAME") <> Tr_dtDoctors("MainDoc_Name") Then
                                    For Each Fld In pTable.Fields
                                        If Fld.Visible Then
                                            Select Case Fld.Id
                                                Case "Doctor"
                                                    _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'>Dr. " & Tr_dtDoctors("ASSTDOC_NAME") & " </span>")
                                                Case "break"
                                                    _dsPanel.AppendLine(" <br/>")
                                                Case "Qualification"
                                                    _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'>" & Tr_dtDoctors("Doc_Qual") & "  </span>")
                                                Case "DocType"
                                                    _dsPanel.AppendLine(" <span style='" & Fld.ItemStyle & "'>" & Tr_dtDoctors("DTC_DESC") & "  </span>")
                                            End Select
                                        End If
                                    Next
                                End If
                                sName = Tr_dtDoctors("MainDoc_Name")
                            Next
                            _dsPanel.AppendLine(" </div>")
                        End If

                        ' The specialty is recorded only after both blocks are written, and this
                        ' is what makes later rows of the same specialty skip.
                        _MainSpecialization = DrTr("Spc_desc")


                        _dsPanel.AppendLine(" <div class='Clear'><br/></div>")
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure is logged and swallowed, and _dsPanel keeps whatever HTML was appended
            ' up to that point.
            Dim commonFunction As New GenFunction()
            commonFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' This returns "True" when UpdatedischargePrintCopy stores the count, and "Failed" otherwise.
    ''' </summary>
    <WebMethod()>
    Public Shared Function SavePrintcount(dsslno As String) As String
        ' Reads the stored print count for the summary and passes it unchanged to
        ' UpdatedischargePrintCopy. An exception from either call becomes "Failed" without being
        ' logged.
        Dim objDSBLL As New DischargeSummaryBLL
        Dim printCount As Integer
        Try
            printCount = objDSBLL.GetdischargePrintCount(dsslno)
            If objDSBLL.UpdatedischargePrintCopy(dsslno, printCount) Then
                Return True
            End If
            Return "Failed"
        Catch ex As Exception
            Return "Failed"
        End Try
    End Function
End Class
