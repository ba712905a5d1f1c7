Imports System.Web

Imports System.Web.UI
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the patient banner as an HTML table string. The rows are: ID with gender/age; name
    ''' with phone or admission date; address with admission date; the second address line with a
    ''' death or discharge date; mobile with bill, check-out or doctor details; and, for MLC
    ''' requests, ward/bed with the MLC number. The IP number is resolved from the request or hidden
    ''' field, and only the first row of GetInPatientInfo is read. LoadPreDischargeSummary calls it
    ''' with Date.MinValue and False, so it shows a discharge date rather than a death date.
    ''' </summary>
    Public Function GenarateIpPatientInfo(Optional ByRef DtathDate As DateTime = Nothing, Optional AprvDateAsDisDate As Boolean = False) As String
        Dim IPbll As New InPatientBLL
        Dim dtIpDetail As New DataTable
        Dim PatInfo As String = ""
        Dim genfunc As New GenFunction
        Dim dtAdmissions As New DataTable
        ' DsIpDischarge is reused for the discharge-date lookups and later for the MLC number
        ' lookup, so each use overwrites the previous table.
        Dim DsIpDischarge As New DataTable
        Dim IpdBLL As New IPDischargeBLL
        Try
            PatInfo = ""
            PatInfo += "<table width='100%' id='TblDisPatInfo' class='CommonTable  TableData ' style='padding: 1px;margin-top:0px;'>"
            PatInfo += "<tbody><tr>"
            ' MLC=Y relabels the first cell as the hospital number and also adds the ward/bed and
            ' MLC row near the end.
            If Request("MLC") = "Y" Then
                PatInfo += "<td bgcolor='#F5F5F5' class='style1 clsPatID'>Hosp.No</td>"
            Else
                PatInfo += "<td bgcolor='#F5F5F5' class='style1 clsPatID'>Patient ID</td>"
            End If

            ' Without IpNo, the admission is found either from the hidden field or from the
            ' patient's admission list.
            If Request("IpNo") Is Nothing Then
                'Added Check for Previad Prev LOad Resume
                If Request("CallFrom") = "WEDISCH" And Not Request("Call") = "PREVLOAD" Then

                    dtIpDetail = IPbll.GetInPatientInfo(hidIpNo.Value)
                    ' Pt_No is HTML-encoded before insertion. If Pt_No is missing from the
                    ' request, ToString throws and the catch returns Nothing.
                    PatInfo += "<td><strong>" & HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
                Else
                    dtAdmissions = IPbll.GetPatientAdmissonsList(Request("Pt_No"))
                End If
                If dtAdmissions.Rows.Count > 0 Then
                    ' Only the first row of the admissions list is used. When the list is empty,
                    ' dtIpDetail stays empty and only the opening table and ID label are produced.
                    dtIpDetail = IPbll.GetInPatientInfo(dtAdmissions.Rows(0)("IP_NO").ToString)
                    PatInfo += "<td><strong>" & HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
                End If
            Else
                dtIpDetail = IPbll.GetInPatientInfo(Request.QueryString("IpNo").ToString())
                PatInfo += "<td><strong>" & HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
            End If
            ' Every cell below reads only row 0. With no rows, the returned string ends after the
            ' ID cells.
            If dtIpDetail.Rows.Count > 0 Then

                PatInfo += "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                ' Age uses the largest non-zero unit. YearAge 45 gives "45 Years". Year 0 with
                ' Month 3 gives "3 Months". Year 0 with Month 0 and Day 12 gives "12 Days". Only
                ' Sex and YearAge are null-checked, and a null MonthAge or DayAge prints as an
                ' empty string.
                If Not IsDBNull(dtIpDetail.Rows(0)("Sex")) And Not IsDBNull(dtIpDetail.Rows(0)("YearAge")) Then

                    PatInfo += "<td><strong>" & genfunc.GetGender(dtIpDetail.Rows(0)("Sex")) & "" & " / " _
                    & "" & IIf(dtIpDetail.Rows(0)("YearAge").ToString() = "0", IIf(dtIpDetail.Rows(0)("MonthAge").ToString() = "0", dtIpDetail.Rows(0)("DayAge").ToString() & " Days",
dtIpDetail.Rows(0)("MonthAge").ToString() & " Months"), dtIpDetail.Rows(0)("YearAge").ToString() & " Years") & " </strong></td>"


                Else
                    PatInfo += "<td><strong></strong></td>"
                End If
                PatInfo += "</tr>"
                PatInfo += "<tr>"
                PatInfo += "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                ' The name is upper-cased first and then encoded, so "ravi k" prints as "RAVI K".
                If Not IsDBNull(dtIpDetail.Rows(0)("PatientName")) Then
                    PatInfo += "<td width='37%'><strong>" & HttpUtility.HtmlEncode(dtIpDetail.Rows(0)("PatientName").ToString().ToUpper) & "</strong></td>"
                Else
                    PatInfo += "<td width='37%'><strong></strong></td>"
                End If
                ' With SidePanel=Y, the admission date takes the phone's place in this row. The
                ' address row then spans three columns and writes no admission-date cell.
                If Request("SidePanel") = "Y" Then
                    PatInfo += "<td bgcolor='#F5F5F5'>Date of Admission</td>"
                    If Not IsDBNull(dtIpDetail.Rows(0)("AdmitDate")) Then
                        ' SidePanel is already Y inside this branch, so the date-only format is
                        ' the one written here.
                        If Request("SidePanel") = "Y" Then
                            PatInfo += "<td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("AdmitDate"), "dd/MM/yyyy") & "</strong></td>"
                        Else
                            PatInfo += "<td id='tdAdmDate'><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("AdmitDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                        End If
                    Else
                        PatInfo += "<td><strong></strong></td>"
                    End If
                Else
                    PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Phone No</td>"
                    If Not IsDBNull(dtIpDetail.Rows(0)("PTC_LOPHONE")) Then
                        PatInfo += " <td><strong>" & HttpUtility.HtmlEncode(dtIpDetail.Rows(0)("PTC_LOPHONE").ToString()) & "</strong></td>"
                    Else
                        PatInfo += " <td><strong></strong></td>"
                    End If
                End If


                PatInfo += "</tr>"
                PatInfo += " <tr>"
                PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                If Not IsDBNull(dtIpDetail.Rows(0)("address1")) Then
                    If Request("SidePanel") = "Y" Then
                        PatInfo += " <td colspan='3'><strong>" & HttpUtility.HtmlEncode(dtIpDetail.Rows(0)("address1").ToString()) & "</strong></td>"

                    Else
                        ' ProperCase runs before encoding, so "12 MAIN ROAD" becomes "12 Main
                        ' Road" and the casing change cannot add markup.
                        PatInfo += " <td><strong>" & HttpUtility.HtmlEncode(StrConv(dtIpDetail.Rows(0)("address1"), VbStrConv.ProperCase)) & "</strong></td>"
                    End If
                Else
                    PatInfo += " <td><strong></strong></td>"
                End If

                ' This branch is empty because the side-panel layout already placed the admission
                ' date in the previous row.
                If Request("SidePanel") = "Y" Then

                Else
                    PatInfo += "<td bgcolor='#F5F5F5'>Date of Admission</td>"
                    If Not IsDBNull(dtIpDetail.Rows(0)("AdmitDate")) Then
                        ' DateOnly=Y drops the time part. Otherwise the format is, for example,
                        ' "05/03/2024 02:30:00 PM".
                        If Request("SidePanel") = "Y" Or Request("DateOnly") = "Y" Then
                            PatInfo += "<td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("AdmitDate"), "dd/MM/yyyy") & "</strong></td>"
                        Else
                            PatInfo += "<td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("AdmitDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                        End If
                    Else
                        PatInfo += "<td><strong></strong></td>"
                    End If

                End If

                ' For a DateTime, Nothing equals DateTime.MinValue. A caller passing Date.MinValue
                ' therefore gets the discharge row below, and any other date gets this death-date
                ' row. Exactly one of these two rows is written.
                If DtathDate <> Nothing Then
                    PatInfo += "</tr>"
                    PatInfo += "<tr>"
                    PatInfo += "<td bgcolor='#F5F5F5' class='style1'></td>"
                    If Not IsDBNull(dtIpDetail.Rows(0)("address2")) Then
                        If Request("SidePanel") = "Y" Then
                            PatInfo += "<td colspan='1'><strong>" & HttpUtility.HtmlEncode(dtIpDetail.Rows(0)("address2").ToString()) & ""
                            If Not IsDBNull(dtIpDetail.Rows(0)("address3")) Then
                                ' address3 is appended after a comma only when it is non-empty.
                                ' For example, address2 "Town" and address3 "District" give
                                ' "Town,District".
                                PatInfo += "" & HttpUtility.HtmlEncode(IIf(dtIpDetail.Rows(0)("address3") = "", "", "," & dtIpDetail.Rows(0)("address3"))) & "</strong>"
                            End If
                            PatInfo += "</td>"
                        Else
                            PatInfo += "<td><strong>" & HttpUtility.HtmlEncode(StrConv(dtIpDetail.Rows(0)("address2"), VbStrConv.ProperCase)) & ""
                            If Not IsDBNull(dtIpDetail.Rows(0)("address3")) Then
                                PatInfo += "" & HttpUtility.HtmlEncode(IIf(dtIpDetail.Rows(0)("address3") = "", "", "," & StrConv(dtIpDetail.Rows(0)("address3"), VbStrConv.ProperCase))) & "</strong>"
                            End If
                            PatInfo += "</td>"
                        End If
                    Else
                        If Request("SidePanel") = "Y" Then
                            PatInfo += "<td colspan='1'><strong></strong></td>"
                        Else
                            PatInfo += "<td><strong></strong></td>"
                        End If
                    End If
                    PatInfo += "<td bgcolor='#F5F5F5' >Death Date</td>"
                    If Request("DateOnly") = "Y" Then
                        PatInfo += "<td colspan='1'><strong>" & genfunc.GetDateString(DtathDate, "dd/MM/yyyy") & "</strong></td>"
                    Else
                        PatInfo += "<td colspan='1'><strong>" & genfunc.GetDateString(DtathDate, "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                    End If

                End If

                ' This row pairs the second and third address lines with the discharge date when
                ' no death date was passed.
                If DtathDate = Nothing Then
                    PatInfo += "</tr>"
                    PatInfo += " <tr>"
                    PatInfo += "<td bgcolor='#F5F5F5' class='style1'></td>"
                    If Not IsDBNull(dtIpDetail.Rows(0)("address2")) Then

                        PatInfo += "<td colspan='1'><strong>" & HttpUtility.HtmlEncode(StrConv(dtIpDetail.Rows(0)("address2"), VbStrConv.ProperCase)) & ""
                        If Not IsDBNull(dtIpDetail.Rows(0)("address3")) Then
                            PatInfo += "" & HttpUtility.HtmlEncode(IIf(dtIpDetail.Rows(0)("address3") = "", "", "," & StrConv(dtIpDetail.Rows(0)("address3"), VbStrConv.ProperCase))) & "</strong>"
                        End If
                        PatInfo += "</td>"

                    Else
                        PatInfo += "<td colspan='1'><strong></strong></td>"
                    End If
                    PatInfo += "<td bgcolor='#F5F5F5'>Date of Discharge</td>"
                    ' With AprvDateAsDisDate, the approval date is preferred, then disdate, then
                    ' an empty cell. If the lookup returns no rows, no date cell is written.
                    If AprvDateAsDisDate = True Then
                        ' The lookup is keyed by the request's Pt_No and the IP number from the
                        ' detail row, with the remaining filters left blank.
                        DsIpDischarge = IpdBLL.GetDischargeDate(Request("Pt_No").ToString(), dtIpDetail.Rows(0)("IP_NO").ToString(), "", "", "")
                        If DsIpDischarge.Rows.Count > 0 Then
                            If Not IsDBNull(DsIpDischarge.Rows(0)("ApprovDate")) Then
                                If Request("SidePanel") = "Y" Or Request("DateOnly") = "Y" Then
                                    PatInfo += "<td><strong>" & genfunc.GetDateString(DsIpDischarge.Rows(0)("ApprovDate"), "dd/MM/yyyy") & "</strong></td>"
                                Else
                                    PatInfo += "<td><strong>" & genfunc.GetDateString(DsIpDischarge.Rows(0)("ApprovDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                                End If
                            ElseIf Not IsDBNull(DsIpDischarge.Rows(0)("disdate")) Then
                                If Request("SidePanel") = "Y" Or Request("DateOnly") = "Y" Then
                                    PatInfo += "<td><strong>" & genfunc.GetDateString(DsIpDischarge.Rows(0)("disdate"), "dd/MM/yyyy") & "</strong></td>"
                                Else
                                    PatInfo += "<td><strong>" & genfunc.GetDateString(DsIpDischarge.Rows(0)("disdate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                                End If
                            Else
                                PatInfo += "<td><strong></strong></td>"
                            End If
                        End If
                    Else
                        ' The default path takes the admission's own DischargeDate first. The
                        ' discharge lookup runs only when that is null.
                        If Not IsDBNull(dtIpDetail.Rows(0)("DischargeDate")) Then
                            If Request("SidePanel") = "Y" Or Request("DateOnly") = "Y" Then
                                PatInfo += "<td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("DischargeDate"), "dd/MM/yyyy") & "</strong></td>"
                            Else
                                PatInfo += "<td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("DischargeDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                            End If
                        Else
                            DsIpDischarge = IpdBLL.GetDischargeDate(Request("Pt_No").ToString(), dtIpDetail.Rows(0)("IP_NO").ToString(), "", "", "")
                            ' This lookup checks for Nothing and for zero rows before reading
                            ' disdate, and falls back to an empty cell.
                            If Not DsIpDischarge Is Nothing AndAlso DsIpDischarge.Rows.Count > 0 AndAlso Not IsDBNull(DsIpDischarge.Rows(0)("disdate")) Then
                                If Request("SidePanel") = "Y" Or Request("DateOnly") = "Y" Then
                                    PatInfo += "<td><strong>" & genfunc.GetDateString(DsIpDischarge.Rows(0)("disdate"), "dd/MM/yyyy") & "</strong></td>"
                                Else
                                    PatInfo += "<td><strong>" & genfunc.GetDateString(DsIpDischarge.Rows(0)("disdate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                                End If
                            Else
                                PatInfo += "<td><strong></strong></td>"
                            End If
                        End If

                    End If
                End If

                ' The mobile row's right-hand pair depends on DispDDate, then ShowAdmDoc, and
                ' otherwise holds two blank shaded cells.
                PatInfo += "</tr>"
                PatInfo += " <tr>"
                PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Mobile No</td>"

                If Not IsDBNull(dtIpDetail.Rows(0)("PTC_MOBILE")) Then
                    PatInfo += " <td><strong>" & HttpUtility.HtmlEncode(dtIpDetail.Rows(0)("PTC_MOBILE").ToString()) & "</strong></td>"
                Else
                    PatInfo += " <td><strong></strong></td>"
                End If
                ' DispDDate=Y shows the bill date. When a check-out date also exists, it goes on
                ' an extra row padded with two empty cells so it lines up under the bill date.
                ' Without a bill date, the check-out date takes the bill date's place in this row.
                If Request("DispDDate") = "Y" Then
                    If Not IsDBNull(dtIpDetail.Rows(0)("BillDate")) Then
                        PatInfo += "<td bgcolor='#F5F5F5'>Date of Discharge Bill </td>"
                        PatInfo += " <td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("BillDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                        PatInfo += "</tr>"
                        If Not IsDBNull(dtIpDetail.Rows(0)("ActualReleaseDate")) Then
                            PatInfo += " <tr>"
                            PatInfo += "<td><strong></strong></td>"
                            PatInfo += "<td><strong></strong></td>"
                            PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Date of Check out</td>"
                            PatInfo += " <td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("ActualReleaseDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                            PatInfo += "</tr>"
                        End If
                    ElseIf Not IsDBNull(dtIpDetail.Rows(0)("ActualReleaseDate")) Then
                        PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Date of Check out</td>"
                        PatInfo += " <td><strong>" & genfunc.GetDateString(dtIpDetail.Rows(0)("ActualReleaseDate"), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                        PatInfo += "</tr>"
                    Else
                        PatInfo += "<td bgcolor='#F5F5F5' class='style1'></td>"
                        PatInfo += "<td bgcolor='#F5F5F5' class='style1'></td>"
                        PatInfo += "</tr>"
                    End If
                ElseIf Request("ShowAdmDoc") = "Y" Then
                    PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Admitting Doctor</td>"
                    ' The doctor name is prefixed with "Dr." and written as returned.
                    PatInfo += "<td><strong>" & "Dr." & dtIpDetail.Rows(0)("DoctorName") & "</strong></td>"
                    PatInfo += "</tr>"
                Else
                    PatInfo += "<td bgcolor='#F5F5F5' class='style1'></td>"
                    PatInfo += "<td bgcolor='#F5F5F5' class='style1'></td>"
                    PatInfo += "</tr>"
                End If

                ' Request returns a string or Nothing, never DBNull, so only the MLC=Y test below
                ' decides whether this row appears.
                If Not IsDBNull(Request("MLC")) Then
                    If Request("MLC") = "Y" Then

                        PatInfo += " <tr>"
                        PatInfo += "<td bgcolor='#F5F5F5' class='style1'>Ward/Bed</td>"
                        ' Ward and bed are joined with " / ". For example, "Ward A" and "12" give
                        ' "Ward A / 12". A null station with bed 12 gives " / 12", and if both are
                        ' null the cell is empty.
                        Dim NursBed As String = ""
                        If Not IsDBNull(dtIpDetail.Rows(0)("NursingStation")) Then
                            NursBed = (dtIpDetail.Rows(0)("NursingStation"))
                        End If

                        If Not IsDBNull(dtIpDetail.Rows(0)("BedNo")) Then
                            NursBed = NursBed & " / " & dtIpDetail.Rows(0)("BedNo")
                        End If
                        If NursBed <> "" Then
                            PatInfo += " <td><strong>" & NursBed & "</strong></td>"
                        Else
                            PatInfo += " <td><strong></strong></td>"
                        End If
                        PatInfo += "<td bgcolor='#F5F5F5'>MLC No</td>"
                        'Added Check for Previd Prev LOad Resume
                        If Request("CallFrom") = "WEDISCH" And Not Request("Call") = "PREVLOAD" Then
                            ' The MLC number comes from the hidden IP number on the WEDISCH path
                            ' and from the detail row otherwise.
                            DsIpDischarge = IpdBLL.GetMLCNO(Request("Pt_No").ToString(), hidIpNo.Value)
                        Else
                            DsIpDischarge = IpdBLL.GetMLCNO(Request("Pt_No").ToString(), dtIpDetail.Rows(0)("IP_NO").ToString())

                        End If
                        If DsIpDischarge.Rows.Count > 0 Then
                            Dim ptc_mlcno As String = ""
                            ' A null MLCslno prints as an empty cell, and so does an empty lookup
                            ' result.
                            If Not IsDBNull(DsIpDischarge.Rows(0)("MLCslno")) Then
                                ptc_mlcno = DsIpDischarge.Rows(0)("MLCslno")
                            End If
                            If Request("SidePanel") = "Y" Then
                                PatInfo += "<td><strong>" & (ptc_mlcno) & "</strong></td>"
                            Else
                                PatInfo += "<td><strong>" & (ptc_mlcno) & "</strong></td>"
                            End If


                        Else
                            PatInfo += "<td><strong></strong></td>"
                        End If
                        PatInfo += "</tr>"

                    End If
                End If
                ' The table is closed only when a detail row was found.
                PatInfo += "</tbody></table>"

            End If
            Return PatInfo

        Catch ex As Exception
            ' The method name, message and raw URL are logged. Nothing is returned instead of
            ' markup, and StringBuilder.AppendLine in the caller then adds only a line break.
            genfunc.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return Nothing
        End Try

    End Function

End Class
