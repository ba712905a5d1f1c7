Imports System.Web
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Text
Imports System.Text.RegularExpressions

Partial Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the HTML body of a discharge summary. It walks the template rows in order, and each
    ''' row whose upper-cased DTC_DESC matches a known section name appends that section to htmlstr.
    ''' Every section reads its header data from row 0 of _dt, so _dt must hold at least one row.
    ''' The section checks are separate If blocks rather than ElseIf, so one template row can emit
    ''' more than one section, for example a named section plus the DTC_NEW block at the end.
    ''' Diagnosis, clinical summary and treatment text are also copied into _SMortalityDesc, which
    ''' the caller passes ByRef.
    ''' </summary>
    Private Function LoadDSContent(ByVal _dtTemplate As DataTable, ByVal _dt As DataTable, ByVal DoCode As String, ByVal IpNo As String, ByRef _SMortalityDesc As StringBuilder, Optional ByVal NewHtmlModes As Boolean = False, Optional ByVal DeathFlag As Boolean = False, Optional pDeathTable As PrintTable = Nothing, Optional DischargeAdvicetable As PrintTable = Nothing, Optional sPrescCapital As String = "N") As StringBuilder
        ' Accumulates the whole result. It is returned both on success and from the Catch, so a
        ' failure part-way still yields every section written before the error.
        Dim htmlstr As New StringBuilder
        Dim dtdiagose As New DataTable
        Dim objDIscahrgeBLL As New IPDischargeBLL
        Dim RowCount As Integer
        Dim ReviewPeriodType As String
        Dim dtAllergies As New DataTable
        Dim dtMultiDose As New DataTable
        ' Starts False and becomes True at most once, at the SaveToHtml label, when the summary's
        ' EntryMode is "N". From then on the narrative sections read their text from dtNewNotes
        ' instead of the fixed columns of _dt.
        Dim newnotes As Boolean = False
        Dim dtNewNotes As New DataTable
        Dim dtPrescription As New DataTable
        Dim dtSurg As New DataTable
        Dim dsBLL As New DischargeSummaryBLL
        Dim ClinicalBLL As New ClinicalSummaryBLL
        Dim PrescBLL As New IPDischargeBLL
        Dim DoName As String = ""
        Dim DeathType As String = ""
        Dim ReviewDesc As String = ""
        Dim HasPrescription As Boolean = False
        Dim DietDesc As String
        Dim DietType As Integer
        Try
            ' Template row order decides section order in the output. A row whose DTC_DESC matches
            ' no section name, and whose DTC_NEW is neither "Y" nor "S", still runs the SaveToHtml
            ' check but appends nothing.
            For ij = 0 To _dtTemplate.Rows.Count - 1
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "DIAGNOSIS" Then
                    ' Diagnoses are fetched by patient number and the numeric value of Ds_slno.
                    ' Val turns a blank or non-numeric serial into 0 rather than throwing.
                    dtdiagose = objDIscahrgeBLL.LoadDischargeDiagnosis(_dt.Rows(0)("pt_no").ToString(), Val(_dt.Rows(0)("Ds_slno").ToString), "")
                    If dtdiagose.Rows.Count > 0 Then
                        ' The section heading is written only when at least one coded diagnosis
                        ' exists. The free-text-only case has its own heading in the ElseIf branch
                        ' below.
                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                        For Each dr As DataRow In dtdiagose.Rows
                            htmlstr.AppendLine("<p>")
                            ' Each coded diagnosis gets its own paragraph in the form "ICD_CODE -
                            ' ICC_DESC". Rows with odn_report equal to 1 are wrapped in bold with
                            ' a marker in front, and all other rows are plain.
                            If dr("odn_report") = 1 Then
                                htmlstr.AppendLine("<b>? ")
                                htmlstr.AppendLine(dr("ICD_CODE") & " - " & dr("ICC_DESC") & " </b></p>")
                            Else
                                htmlstr.AppendLine(dr("ICD_CODE") & " - " & dr("ICC_DESC") & " </p>")
                            End If
                        Next

                        ' Free-text diagnosis follows the coded list. The copy sent to the
                        ' mortality builder keeps raw line breaks under pre-wrap. The main copy
                        ' turns each LF into <br/> and is limited to 75% width.
                        If Not IsDBNull(_dt.Rows(0)("dsc_diagnosis")) Then

                            _SMortalityDesc.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            _SMortalityDesc.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("dsc_diagnosis").ToString & " </p>")
                            htmlstr.AppendLine("<p style='width:75%;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("dsc_diagnosis").ToString.Replace(vbLf, "<br/>") & " </p>")
                        End If
                    ElseIf Not IsDBNull(_dt.Rows(0)("dsc_diagnosis")) Then
                        ' No coded diagnoses, but free text exists. Both builders get a heading
                        ' and the text inside <pre>, so line breaks survive without conversion.
                        _SMortalityDesc.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                        _SMortalityDesc.AppendLine("<pre>" & _dt.Rows(0)("dsc_diagnosis").ToString & " </pre>")
                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                        htmlstr.AppendLine("<pre>" & _dt.Rows(0)("dsc_diagnosis").ToString & " </pre>")

                    End If
                End If

                ' Death details appear only when the caller sets DeathFlag. The first death row
                ' supplies DoName and DeathType, which the fixed layout below reuses.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "DEATH DETAILS" And DeathFlag Then
                    Dim DeathBLL As New DeathDetailsBLL
                    Dim dtDeath As New DataTable
                    Dim DeathField As PrintField

                    dtDeath = DeathBLL.GetDeathDetail(_dt.Rows(0)("pt_no").ToString(), IpNo)

                    If dtDeath.Rows.Count > 0 Then
                        DoName = dtDeath.Rows(0)("docName").ToString()
                        DeathType = dtDeath.Rows(0)("DRC_TYPE").ToString()
                        ' When a print layout with fields is supplied, output follows
                        ' pDeathTable.Fields in their order. Only visible fields are written, and
                        ' any field Id not listed in the Select Case adds nothing.
                        If Not pDeathTable Is Nothing AndAlso pDeathTable.Fields.Count > 0 Then
                            htmlstr.AppendLine("<table border='0' id='TblDeathDet'  width='100%'>")
                            For Each DeathField In pDeathTable.Fields
                                If DeathField.Visible Then
                                    Select Case DeathField.Id
                                        ' A Caption field writes a header row with the field title
                                        ' and an empty second cell.
                                        Case "Caption"
                                            htmlstr.AppendLine("<tr style='height:20px'>")
                                            htmlstr.AppendLine("<th Class='DisHead' >" & DeathField.Title & "</th>")
                                            htmlstr.AppendLine("<th ></th>")
                                            htmlstr.AppendLine("</tr>")
                                        ' Each cause row is written only when its column is not
                                        ' null. The value is prefixed with a colon, and LF becomes
                                        ' <br/> so multi-line causes keep their breaks.
                                        Case "ImmdCause"
                                            If Not IsDBNull(dtDeath.Rows(0)("DRC_TYPE")) Then
                                                htmlstr.AppendLine("<tr style='height:20px'>")
                                                htmlstr.AppendLine("<td style='" & DeathField.HeaderStyle & "'>" & DeathField.Title & "</td>")
                                                htmlstr.AppendLine("<td style='" & DeathField.ItemStyle & "'>:" & dtDeath.Rows(0)("DRC_TYPE").ToString.Replace(vbLf, "<br/>") & " </td>")
                                                htmlstr.AppendLine("</tr>")
                                            End If
                                        Case "AntecedentCause"
                                            If Not IsDBNull(dtDeath.Rows(0)("DRC_Antecedent_cause")) Then
                                                htmlstr.AppendLine("<tr style='height:20px'>")
                                                htmlstr.AppendLine("<td style='" & DeathField.HeaderStyle & "'>" & DeathField.Title & "</td>")
                                                htmlstr.AppendLine("<td style='" & DeathField.ItemStyle & "'>:" & dtDeath.Rows(0)("DRC_Antecedent_cause").ToString.Replace(vbLf, "<br/>") & " </td>")
                                                htmlstr.AppendLine("</tr>")
                                            End If
                                        Case "UnderLineCause"
                                            If Not IsDBNull(dtDeath.Rows(0)("DRC_Underlying_cause")) Then
                                                htmlstr.AppendLine("<tr style='height:20px'>")
                                                htmlstr.AppendLine("<td style='" & DeathField.HeaderStyle & "'>" & DeathField.Title & "</td>")
                                                htmlstr.AppendLine("<td style='" & DeathField.ItemStyle & "'>:" & dtDeath.Rows(0)("DRC_Underlying_cause").ToString.Replace(vbLf, "<br/>") & " </td>")
                                                htmlstr.AppendLine("</tr>")
                                            End If
                                        ' "DecBy" shows the declaring doctor's name from the
                                        ' docName column, without any line-break conversion.
                                        Case "DecBy"
                                            If Not IsDBNull(dtDeath.Rows(0)("docName")) Then
                                                htmlstr.AppendLine("<tr style='height:20px'>")
                                                htmlstr.AppendLine("<td style='" & DeathField.HeaderStyle & "'>" & DeathField.Title & "</td>")
                                                htmlstr.AppendLine("<td style='" & DeathField.ItemStyle & "'>:" & dtDeath.Rows(0)("docName").ToString & " </td>")
                                                htmlstr.AppendLine("</tr>")
                                            End If
                                    End Select
                                End If
                            Next
                            htmlstr.AppendLine("</table>")
                        Else
                            ' Fixed layout used when no death print table is given. Immediate
                            ' Cause and Declared By rows are always written, even if DeathType or
                            ' DoName is blank. Antecedent and underlying causes are written only
                            ' when not null.
                            htmlstr.AppendLine("<table border='0' id='TblDeathDet'  width='100%'>")
                            htmlstr.AppendLine("<tr style='height:20px'>")
                            htmlstr.AppendLine("<th Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</th>")
                            htmlstr.AppendLine("</tr>")
                            htmlstr.AppendLine("<tr style='height:20px'>")
                            htmlstr.AppendLine("<th Class='DisHead'>Immediate Cause</th>")
                            htmlstr.AppendLine("</tr>")
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & DeathType & " </td>")
                            htmlstr.AppendLine("</tr>")
                            If Not IsDBNull(dtDeath.Rows(0)("DRC_Antecedent_cause")) Then
                                htmlstr.AppendLine("<tr style='height:20px'>")
                                htmlstr.AppendLine("<th Class='DisHead'>Antecedent Cause</th>")
                                htmlstr.AppendLine("</tr>")
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & dtDeath.Rows(0)("DRC_Antecedent_cause").ToString() & " </td>")
                                htmlstr.AppendLine("</tr>")
                            End If

                            If Not IsDBNull(dtDeath.Rows(0)("DRC_Underlying_cause")) Then
                                htmlstr.AppendLine("<tr style='height:20px'>")
                                htmlstr.AppendLine("<th Class='DisHead'>Underlying Cause</th>")
                                htmlstr.AppendLine("</tr>")
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & dtDeath.Rows(0)("DRC_Underlying_cause").ToString() & " </td>")
                                htmlstr.AppendLine("</tr>")
                            End If


                            htmlstr.AppendLine("<tr style='height:20px'>")
                            htmlstr.AppendLine("<th Class='DisHead'>Declared By</th>")
                            htmlstr.AppendLine("</tr>")
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & DoName & " </td>")
                            htmlstr.AppendLine("</tr>")

                            htmlstr.AppendLine("</table>")

                        End If
                    End If
                End If
                ' Allergies are loaded only for a non-blank patient number. Otherwise dtAllergies
                ' stays the empty table created at the top, and the section is skipped.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "ALLERGIES" Then
                    If _dt.Rows(0)("pt_no").ToString.Trim <> "" Then
                        dtAllergies = objDIscahrgeBLL.LoadDischargeAllergies(_dt.Rows(0)("pt_no").ToString())
                    End If
                    If dtAllergies.Rows.Count > 0 Then
                        If dtAllergies.Rows.Count > 0 Then
                            htmlstr.AppendLine("<table class='TableData  TableDataHover LeftPanel' style='width:100%;'>")
                            htmlstr.AppendLine("<tr style='height:20px'>")
                            htmlstr.AppendLine("<th colspan='2' Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</th>")
                            htmlstr.AppendLine("</tr>")
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td class='TableHead'>Sl#</td>")
                            htmlstr.AppendLine("<td class='TableHead'>Medicine</td>")
                            htmlstr.AppendLine("</tr>")
                        End If
                        ' RowCount is shared by several sections and reset before each one, so
                        ' serial numbers restart at 1 per table.
                        RowCount = 0
                        For Each dr As DataRow In dtAllergies.Rows
                            RowCount = RowCount + 1
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td class='TableData'>" & RowCount & "</td>")
                            ' A null medicine description becomes an empty cell. Other values are
                            ' proper-cased, so each word starts with a capital letter.
                            htmlstr.AppendLine("<td class='TableData'> " & StrConv(IIf(IsDBNull(dr("Meddesc")) = True, "", dr("Meddesc")), VbStrConv.ProperCase, 0) & "</td>")
                            htmlstr.AppendLine("</tr>")
                        Next

                        htmlstr.AppendLine("</Table>")
                    End If
                End If
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "SURGERY DETAILS" Then
                    ' The query string flag HideSurgery=Y jumps straight to SaveToHtml. This skips
                    ' only this section, because the label sits before all the later section
                    ' checks in the same iteration.
                    If Request("HideSurgery") = "Y" Then
                        GoTo SaveToHtml
                    End If
                    ' Surgery rows are fetched only when the summary serial is positive. A zero or
                    ' non-numeric ds_slno leads to no query here.
                    If Val(_dt.Rows(0)("ds_slno").ToString) > 0 Then
                        dtSurg = objDIscahrgeBLL.LoadDischargeSurgery(Val(_dt.Rows(0)("ds_slno").ToString))
                    End If
                    RowCount = 0
                    If dtSurg.Rows.Count > 0 Then
                        If dtSurg.Rows.Count > 0 Then
                            ' The heading sits in its own one-row table, and the data rows follow
                            ' in a second table with Sl#, date and name columns.
                            htmlstr.AppendLine("<table class='TableData  LeftPanel' style='width:100%;'>")
                            htmlstr.AppendLine("<tr style='height:20px'>")
                            htmlstr.AppendLine("<th colspan='3' Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</th>")
                            htmlstr.AppendLine("</tr>")
                            htmlstr.AppendLine("</table>")

                            htmlstr.AppendLine("<table class='TableData  TableDataHover LeftPanel' style='width:100%;'>")
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td class='TableHead'>Sl#</td>")
                            htmlstr.AppendLine("<td class='TableHead'>Surgery Date</td>")
                            htmlstr.AppendLine("<td class='TableHead'>Surgery Name</td>")
                            htmlstr.AppendLine("</tr>")
                        End If
                        For Each dr As DataRow In dtSurg.Rows
                            RowCount = RowCount + 1
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td class='TableData'>" & RowCount & "</td>")
                            If Not IsDBNull(dr("SURGDATE")) Then
                                ' SURGDATE is formatted with the invariant culture as dd/MM/yyyy:
                                ' day and month padded to two digits, then a four-digit year,
                                ' whatever the server culture.
                                htmlstr.AppendLine("<td class='TableData'> " & CDate((dr("SURGDATE"))).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                            Else
                                htmlstr.AppendLine("<td class='TableData'> </td>")
                            End If
                            htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("SURGERY")) = True, "", dr("SURGERY")) & "</td>")
                            htmlstr.AppendLine("</tr>")
                        Next

                        htmlstr.AppendLine("</Table>")
                    End If
                End If
' Reached on every iteration, including by the GoTo from the surgery section. Notes are fetched
' once, the first time EntryMode is "N", so every narrative section below, even on the first
' template row, already sees the loaded notes. A null EntryMode leaves the old column-based mode
' in force.
SaveToHtml:
                If Not IsDBNull(_dt.Rows(0)("EntryMode")) AndAlso _dt.Rows(0)("EntryMode") = "N" Then
                    If Not newnotes Then
                        newnotes = True
                        ' Detail notes are fetched by IP number and summary serial, with 0 as the
                        ' third argument. Each returned row ties a description to a template row
                        ' through DTN_SLNO.
                        dtNewNotes = dsBLL.GetDisSummaryDetl(IpNo, _dt.Rows(0)("ds_slno"), 0)
                    End If
                End If
                ' Narrative sections share one pattern. In notes mode, every notes row whose
                ' DTN_SLNO equals this template row's SLNO and whose description is not null
                ' appends a heading and the body, so two matching rows give two headings.
                ' Otherwise the fixed column, here presentill, is shown when its trimmed value is
                ' not empty.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "HISTORY OF PRESENT ILLNESS" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then
                            For Each dr1 In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr1("DTN_SLNO") Then
                                    If Not IsDBNull(dr1("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        ' The regex lazily matches from "line-height" to the first
                                        ' "em;" or "px;" and replaces the span with
                                        ' "line-height:normal;". For example, "line-height:
                                        ' 1.5em;" becomes "line-height:normal;". HtmlDecode runs
                                        ' afterwards, so any stored entities become real markup in
                                        ' the output.
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr1("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("presentill").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("presentill").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern as above. In column mode the text comes from
                ' pastmedhist.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "PAST MEDICAL HISTORY" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr2 In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr2("DTN_SLNO") Then
                                    If Not IsDBNull(dr2("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr2("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("pastmedhist").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("pastmedhist").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same pattern. In column mode the text comes from riskfactors.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "RISK FACTOR" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("riskfactors").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("riskfactors").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same pattern. In column mode the text comes from investigatesummary.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "INVESTIGATION SUMMARY" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("investigatesummary").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("investigatesummary").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same pattern, but in notes mode the matching text is also copied into
                ' _SMortalityDesc. In column mode, dsc_clinicalsummary goes only to the main
                ' output.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "CLINICAL SUMMARY" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        _SMortalityDesc.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        _SMortalityDesc.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")

                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("dsc_clinicalsummary").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("dsc_clinicalsummary").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same pattern. In column mode the text comes from dsc_clinical.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "HISTORY AND EXAMINATION" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("dsc_clinical").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("dsc_clinical").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same pattern. In column mode the text comes from xrayfind.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "CLINICAL EXAMINATION" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("xrayfind").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("xrayfind").ToString & " </p>")

                        End If
                    End If
                End If


                ' The template description must match this exact upper-case spelling. In column
                ' mode, SUTURERMDATE is converted with CDate and shown as dd/MM/yyyy hh:mm:ss tt
                ' (12-hour clock with AM/PM, invariant culture). A value CDate cannot convert
                ' throws, and the Catch then ends all further output.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "STATURE TO BE REMOVED ON" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("SUTURERMDATE").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & CDate(_dt.Rows(0)("SUTURERMDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & " </p>")
                        End If
                    End If
                End If
                ' Same as the suture section, using PLASTERRMDATE and the same date format.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "PLASTER TO BE REMOVED ON" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("PLASTERRMDATE").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & CDate(_dt.Rows(0)("PLASTERRMDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from discussion.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "DISCUSSION" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("discussion").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("discussion").ToString & " </p>")
                        End If
                    End If
                End If
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "SURGICAL DETAILS" Then
                    ' HideSurgery=Y skips this section by jumping to SaveToHtml2, so the remaining
                    ' section checks still run for this template row.
                    If Request("HideSurgery") = "Y" Then
                        GoTo SaveToHtml2
                    End If
                    ' Unlike the section above, surgery rows here come from the clinical layer,
                    ' keyed by IpNo plus the Pt_no and DoCode query string values rather than by
                    ' fields of _dt.
                    dtSurg = ClinicalBLL.GetSurgeryDetails(IpNo, Request("Pt_no"), Request("DoCode"), "", Nothing)
                    RowCount = 0
                    If dtSurg.Rows.Count > 0 Then
                        If dtSurg.Rows.Count > 0 Then
                            htmlstr.AppendLine("<table class='TableData  TableDataHover' class='LeftPanel' style='width:100%;'>")
                            htmlstr.AppendLine("<tr style='height:20px'>")
                            htmlstr.AppendLine("<th Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</th>")
                            htmlstr.AppendLine("</tr>")
                        End If
                        ' Rows are grouped by OTNOTE_CODE. Only the first row of each consecutive
                        ' run is rendered, and its speciality line lists SP_NAME from every row
                        ' carrying that code. For example, codes 7, 7, 9 give two blocks, and the
                        ' first block joins both code-7 names with ", ".
                        Dim PrevOtNoteCode As String = ""
                        Dim Specialities As String = ""
                        For Each dr As DataRow In dtSurg.Rows
                            RowCount = RowCount + 1
                            Specialities = ""
                            If PrevOtNoteCode <> dr("OTNOTE_CODE").ToString() Then
                                Dim drSpeciality As DataRow
                                ' The note code is placed unquoted into the DataTable filter
                                ' expression, and an empty sort string keeps the table's own row
                                ' order.
                                For Each drSpeciality In dtSurg.Select("OTNOTE_CODE=" & dr("OTNOTE_CODE") & "", "")
                                    If Specialities <> "" Then
                                        Specialities = Specialities & ", "
                                    End If
                                    Specialities = Specialities & IIf(IsDBNull(drSpeciality("SP_NAME")) = True, "", drSpeciality("SP_NAME"))
                                Next
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td style='width:25%;'>Surgery Date</td>")
                                htmlstr.AppendLine("<td style='width:1%;'>:</td>")
                                ' A null OT_DATE leaves the date cell empty. Otherwise it is
                                ' formatted dd/MM/yyyy with the invariant culture.
                                If Not IsDBNull(dr("OT_DATE")) Then
                                    htmlstr.AppendLine("<td class='TableData' style='width:74%;'> " & CDate((dr("OT_DATE"))).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                                Else
                                    htmlstr.AppendLine("<td class='TableData' style='width:74%;'> </td>")
                                End If

                                htmlstr.AppendLine("</tr>")
                                If Specialities <> "" Then
                                    htmlstr.AppendLine("<tr>")
                                    htmlstr.AppendLine("<td>Speciality</td>")
                                    htmlstr.AppendLine("<td>:</td>")
                                    htmlstr.AppendLine("<td class='TableData'>" & Specialities & "</td>")
                                    htmlstr.AppendLine("</tr>")
                                End If
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Surgery Name</td>")
                                htmlstr.AppendLine("<td>:</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OPRPROCEDURE")) = True, "", dr("OPRPROCEDURE")) & "</td>")
                                htmlstr.AppendLine("</tr>")

                                ' Operative findings and post-operative diagnosis rows are written
                                ' only when not null. Surgery name and description rows are always
                                ' written, with empty cells when null.
                                If Not IsDBNull(dr("OPER_FINDINGS")) Then
                                    htmlstr.AppendLine("<tr>")
                                    htmlstr.AppendLine("<td>Operative findings</td>")
                                    htmlstr.AppendLine("<td>:</td>")
                                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OPER_FINDINGS")) = True, "", dr("OPER_FINDINGS")) & "</td>")
                                    htmlstr.AppendLine("</tr>")
                                End If

                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td>Description</td>")
                                htmlstr.AppendLine("<td>:</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("DESC_PROC")) = True, "", dr("DESC_PROC")) & "</td>")
                                htmlstr.AppendLine("</tr>")

                                If Not IsDBNull(dr("POSTOPER")) Then
                                    htmlstr.AppendLine("<tr>")
                                    htmlstr.AppendLine("<td>Post Operative diagnosis</td>")
                                    htmlstr.AppendLine("<td>:</td>")
                                    htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("POSTOPER")) = True, "", dr("POSTOPER")) & "</td>")
                                    htmlstr.AppendLine("</tr>")
                                End If
                                Specialities = ""
                            End If
                            ' Updated on every row, not only on rendered ones, so later rows with
                            ' the same code are skipped.
                            PrevOtNoteCode = dr("OTNOTE_CODE")
                        Next
                        htmlstr.AppendLine("</table>")
                    End If
                End If
' GoTo target for HideSurgery. Everything from here on runs for the current template row as usual.
SaveToHtml2:
                ' Same notes-or-column pattern. In column mode the text comes from dsc_course.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "COURSE IN HOSPITAL" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("dsc_course").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("dsc_course").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same pattern as clinical summary. Notes-mode text also goes to _SMortalityDesc,
                ' while the treatment column goes only to the main output.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "TREATMENT" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        _SMortalityDesc.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        _SMortalityDesc.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("treatment").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("treatment").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from
                ' DSC_PREOPERATIVE.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "PRE OPERATIVE COURSE AND TREATMENT" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then
                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("DSC_PREOPERATIVE").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("DSC_PREOPERATIVE").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from
                ' DSC_POSTOPCOURSE.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "POST OP COURSE" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then
                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("DSC_POSTOPCOURSE").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("DSC_POSTOPCOURSE").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from opnnotes.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "OPERATIVE FINDINGS" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then
                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("opnnotes").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("opnnotes").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from DSC_OPERPROCD.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "OPERATIVE PROCEDURE" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("DSC_OPERPROCD").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("DSC_OPERPROCD").ToString & " </p>")
                        End If
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from
                ' DSC_DISCHARGECONDITION.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "DISCHARGE CONDITION" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then
                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("DSC_DISCHARGECONDITION").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("DSC_DISCHARGECONDITION").ToString & " </p>")
                        End If
                    End If
                End If
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "ADVICE ON DISCHARGE" Then
                    ' Prescriptions are loaded only for a positive summary serial. When rows
                    ' exist, HasPrescription becomes True, which keeps the advice text below from
                    ' writing a second heading.
                    If Val(_dt.Rows(0)("ds_slno").ToString) > 0 Then
                        dtPrescription = objDIscahrgeBLL.LoadDischargePrescription(Val(_dt.Rows(0)("ds_slno").ToString))
                    End If
                    RowCount = 0
                    If Not dtPrescription Is Nothing AndAlso dtPrescription.Rows.Count > 0 Then
                        HasPrescription = True
                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                        ' With a configured layout, header cells come from the visible fields in
                        ' their order. Each cell's style is the field style followed by the
                        ' table's default cell style.
                        If Not DischargeAdvicetable Is Nothing AndAlso DischargeAdvicetable.Fields.Count > 0 Then
                            htmlstr.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" & DischargeAdvicetable.TableStyle & "'>")
                            htmlstr.AppendLine("<thead>")
                            htmlstr.AppendLine("      <tr style='" & DischargeAdvicetable.HeaderRowStyle & "' >")
                            Dim PrescField As PrintField
                            For Each PrescField In DischargeAdvicetable.Fields
                                If PrescField.Visible Then
                                    htmlstr.AppendLine("        <th style='" & PrescField.HeaderStyle & DischargeAdvicetable.HeaderDefaultCellStyle & "'>" & PrescField.Title & "</th>")
                                End If
                            Next
                            htmlstr.AppendLine("      </tr>")
                            htmlstr.AppendLine("     </thead>")
                            htmlstr.AppendLine("     <tbody >")
                            For Each dr As DataRow In dtPrescription.Rows
                                RowCount = RowCount + 1
                                htmlstr.AppendLine("<tr style='" & DischargeAdvicetable.ItemRowStyle & "' >")
                                Dim ismulti As Boolean
                                dtMultiDose = New DataTable

                                ' Multi-dose rows are fetched for every prescription item in this
                                ' layout, whether or not the item is marked multi-dose.
                                dtMultiDose = PrescBLL.GetDischargeMedicineMultiDosageDt(IpNo, Val(_dt.Rows(0)("ds_slno").ToString), dr("itemcode"))
                                Dim strMultiDosage As String = ""
                                Dim strMultiFreq As String = ""
                                ' ismulti starts True and turns False if any dose row's Val is
                                ' zero or negative. Each dose row adds a "dose+unit<br/>" line and
                                ' a "freq period+days<br/>" line. For example, doses 1 and 2 with
                                ' UomAlias "ml" give "1ml<br/>2ml<br/>". No dose rows leaves
                                ' ismulti True and both strings empty.
                                ismulti = True
                                For Each dr2 As DataRow In dtMultiDose.Rows

                                    If Not (Val(dr2("ItemMultiDose")) > 0) Then
                                        ismulti = False
                                    End If

                                    strMultiDosage = strMultiDosage & dr2("ItemMultiDose") & dr("UomAlias") & "<br/>"
                                    strMultiFreq = strMultiFreq & dr2("ItemMultiFreq") & " " & dr2("ItemMultiPeriod") & dr2("ItemMultiPeriodDays") & "<br/>"
                                Next
                                Dim ItemPrint As PrintField
                                For Each ItemPrint In DischargeAdvicetable.Fields
                                    If ItemPrint.Visible Then
                                        ' Cells are written only for field Ids named in this
                                        ' Select Case. A visible field with any other Id gets a
                                        ' header cell but no body cell.
                                        Select Case ItemPrint.Id
                                            Case "Sl#"
                                                htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & RowCount & "</td>")
                                            Case "Medicine"
                                                ' sPrescCapital "Y" keeps medicine names as stored,
                                                ' and any other value proper-cases them.
                                                ' BrandNameOnly=Y shows only the brand; otherwise
                                                ' the format is "generic (brand)", with a null
                                                ' generic giving " (brand)".
                                                If sPrescCapital = "Y" Then
                                                    If Not Request("BrandNameOnly") = "" AndAlso Request("BrandNameOnly") = "Y" Then
                                                        htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & dr("Brand_Name").ToString & "</td>")
                                                    Else
                                                        htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("DSC_MEDICINE")), "", dr("DSC_MEDICINE")) & " (" & dr("Brand_Name").ToString & ") </td>")
                                                    End If
                                                Else
                                                    If Not Request("BrandNameOnly") = "" AndAlso Request("BrandNameOnly") = "Y" Then
                                                        htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & StrConv(dr("Brand_Name").ToString, VbStrConv.ProperCase, 0) & "</td>")
                                                    Else
                                                        htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & StrConv(IIf(IsDBNull(dr("DSC_MEDICINE")), "", dr("DSC_MEDICINE")), VbStrConv.ProperCase, 0) & " (" & StrConv(dr("Brand_Name").ToString, VbStrConv.ProperCase, 0) & ") </td>")
                                                    End If
                                                End If

                                            Case "Dosage"
                                                ' Multi-dose items whose dose rows are all positive
                                                ' show the per-line dose list. Otherwise VSN_QTY is
                                                ' shown, blank when null or 0. In this branch
                                                ' UomAlias is always appended, so a zero quantity
                                                ' with unit "ml" prints "ml". The single-dose branch
                                                ' below prints nothing for the same values.
                                                If dr("MultiDoseMark") = "Y" Then
                                                    If ismulti Then
                                                        htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & strMultiDosage & "</td>")
                                                    Else
                                                        htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("VSN_QTY")) OrElse dr("VSN_QTY") = 0, "", dr("VSN_QTY")) & dr("UomAlias").ToString & "</td>")

                                                    End If
                                                Else
                                                    htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("VSN_QTY")) OrElse dr("VSN_QTY") = 0, "", dr("VSN_QTY") & dr("UomAlias").ToString) & "</td>")

                                                End If
                                            Case "Frequency"
                                                ' Multi-dose items always show the per-line
                                                ' frequency list built above, even when the dosage
                                                ' cell fell back to VSN_QTY.
                                                If dr("MultiDoseMark") = "Y" Then
                                                    htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & strMultiFreq & "</td>")
                                                Else
                                                    htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("Frequency")), "", dr("Frequency")) & "</td>")
                                                End If
                                            Case "Route"
                                                htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("Route")), "", dr("Route")) & "</td>")
                                            Case "Period"
                                                ' A null or zero DSN_DAYS shows PeriodTypeDesc
                                                ' alone. Otherwise it shows "days description", for
                                                ' example 5 and "Days" give "5 Days".
                                                htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("DSN_DAYS")) OrElse dr("DSN_DAYS") = 0, dr("PeriodTypeDesc").ToString, (dr("DSN_DAYS") & " " & (IIf(IsDBNull(dr("PeriodTypeDesc")), "", dr("PeriodTypeDesc"))))) & "</td>")
                                            Case "Quantity"
                                                ' Quantity shows blank for null or 0, otherwise the
                                                ' raw dsn_Number.
                                                htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("dsn_Number")) OrElse dr("dsn_Number") = 0, "", dr("dsn_Number")) & "</td>")
                                            Case "Remarks"
                                                htmlstr.AppendLine("<td style='" & ItemPrint.ItemStyle & DischargeAdvicetable.ItemDefaultCellStyle & "'>" & IIf(IsDBNull(dr("Remarks")), "", dr("Remarks")) & "</td>")
                                        End Select
                                    End If
                                Next
                                htmlstr.AppendLine("      </tr>")
                            Next

                            htmlstr.AppendLine("     </tbody>")
                            htmlstr.AppendLine("     </table>")


                        ElseIf dtPrescription.Rows.Count > 0 Then

                            htmlstr.AppendLine("<table class='TableData  TableDataHover' style='width:100%;' >")
                            htmlstr.AppendLine("<tr>")
                            htmlstr.AppendLine("<td class='TableHead DisSlNo'>Sl#</td>")
                            htmlstr.AppendLine("<td class='TableHead DisMedicine'>Medicine</td>")
                            htmlstr.AppendLine("<td class='TableHead DisDosage'>Dosage</td>")
                            htmlstr.AppendLine("<td class='TableHead DisFrequency'>Frequency</td>")
                            htmlstr.AppendLine("<td class='TableHead DisRoute'>Route</td>")
                            htmlstr.AppendLine("<td class='TableHead DisPeriod'>Period</td>")
                            htmlstr.AppendLine("<td class='TableHead DisQuantity'>Quantity</td>")
                            htmlstr.AppendLine("<td class='TableHead DisRemarks'>Remarks</td>")
                            htmlstr.AppendLine("</tr>")
                            For Each dr As DataRow In dtPrescription.Rows
                                RowCount = RowCount + 1
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td class='DisSlNo'>" & RowCount & "</td>")
                                If Not Request("BrandNameOnly") = "" AndAlso Request("BrandNameOnly") = "Y" Then
                                    htmlstr.AppendLine("<td class='TableData DisMedicine'>" & StrConv(dr("Brand_Name"), VbStrConv.ProperCase, 0) & "</td>")
                                Else
                                    htmlstr.AppendLine("<td class='TableData DisMedicine'>" & StrConv(IIf(IsDBNull(dr("DSC_MEDICINE")), "", dr("DSC_MEDICINE")), VbStrConv.ProperCase, 0) & " (" & StrConv(dr("Brand_Name"), VbStrConv.ProperCase, 0) & ")</td>")

                                End If
                                ' In this layout, multi-dose rows are fetched only for items
                                ' marked "Y". The dosage and frequency rules match the configured
                                ' layout above.
                                If dr("MultiDoseMark") = "Y" Then
                                    dtMultiDose = New DataTable

                                    dtMultiDose = PrescBLL.GetDischargeMedicineMultiDosageDt(IpNo, Val(_dt.Rows(0)("ds_slno").ToString), dr("itemcode"))
                                    Dim strMultiDosage As String = ""
                                    Dim strMultiFreq As String = ""
                                    Dim ismulti As Boolean = True
                                    For Each dr2 As DataRow In dtMultiDose.Rows

                                        If Not (Val(dr2("ItemMultiDose")) > 0) Then
                                            ismulti = False
                                        End If

                                        strMultiDosage = strMultiDosage & dr2("ItemMultiDose") & dr("UomAlias") & "<br/>"

                                        strMultiFreq = strMultiFreq & dr2("ItemMultiFreq") & " " & dr2("ItemMultiPeriod") & dr2("ItemMultiPeriodDays") & "<br/>"
                                    Next
                                    If ismulti Then
                                        htmlstr.AppendLine("<td class='TableData DisDosage'>" & strMultiDosage & "</td>")
                                    Else
                                        htmlstr.AppendLine("<td class='TableData DisDosage'>" & IIf(IsDBNull(dr("VSN_QTY")) OrElse dr("VSN_QTY") = 0, "", dr("VSN_QTY")) & dr("UomAlias") & "</td>")
                                    End If

                                    htmlstr.AppendLine("<td class='TableData DisFrequency'>" & strMultiFreq & "</td>")
                                Else
                                    htmlstr.AppendLine("<td class='TableData DisDosage'>" & IIf(IsDBNull(dr("VSN_QTY")) OrElse dr("VSN_QTY") = 0, "", dr("VSN_QTY") & dr("UomAlias")) & "</td>")
                                    htmlstr.AppendLine("<td class='TableData DisFrequency'>" & IIf(IsDBNull(dr("Frequency")), "", dr("Frequency")) & "</td>")
                                End If
                                htmlstr.AppendLine("<td class='TableData DisRoute'>" & IIf(IsDBNull(dr("Route")), "", dr("Route")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData DisPeriod'>" & IIf(IsDBNull(dr("DSN_DAYS")) OrElse dr("DSN_DAYS") = 0, dr("PeriodTypeDesc").ToString, (dr("DSN_DAYS") & " " & (IIf(IsDBNull(dr("PeriodTypeDesc")), "", dr("PeriodTypeDesc"))))) & "</td>")
                                htmlstr.AppendLine("<td class='TableData DisQuantity'>" & IIf(IsDBNull(dr("dsn_Number")) OrElse dr("dsn_Number") = 0, "", dr("dsn_Number")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData DisRemarks'>" & IIf(IsDBNull(dr("Remarks")), "", dr("Remarks")) & "</td>")
                                htmlstr.AppendLine("</tr>")
                            Next

                            htmlstr.AppendLine("</table>")
                        End If
                    End If
                    ' Free-text advice is shown in <pre> and takes priority. Only when it is blank
                    ' does the separate other-advice table get loaded. Either one gets its own
                    ' heading only when no prescription table was printed.
                    If _dt.Rows(0)("Dsc_advice").ToString.Trim <> "" Then
                        If Not HasPrescription Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                        End If
                        htmlstr.AppendLine("<pre>" & _dt.Rows(0)("Dsc_advice").ToString & " </pre>")
                    Else
                        Dim dtOtherAdvice As New DataTable
                        dtOtherAdvice = PrescBLL.LoadOtherAdvice(IpNo, Val(_dt.Rows(0)("ds_slno").ToString))
                        If dtOtherAdvice.Rows.Count > 0 Then
                            If Not HasPrescription Then
                                htmlstr.AppendLine("<p Class='DisHead' colspan='5'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</p>")
                            End If
                            htmlstr.AppendLine("<table class='TableData  TableDataHover' style='width: 100%; text-align: left;'>")
                            htmlstr.AppendLine("<tr class='TableHead'>")
                            htmlstr.AppendLine("<th width='1%'> Sl#  </th>")
                            htmlstr.AppendLine("<th width='20%'>Medicine </th>")
                            htmlstr.AppendLine("<th width='10%'>Dosage</th>")
                            htmlstr.AppendLine("<th width='10%'>Frequency</th>")
                            htmlstr.AppendLine("<th width='10%'>Route</th>")
                            htmlstr.AppendLine("<th width='10%'>Remarks</th>")
                            htmlstr.AppendLine("<th width='10%'>Period</th>")
                            ' Serial numbers come from the OthItemSlno column rather than a
                            ' running counter.
                            For Each dr As DataRow In dtOtherAdvice.Rows
                                htmlstr.AppendLine("<tr>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthItemSlno")), "", dr("OthItemSlno")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthMedName")), "", dr("OthMedName")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthDosage")) OrElse dr("OthDosage") = 0, "", dr("OthDosage")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthFreq")), "", dr("OthFreq")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthRoute")), "", dr("OthRoute")) & "</td>")
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthRemark")), "", dr("OthRemark")) & "</td>")
                                ' Period and its type description are joined without a space, for
                                ' example 3 and "Days" give "3Days". A null or zero period gives
                                ' an empty cell.
                                htmlstr.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("OthPeriod")) OrElse dr("OthPeriod") = 0, "", dr("OthPeriod") & IIf(IsDBNull(dr("OthPeriodTypeDesc")), "", dr("OthPeriodTypeDesc"))) & "</td>")
                                htmlstr.AppendLine("</tr>")
                            Next

                            htmlstr.AppendLine("</table>")
                        End If
                    End If
                End If
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "REVIEW" Then
                    ' A non-null ReviewDate prints the display description followed by "on", then
                    ' the date as dd/MM/yyyy.
                    If Not IsDBNull(_dt.Rows(0)("ReviewDate")) Then
                        htmlstr.AppendLine("<p style='width:70px;text-align:left;'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & " on</p>")
                        htmlstr.AppendLine("<p style='text-align:left;'>" & (CDate(_dt.Rows(0)("ReviewDate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " </p>"))
                    End If
                    ' Compared as text, so only the exact string "0" skips the block, and a null
                    ' DSN_REVIEWDAYS (empty text) enters it. Review type 0 means Days, 1 means
                    ' Weeks, and any other non-null value means Months. For example, 2 days of
                    ' type 1 with display text T gives "T after 2 Weeks".
                    If _dt.Rows(0)("DSN_REVIEWDAYS").ToString <> "0" Then
                        If Not IsDBNull(_dt.Rows(0)("DSN_REVIEWTYPE")) Then
                            If _dt.Rows(0)("DSN_REVIEWTYPE").ToString() = 0 Then
                                ReviewPeriodType = "Days"
                            ElseIf _dt.Rows(0)("DSN_REVIEWTYPE").ToString() = 1 Then
                                ReviewPeriodType = "Weeks"
                            Else
                                ReviewPeriodType = "Months"
                            End If
                        End If

                        If ReviewPeriodType <> "" Then
                            ReviewDesc = "" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & " after " & _dt.Rows(0)("DSN_REVIEWDAYS").ToString & " " & ReviewPeriodType
                        End If
                        htmlstr.AppendLine("<p style='text-align:left;'>" & ReviewDesc & " </p>")
                    End If
                End If
                ' Val of a null DSN_DIABETIC is 0, which yields "Normal Diet,". Values 1 and 2
                ' give the diabetic and CRF labels. Any other value starts from an empty string,
                ' and the section is skipped if no extra below is set either.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "DIET" Then
                    DietDesc = ""
                    DietType = Val(_dt.Rows(0)("DSN_DIABETIC").ToString)
                    If DietType = 0 Then
                        DietDesc = "Normal Diet,"
                    ElseIf DietType = 1 Then
                        DietDesc = "Diabetic Diet,"
                    ElseIf DietType = 2 Then
                        DietDesc = "CRF Diet,"
                    End If
                    ' Each extra is appended only when not null and not 0, and every one except
                    ' fluids ends with a comma. For example, type 1, protein 60 and fluids 1.5
                    ' give "Diabetic Diet,60 Protein,1.5(Ltrs) Fluids".
                    If Not IsDBNull(_dt.Rows(0)("DSN_K")) AndAlso _dt.Rows(0)("DSN_K").ToString <> 0 Then
                        DietDesc = DietDesc & _dt.Rows(0)("DSN_K").ToString & "(C) Calories,"
                    End If
                    If Not IsDBNull(_dt.Rows(0)("DSN_PROTIEN")) AndAlso _dt.Rows(0)("DSN_PROTIEN").ToString <> 0 Then
                        DietDesc = DietDesc & _dt.Rows(0)("DSN_PROTIEN").ToString & " Protein,"
                    End If
                    If Not IsDBNull(_dt.Rows(0)("DSN_SALT")) AndAlso _dt.Rows(0)("DSN_SALT").ToString <> 0 Then
                        DietDesc = DietDesc & _dt.Rows(0)("DSN_SALT").ToString & "(gms) Salt,"
                    End If
                    If Not IsDBNull(_dt.Rows(0)("DSN_cals")) AndAlso _dt.Rows(0)("DSN_cals").ToString <> 0 Then
                        DietDesc = DietDesc & _dt.Rows(0)("DSN_cals").ToString & "(meqv) Potassium,"
                    End If
                    If Not IsDBNull(_dt.Rows(0)("DSN_fluids")) AndAlso _dt.Rows(0)("DSN_fluids").ToString <> 0 Then
                        DietDesc = DietDesc & _dt.Rows(0)("DSN_fluids").ToString & "(Ltrs) Fluids"
                    End If

                    If Not DietDesc = "" Then
                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                        htmlstr.AppendLine("<p style='width:500px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & DietDesc & " </p>")
                    End If
                End If
                ' Same notes-or-column pattern. In column mode the text comes from PhysicalExam.
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "OTHER INVESTIGATIONS" Then
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        htmlstr.AppendLine("<div style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If _dt.Rows(0)("PhysicalExam").ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & _dt.Rows(0)("PhysicalExam").ToString & " </p>")
                        End If

                    End If
                End If
                If _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "ATTACHED FILES" Then
                    Dim hospset As New HospitalSettingsDto
                    Dim FileBLL As New DischargeSummaryBLL
                    Dim pfbll As New PatientFileBLL
                    Dim SetBll As New SettingsBLL
                    Dim ImageHtml As New StringBuilder
                    Dim PtNo As String = _dt.Rows(0)("pt_no") & ""
                    Dim dtScanPath As DataTable
                    Dim FolderPath As String

                    ' Hospital settings supply the default WebImagePath, which a scanned-file path
                    ' set for the patient can override below.
                    hospset = SetBll.GetHospitalSettings
                    Dim dt As New DataTable
                    Dim patientFileFolder = System.Configuration.ConfigurationManager.AppSettings("PatientFileFolder")

                    ' A missing PatientFileFolder setting falls back to "DischargeSummaryFiles/".
                    ' An empty setting means no folder prefix, and any other value gets a trailing
                    ' "/". The patient number then becomes a sub-folder.
                    If IsNothing(patientFileFolder) Then
                        patientFileFolder = "DischargeSummaryFiles/"
                    ElseIf String.IsNullOrEmpty(patientFileFolder) Then
                        patientFileFolder = ""
                    Else
                        patientFileFolder = patientFileFolder & "/"
                    End If
                    FolderPath = patientFileFolder & PtNo & "/"
                    ' Files are listed by patient number and the page's hdnDsslno field, not by
                    ' the ds_slno in _dt.
                    dt = FileBLL.Loadfile(PtNo, hdnDsslno.Value)
                    dtScanPath = pfbll.GetScannedFilePath(PtNo)

                    If dtScanPath.Rows.Count > 0 Then
                        If Not IsDBNull(dtScanPath.Rows(0)("SFC_HTTPPATH")) Then
                            hospset.WebImagePath = IIf(IsDBNull(dtScanPath.Rows(0)("SFC_HTTPPATH")), "", dtScanPath.Rows(0)("SFC_HTTPPATH"))
                        End If
                    End If
                    ' The heading is written only when at least one Image file exists. The
                    ' surrounding div is always appended, even when empty.
                    If dt.Select("FileType='Image'").Length > 0 Then
                        ImageHtml.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                    End If
                    ImageHtml.AppendLine("<div>")
                    For Each dr As DataRow In dt.Rows
                        If dr("FileType") = "Image" Then
                            ImageHtml.AppendLine("<img src='" & hospset.WebImagePath & "/" & FolderPath & "/" & dr("FTPFILENAME") & "' alt='' /> <br/>")
                        End If
                    Next
                    ImageHtml.AppendLine("</div>")
                    htmlstr.AppendLine(ImageHtml.ToString)
                End If
                ' With NewHtmlModes, lab results are rendered inline where the template places
                ' them, using IPD_Date as both range arguments and passing through several query
                ' string options.
                If NewHtmlModes And _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "LABRESULTS" Then
                    htmlstr.AppendLine("<div id='divDsLabResults' >")
                    Dim LabResultsBll As New LabResultBLL
                    htmlstr.AppendLine(LabResultsBll.LoadLabResult(DoCode, _dt.Rows(0)("pt_no").ToString, _dt.Rows(0)("Ds_slno").ToString, "", _dt.Rows(0)("IPD_Date").ToString(), _dt.Rows(0)("IPD_Date").ToString(), "", "", "", "", "DISCHARGE", "DS", "", Request("HIDEOTHERINHEAD"), "Treatment", "", "DS", "", Request("ViewType"), "N", False, False, "", Request("InformedRemark"), Request("ShowInterpret"), Request("HideRepeatHead")).ToString())
                    htmlstr.AppendLine("</div>")
                End If

                ' Same inline placement for radiology results, keyed by patient number and summary
                ' serial.
                If NewHtmlModes And _dtTemplate.Rows(ij)("DTC_DESC").ToString.ToUpper = "RADIOLOGYRESULTS" Then
                    htmlstr.AppendLine("<div id='divDsRadiologyResults' >")
                    Dim LabResultsBll As New LabResultBLL
                    htmlstr.AppendLine(LabResultsBll.LoadRadiologyResult(DoCode, "N", "", "", "", "DISCHARGE", "", "", "", _dt.Rows(0)("pt_no").ToString, _dt.Rows(0)("Ds_slno").ToString, "Y", "", "").ToString())
                    htmlstr.AppendLine("</div>")
                End If

                ' Template rows flagged "Y" or "S" are custom sections. In column mode the text
                ' comes from the _dt column named in DTC_DBCOLUMNNAME, upper-cased first. A name
                ' with no matching column makes the DataRow indexer throw, and the Catch then ends
                ' all further output.
                If _dtTemplate.Rows(ij)("DTC_NEW") = "Y" Or _dtTemplate.Rows(ij)("DTC_NEW") = "S" Then
                    Dim DtcColumnName As String = ""
                    DtcColumnName = _dtTemplate.Rows(ij)("DTC_DBCOLUMNNAME")
                    DtcColumnName = DtcColumnName.ToUpper
                    If newnotes Then
                        If Not IsNothing(dtNewNotes) AndAlso dtNewNotes.Rows.Count > 0 Then

                            For Each dr In dtNewNotes.Rows
                                If _dtTemplate.Rows(ij)("SLNO") = dr("DTN_SLNO") Then
                                    If Not IsDBNull(dr("DSC_DESCRIPTION")) Then
                                        htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                                        ' Custom notes use the clsItemstyle class instead of the
                                        ' inline justify style, but the same line-height rewrite
                                        ' and decode.
                                        htmlstr.AppendLine("<div class='clsItemstyle' >" & Server.HtmlDecode(Regex.Replace(dr("DSC_DESCRIPTION").ToString, "(line-height).*?(em|px)\;", "line-height:normal;", RegexOptions.IgnoreCase)) & " </div>")
                                    End If
                                End If
                            Next
                        End If
                    Else
                        If Not _dt Is Nothing AndAlso _dt.Rows.Count > 0 AndAlso _dt.Rows(0)(DtcColumnName).ToString.Trim <> "" Then
                            htmlstr.AppendLine("<div Class='DisHead'>" & _dtTemplate.Rows(ij)("DTC_DISPLAYDESCRPT") & "</div>")
                            htmlstr.AppendLine("<pre>" & _dt.Rows(0)(DtcColumnName).ToString & " </pre>")
                        End If
                    End If
                End If
            Next
            ' Without NewHtmlModes, lab and radiology results go into their own page containers
            ' after the loop, whether or not the template lists them.
            If Not NewHtmlModes Then
                Dim LabResultsBll As New LabResultBLL
                Me.divLabResults.InnerHtml = LabResultsBll.LoadLabResult(DoCode, _dt.Rows(0)("pt_no").ToString, _dt.Rows(0)("Ds_slno").ToString, "", _dt.Rows(0)("IPD_Date").ToString(), _dt.Rows(0)("IPD_Date").ToString(), "", "", "", "", "DISCHARGE", "DS", "", Request("HIDEOTHERINHEAD"), "Treatment", "", "DS", "", Request("ViewType"), "N", False, False, "", Request("InformedRemark"), Request("ShowInterpret"), Request("HideRepeatHead")).ToString()
                Me.divRadiologyResults.InnerHtml = LabResultsBll.LoadRadiologyResult(DoCode, "N", "", "", "", "DISCHARGE", "", "", "", _dt.Rows(0)("pt_no").ToString, _dt.Rows(0)("Ds_slno").ToString, "Y", "", "").ToString()
            End If
            Return htmlstr
        Catch ex As Exception
            ' Logs the method name, message and request URL, then returns whatever HTML was built
            ' before the failure, so the caller cannot tell a partial summary from a complete one.
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return htmlstr

        End Try
    End Function


End Class
