' Builds an in-patient's pre-discharge summary as one HTML string and places it in the
' DivDischarge element, using query-string values such as IPNo, pt_no and DoCode.
' LoadPreDischargeSummary first fetches the consultation, hospital, clinical-template,
' clinical-summary and doctor data. It then appends sections in a fixed order: hospital header,
' department heading, allergies, patient info, final diagnosis, other diagnosis, template-driven
' clinical sections, surgery tables, and medicines with their other-advice and investigation
' notes. The consultation's OpnKey decides whether diagnoses and prescriptions come from the
' current encounter or from earlier records. Database text is HTML-encoded as it is appended,
' while the surrounding markup is written raw, and any exception is logged without assigning the
' div.
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data
Imports System.Text
Imports System.Web
Partial Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads IPNo, pt_no, DoCode, CvSlno, TrSlno, OpnKey and BrandNameOnly from the request. The
    ''' page only changes when the final InnerHtml assignment is reached, so a failure at any step
    ''' leaves DivDischarge as it was.
    ''' </summary>
    Public Sub LoadPreDischargeSummary()
        Dim ObjDis As New IPDischargeBLL()
        Dim dtResult As New DataTable()
        Dim objHospitalBLL As New HospitalBLL()
        ' With As New on a shared declaration each variable gets its own empty DataTable, so
        ' dtDischargeAllergies has zero rows when no allergies are loaded.
        Dim dtTemp1, dtDisTemplate, dtDischargeAllergies As New DataTable
        Dim strBuilder As New StringBuilder
        strBuilder.Append("")
        ' Diagnosis starts as an empty table, which gives the Clone below a table to copy when no
        ' encounter is open.
        Dim Diagnosis, dtPrev As New DataTable
        Dim Criteria As New Criteria
        Dim ObjBllDoc As New DoctorBLL()
        Dim ObjdtData, dtDoctor, dtSurgery, dtPrescription As New DataTable
        ' Set to True inside the medicine loop; the Other Advices and Other Investigation headings
        ' test it afterwards.
        Dim isPrescriptionShown As Boolean = False
        ' One counter serves as the row number for allergies, surgeries and medicines and as the
        ' index of the template loop, so it is reset to 0 before each numbered list after the
        ' first.
        Dim i As Integer
        Dim HospNAme As String = ""
        Dim HospitalAddress1 As String = ""
        Dim Cvslno As String = ""
        Dim ObjClinical As New ClinicalSummaryBLL()
        Dim objIPConsultDto As New IPConsultDto()
        Dim objIPConsultBLL As New IPConsultBLL()
        Dim dtClinicalDataPD As New DataTable
        Dim dt As DataTable
        Dim CurrentDate As DateTime
        Dim objPrescriptionBLL As New IPPrescriptionBLL
        Dim objIpdiagnosis As New IpDiagnosisBLL
        Try
            CurrentDate = DateTime.Now
            ' The returned consultation supplies OpnKey, which selects between current-encounter
            ' and earlier data for diagnoses and prescriptions, and the free-text other-diagnosis,
            ' advice and investigation fields.
            objIPConsultDto = objIPConsultBLL.GetIPConsultation(Request.Item("IPNo"), Request.Item("pt_no"), Request.Item("DoCode"), CurrentDate, "", "", Date.MinValue)

            ' Only the first hospital row is read, so at least one row is expected.
            dtResult = objHospitalBLL.RetrieveAsDt()
            HospNAme = dtResult.Rows(0)("HospitalName")
            ' Each address part is encoded on its own before joining, so the separators and the
            ' <br/> added below stay as real markup. For example, Address1 "12 Main St", a null
            ' Address2 and Address3 "City" give "12 Main St, City".
            If Not IsDBNull(dtResult.Rows(0)("HospitalAddress1")) Then
                HospitalAddress1 = HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress1")))
            End If
            If Not IsDBNull(dtResult.Rows(0)("HospitalAddress2")) Then
                If HospitalAddress1.Trim.Length > 0 Then
                    HospitalAddress1 &= ", " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress2")))
                Else
                    HospitalAddress1 = HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress2")))
                End If
            End If
            If Not IsDBNull(dtResult.Rows(0)("HospitalAddress3")) Then
                If HospitalAddress1.Trim.Length > 0 Then
                    HospitalAddress1 &= ", " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress3")))
                Else
                    HospitalAddress1 = HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress3")))
                End If
            End If
            If Not IsDBNull(dtResult.Rows(0)("HospitalAddress4")) Then
                If HospitalAddress1.Trim.Length > 0 Then
                    HospitalAddress1 &= ", " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress4")))
                Else
                    HospitalAddress1 = HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalAddress4")))
                End If
            End If
            ' A phone number starts a new line with "<br/>Phone : ". If no address part was
            ' present, the value still begins with the line break. For example, "12 Main St, City"
            ' plus phone "555" becomes "12 Main St, City<br/>Phone : 555".
            If Not IsDBNull(dtResult.Rows(0)("HospitalPhone")) Then
                If HospitalAddress1.Trim.Length > 0 Then
                    HospitalAddress1 &= "<br/>Phone : " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalPhone")))
                Else
                    HospitalAddress1 = "<br/>Phone: " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalPhone")))
                End If
            End If

            ' The email joins the same line after a comma when anything came before it. Otherwise
            ' it starts the string with "Email : ".
            If Not IsDBNull(dtResult.Rows(0)("HospitalEmail")) Then
                If HospitalAddress1.Trim.Length > 0 Then
                    HospitalAddress1 &= ", Email : " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalEmail")))
                Else
                    HospitalAddress1 = "Email : " & HttpUtility.HtmlEncode(Convert.ToString(dtResult.Rows(0)("HospitalEmail")))
                End If
            End If

            ' A missing CvSlno returns Nothing, which VB treats as equal to "", so TrSlno is used
            ' whenever CvSlno is absent or empty.
            If Not Request("CvSlno") = "" Then
                Cvslno = Request("CvSlno")
            Else
                Cvslno = Request("TrSlno")
            End If
            ' The template rows name which clinical-summary columns become sections and what
            ' heading each one gets; the template loop further down reads both.
            dtDisTemplate = ObjClinical.ClinicalSummaryTemplate()
            ' Unlike the diagnosis and prescription lookups, this call takes OpnKey straight from
            ' the request, not from the consultation.
            dtClinicalDataPD = ObjClinical.GetClinicalSummary(Request("IPNo"), Request("DoCode"), Request.Item("pt_no"), Cvslno, Request.Item("OpnKey"))
            ' The doctor is filtered on an exact DoCode match. The department heading reads
            ' Rows(0), so one matching doctor row is expected.
            Criteria.Add("DoCode", "=", CType(Request("DoCode"), String).ToString, "")
            dtDoctor = ObjBllDoc.RetrieveAsDt(Criteria, "")

            ' This div wraps every section and is closed just before the InnerHtml assignment.
            strBuilder.AppendLine("<div id='DivDischargeSub' Style='height: 96%;width=100%;padding:4px'>")

            strBuilder.AppendLine("<table class='TableData '  id='TblLogo'  width='10%'  style='float: left'>")
            strBuilder.AppendLine("<tr style='height:30px;font-size: 23px;'>")
            strBuilder.AppendLine("<th width='8%'>")
            strBuilder.AppendLine("<img alt='' style='padding-right: 10px;' src='../img/HospitalLogo.png' width='74' height='87'>")
            strBuilder.AppendLine("</th>")
            strBuilder.AppendLine("</tr>")
            strBuilder.AppendLine("</table>")

            strBuilder.AppendLine("<table class='TableData '  id='TblHosp'  width='84%' style='float: right' >")
            strBuilder.AppendLine("<tr style='height:30px;font-size: 23px;'>")
            strBuilder.AppendLine("<th style='text-align:left;' >" & HttpUtility.HtmlEncode(HospNAme) & "</th>")
            strBuilder.AppendLine("</tr>")
            strBuilder.AppendLine("<tr style='height:30px;font-size: 15px;'>")
            ' HospitalAddress1 is not encoded again here. Its parts were already encoded, and
            ' encoding again would show <br/> as text and turn &amp; into &amp;amp;.
            strBuilder.AppendLine("<th style='text-align:left;'>" & HospitalAddress1 & "</th>")

            strBuilder.AppendLine("</tr>")
            strBuilder.AppendLine("</table>")
            strBuilder.AppendLine("<table width='100%' border='0' class='HeadStyle' cellspacing='0' cellpadding='1'> <tbody>")
            strBuilder.AppendLine("<tr >")
            strBuilder.AppendLine("<th style='text-align:center;font-size: medium;background-color: rgb(39, 147, 246);' colspan='6'>PRE - DISCHARGE SUMMARY</th>")
            strBuilder.AppendLine("</tr>")
            strBuilder.AppendLine("</tbody></table>")
            strBuilder.AppendLine("<table class='TableData '  id='TblDisSummary'  width='100%' >")
            ' ToString turns a DBNull heading into "", so a null custom heading falls back to
            ' "DEPARTMENT OF " followed by the department description.
            If Not dtDoctor.Rows(0)("dpc_HeadDisSummprint").ToString = "" Then
                strBuilder.AppendLine("<tr style='height:25px'>")
                strBuilder.AppendLine("<th class='depthead' colspan='6' style='text-align:center'>" & HttpUtility.HtmlEncode(dtDoctor.Rows(0)("dpc_HeadDisSummprint").ToString) & "</th>")
                strBuilder.AppendLine("</tr>")
            Else
                strBuilder.AppendLine("<tr style='height:25px'>")
                strBuilder.AppendLine("<th class='depthead' colspan='6'>DEPARTMENT OF " & HttpUtility.HtmlEncode(dtDoctor.Rows(0)("DPC_DESC").ToString) & "</th>")
                strBuilder.AppendLine("</tr>")
            End If
            strBuilder.AppendLine("</table>")
            'Allergies
            If Not Request("pt_no").ToString.Trim = "" Then
                dtDischargeAllergies = ObjDis.LoadDischargeAllergies(Request("pt_no").ToString)
            End If
            ' The allergy table is written only when rows were loaded. A blank pt_no skips the
            ' lookup and leaves the table empty, so the section is omitted.
            If dtDischargeAllergies.Rows.Count > 0 Then
                If dtDischargeAllergies.Rows.Count > 0 Then
                    strBuilder.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                    strBuilder.AppendLine("<tr style='height:20px'>")
                    strBuilder.AppendLine("<th colspan='2' Class='DisHead'>Allergies</th>")
                    strBuilder.AppendLine("</tr>")
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableHead'>Sl#</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Medicine</td>")
                    strBuilder.AppendLine("</tr>")
                End If
                For Each dr As DataRow In dtDischargeAllergies.Rows
                    ' i starts at 0 from its declaration, so allergies are numbered from 1.
                    i = i + 1
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableData'>" & i & "</td>")
                    ' ProperCase is applied before encoding, so "PARACETAMOL tablet" prints as
                    ' "Paracetamol Tablet".
                    strBuilder.AppendLine("<td class='TableData'> " & HttpUtility.HtmlEncode(StrConv(Convert.ToString(dr("Meddesc")), VbStrConv.ProperCase)) & "</td>")

                    strBuilder.AppendLine("</tr>")
                Next

                strBuilder.AppendLine("</Table>")
            End If
            ' The patient information block from GenarateIpPatientInfo is placed after the
            ' allergies. AppendLine returns the same builder, so the reassignment leaves
            ' strBuilder unchanged.
            strBuilder = strBuilder.AppendLine(Me.GenarateIpPatientInfo(Date.MinValue, False))
            ' With an open encounter, diagnoses are first loaded for that OpnKey only.
            If objIPConsultDto.OpnKey > 0 Then
                Diagnosis = objIpdiagnosis.LoadDiagnosis(Request.Item("pt_no"), objIPConsultDto.OpnKey, Nothing, Request.Item("DoCode"), "", "")
            End If

            ' Clone copies the columns but no rows, so dt stays empty unless the fallback below
            ' fills it.
            dt = Diagnosis.Clone

            ' The fallback loads the patient's diagnoses across encounters (OpnKey Nothing)
            ' whenever no encounter is open or the encounter had none.
            If (Diagnosis Is Nothing Or Diagnosis.Rows.Count = 0) Or objIPConsultDto.OpnKey = 0 Then
                Diagnosis = objIpdiagnosis.LoadDiagnosis(Request.Item("pt_no"), Nothing, Nothing, Request.Item("DoCode"), "", "")
                If Diagnosis.Rows.Count > 0 Then
                    ' Keeps only rows of the highest OPN_KEY, ordered by ICD_LEVEL ascending and
                    ' then VSD_DATE descending. For example, rows with OPN_KEY 101, 105 and 105
                    ' leave the two 105 rows in dt.
                    dt = Diagnosis.Select("OPN_KEY= max(OPN_KEY)", "OPN_KEY desc,ICD_LEVEL asc,VSD_DATE desc").CopyToDataTable
                End If
            End If
            'Final Diagnosis
            If Diagnosis.Rows.Count > 0 Or dt.Rows.Count > 0 Then
                strBuilder.AppendLine("<table border='0' id='TblData'  width='100%' cellpadding='2' cellspacing='5'>")
                strBuilder.AppendLine("<tr style='height:20px'>")
                strBuilder.AppendLine("<th Class='DisHead'>Final Diagnosis</th>")
                strBuilder.AppendLine("</tr>")
                strBuilder.AppendLine("<tr><td>")
                strBuilder.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                strBuilder.AppendLine("<tr>")
                strBuilder.AppendLine("<td>")
                ' Diagnosis is printed as loaded, unless the fallback kept the latest encounter's
                ' rows in dt.
                If dt.Rows.Count = 0 Then
                    For Each dr As DataRow In Diagnosis.Rows
                        strBuilder.AppendLine("<article>")
                        ' Only rows with ICD_TYPE 1 get the bold "? " prefix. Each row prints as
                        ' "code - description", both parts encoded.
                        If dr("ICD_TYPE") = 1 Then
                            strBuilder.AppendLine("<b>? ")
                        End If

                        strBuilder.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_CODE"))) & " - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC"))) & " </b></article>")
                    Next
                Else
                    ' In the fallback case Diagnosis holds every encounter, so printing dt limits
                    ' the output to the latest encounter.
                    For Each dr As DataRow In dt.Rows
                        strBuilder.AppendLine("<article>")
                        If dr("ICD_TYPE") = 1 Then
                            strBuilder.AppendLine("<b>? ")
                        End If

                        strBuilder.AppendLine(HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_CODE"))) & " - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC"))) & " </b></article>")
                    Next
                End If
                strBuilder.AppendLine("<td>")
                strBuilder.AppendLine("</tr>")
                strBuilder.AppendLine("</Table>")
                strBuilder.AppendLine("</td></tr>")
                strBuilder.AppendLine("<tr style='height:30px'>")
                strBuilder.AppendLine("</tr>")

                strBuilder.AppendLine("</Table>")
            End If
            ''other Dignois

            If Not IsDBNull(objIPConsultDto.IPOthrDiagnosis) AndAlso Not objIPConsultDto.IPOthrDiagnosis = "" Then
                strBuilder.AppendLine("<table border='0' id='TblOtherInvestigation'  width='100%' cellpadding='2' cellspacing='5'>")
                ' isPrescriptionShown is only set to True inside the medicine loop further down, so
                ' at this point it is always False and the Other Diagnosis heading is always
                ' written.
                If Not isPrescriptionShown Then
                    strBuilder.AppendLine("<tr style='height:20px'>")
                    strBuilder.AppendLine("<th Class='DisHead' colspan='5'>Other Diagnosis</th>")
                    strBuilder.AppendLine("</tr>")
                End If
                strBuilder.AppendLine("<tr style='height:30px'>")
                strBuilder.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & HttpUtility.HtmlEncode(objIPConsultDto.IPOthrDiagnosis) & " </td>")

                strBuilder.AppendLine("</tr>")



                strBuilder.AppendLine("</Table>")
            End If
            ' Each template row becomes a heading and text pair. Only the first clinical-summary
            ' row is read, and template order sets the section order.
            If dtDisTemplate IsNot Nothing AndAlso dtDisTemplate.Rows.Count > 0 Then
                strBuilder.AppendLine("<table border='0' id='TblHistory'  width='100%' cellpadding='2' cellspacing='5'>")
                For i = 0 To dtDisTemplate.Rows.Count - 1
                    ' The column name comes from the template row. Sections whose column is DBNull
                    ' are skipped, but a whitespace-only value passes and prints an empty body.
                    If dtClinicalDataPD.Rows.Count > 0 AndAlso Not IsDBNull(dtClinicalDataPD.Rows(0).Item(dtDisTemplate.Rows(i).Item("DTC_PREDISDBCOULMNNAME"))) Then

                        strBuilder.AppendLine("<tr style='height:20px'>")
                        strBuilder.AppendLine("<th Class='DisHead'>" & HttpUtility.HtmlEncode(Convert.ToString(dtDisTemplate.Rows(i).Item("DTC_DISPLAYDESC"))) & "</th>")
                        strBuilder.AppendLine("</tr>")
                        strBuilder.AppendLine("<tr style='height:30px'>")
                        strBuilder.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & HttpUtility.HtmlEncode(dtClinicalDataPD.Rows(0).Item(dtDisTemplate.Rows(i).Item("DTC_PREDISDBCOULMNNAME")).ToString.Trim()) & " </td>")
                        strBuilder.AppendLine("</tr>")
                    End If
                Next

                strBuilder.AppendLine("</Table>")

            End If
            ''Surgery

            dtSurgery = ObjClinical.GetSurgeryDetails(Request("IPNo"), Request("pt_no"), Request.Item("DoCode"), "", Nothing)
            ' The template loop leaves i at the template row count, so it is reset here to number
            ' surgeries from 1.
            i = 0
            ' Surgeries are listed twice: a short table with date and name, then a detailed table
            ' with speciality, findings, description and post-operative diagnosis.
            If dtSurgery.Rows.Count > 0 Then
                If dtSurgery.Rows.Count > 0 Then
                    strBuilder.AppendLine("<table class='TableData ' style='width:100%;'>")
                    strBuilder.AppendLine("<tr style='height:20px'>")
                    strBuilder.AppendLine("<th colspan='3' Class='DisHead'>Surgery Details</th>")
                    strBuilder.AppendLine("</tr>")
                    strBuilder.AppendLine("</table>")
                    strBuilder.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableHead'>Sl#</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Surgery Date</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Surgery Name</td>")
                    strBuilder.AppendLine("</tr>")
                End If
                For Each dr As DataRow In dtSurgery.Rows
                    i = i + 1
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableData'>" & i & "</td>")
                    If Not IsDBNull(dr("OT_DATE")) Then
                        ' With the invariant culture the "/" in the format stays a literal slash
                        ' and day and month are zero-padded, whatever the server culture is. A
                        ' DBNull date gives an empty cell.
                        strBuilder.AppendLine("<td class='TableData'> " & CDate(dr("OT_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                    Else
                        strBuilder.AppendLine("<td class='TableData'> </td>")
                    End If
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPRPROCEDURE"))) & "</td>")

                    strBuilder.AppendLine("</tr>")
                Next

                strBuilder.AppendLine("</Table>")
                If dtSurgery.Rows.Count > 0 Then
                    strBuilder.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                    strBuilder.AppendLine("<tr style='height:20px'>")
                    strBuilder.AppendLine("<th colspan='7' Class='DisHead'>Surgical Details</th>")
                    strBuilder.AppendLine("</tr>")

                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableHead'>Sl#</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Surgery Date</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Speciality</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Surgery Name</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Operative findings</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Description</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Post Operative diagnosis</td>")
                    strBuilder.AppendLine("</tr>")
                End If
                ' Reset so the detailed surgery table numbers its rows from 1 again.
                i = 0
                For Each dr As DataRow In dtSurgery.Rows
                    i = i + 1
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableData'>" & i & "</td>")
                    If Not IsDBNull(dr("OT_DATE")) Then
                        strBuilder.AppendLine("<td class='TableData'> " & CDate(dr("OT_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                    Else
                        strBuilder.AppendLine("<td class='TableData'> </td>")
                    End If
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("SP_NAME"))) & "</td>")
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPRPROCEDURE"))) & "</td>")
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("OPER_FINDINGS"))) & "</td>")
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("DESC_PROC"))) & "</td>")
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("POSTOPER"))) & "</td>")
                    strBuilder.AppendLine("</tr>")
                Next

                strBuilder.AppendLine("</Table>")
            End If

            '' medicine
            If objIPConsultDto.OpnKey > 0 Then

                dtPrescription = objPrescriptionBLL.LoadPrescription(objIPConsultDto.OpnKey, "", Request("CvSlno"), Request("TrSlno"), "", "N", "N")
                If dtPrescription IsNot Nothing AndAlso dtPrescription.Rows.Count = 0 Then
                    ' Request lookups are not case-sensitive, so "Docode" and "IpNo" read the same
                    ' values as "DoCode" and "IPNo".
                    dtPrescription = objPrescriptionBLL.LoadPreviousPrescription(Request("pt_no"), Request("Docode"), Nothing, Request("IpNo"), False)
                End If
            Else
                dtPrescription = objPrescriptionBLL.LoadPreviousPrescription(Request("pt_no"), Request("Docode"), Nothing, Request("IpNo"), False)
            End If
            ' Reset so medicines are numbered from 1 after the surgery counts.
            i = 0
            ' Other Advices and Other Investigation are nested in this block, so they appear only
            ' when at least one prescription row exists.
            If dtPrescription.Rows.Count > 0 Then
                If dtPrescription.Rows.Count > 0 Then
                    strBuilder.AppendLine("<table class='TableData ' style='width:100%;'>")
                    strBuilder.AppendLine("<tr style='height:20px'>")
                    strBuilder.AppendLine("<th Class='DisHead'>Advices</th>")
                    strBuilder.AppendLine("</tr>")
                    strBuilder.AppendLine("</Table>")
                    strBuilder.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableHead'>Sl#</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Medicine</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Dosage</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Days</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Remarks</td>")
                    strBuilder.AppendLine("</tr>")
                End If
                For Each dritem As DataRow In dtPrescription.Rows
                    i = i + 1
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableData'>" & i & "</td>")
                    ' Only the exact value "Y" shows the brand name alone. Any other value or a
                    ' missing parameter shows "Brand (Generic)", so MEDX with generic GENY prints
                    ' "Medx (Geny)".
                    If Not Request("BrandNameOnly") = "" AndAlso Request("BrandNameOnly") = "Y" Then
                        strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(StrConv(dritem("MedicineName"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(StrConv(dritem("MedicineName"), VbStrConv.ProperCase)) & " (" & HttpUtility.HtmlEncode(StrConv(Convert.ToString(dritem("GenericName")), VbStrConv.ProperCase)) & ")</td>")
                    End If
                    strBuilder.AppendLine("<td class='TableData'> " & HttpUtility.HtmlEncode(Convert.ToString(dritem("Dosage"))) & "</td>")
                    ' The Days column is filled from the Total_Qty field.
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dritem("Total_Qty"))) & "</td>")
                    strBuilder.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dritem("Remarks"))) & "</td>")

                    strBuilder.AppendLine("</tr>")
                    isPrescriptionShown = True

                Next
                strBuilder.AppendLine("</Table>")
                ' Written after the medicine table, so the note follows the prescriptions. The
                ' same Nothing-or-empty check as Other Diagnosis decides whether it appears.
                If Not IsDBNull(objIPConsultDto.IPOthrAdvice) AndAlso Not objIPConsultDto.IPOthrAdvice = "" Then
                    strBuilder.AppendLine("<table border='0' id='TblOtherAdvice'  width='100%' cellpadding='2' cellspacing='5'>")
                    ' This block runs only after the medicine loop has run at least once, which
                    ' sets isPrescriptionShown to True, so this heading row is not written here.
                    If Not isPrescriptionShown Then
                        strBuilder.AppendLine("<tr style='height:20px'>")
                        strBuilder.AppendLine("<th Class='DisHead' colspan='5'>Other Advices</th>")
                        strBuilder.AppendLine("</tr>")
                    End If
                    strBuilder.AppendLine("<tr style='height:30px'>")
                    strBuilder.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & HttpUtility.HtmlEncode(objIPConsultDto.IPOthrAdvice) & " </td>")

                    strBuilder.AppendLine("</tr>")
                    strBuilder.AppendLine("</Table>")
                End If
                ' Uses the same table id as the Other Diagnosis block, and the same text cell
                ' styling, which keeps line breaks and wraps long words.
                If Not IsDBNull(objIPConsultDto.IPOthrInvestigation) AndAlso Not objIPConsultDto.IPOthrInvestigation = "" Then
                    strBuilder.AppendLine("<table border='0' id='TblOtherInvestigation'  width='100%' cellpadding='2' cellspacing='5'>")
                    ' As with Other Advices, isPrescriptionShown is already True here, so this
                    ' heading row is not written.
                    If Not isPrescriptionShown Then
                        strBuilder.AppendLine("<tr style='height:20px'>")
                        strBuilder.AppendLine("<th Class='DisHead' colspan='5'>Other Investigation</th>")
                        strBuilder.AppendLine("</tr>")
                    End If
                    strBuilder.AppendLine("<tr style='height:30px'>")
                    strBuilder.AppendLine("<td style='width:200px;text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & HttpUtility.HtmlEncode(objIPConsultDto.IPOthrInvestigation) & " </td>")

                    strBuilder.AppendLine("</tr>")



                    strBuilder.AppendLine("</Table>")
                End If
            End If


            ' Closes the wrapper div opened before the hospital logo.
            strBuilder.AppendLine("</div>")


            ' The whole summary is assigned in one step, so the page shows either the complete
            ' summary or its previous content.
            DivDischarge.InnerHtml = strBuilder.ToString
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, which includes the query-string values used to build the summary.
            Dim objGenFun As GenFunction = New GenFunction()
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub

End Class
