Namespace Cylaza.Sysatro.CAS.Domain

    ' The HTML of a discharge summary's lab results and radiology reports: those of the summary's admission.
    Public Class LabResultBLL

        ' The lab results of patient ptNo in the admission of summary dsSlno, one heading per report (test,
        ' sample number and report time), a row per parameter (result, units, normal range). Request flags
        ' ("Y" = on): hideOtherInHead prints the test name alone in a report's heading; hideRepeatHead prints
        ' the column heading row once instead of under every report; showInterpret adds a parameter's
        ' interpretation, informedRemark whom it was informed to. No results: "". The other arguments,
        ' the doctor and the admission dates included (the summary already names the admission), have no effect.
        Public Function LoadLabResult(ByVal doCode As String, ByVal ptNo As String, ByVal dsSlno As String, ByVal ipNo As String, ByVal admitDate As String, ByVal ipDate As String, ByVal fromDate As String, ByVal toDate As String, ByVal opIp As String, ByVal testCode As String, ByVal callFrom As String, ByVal moduleCode As String, ByVal sampleNo As String, ByVal hideOtherInHead As String, ByVal resultType As String, ByVal labCode As String, ByVal formCode As String, ByVal userCode As String, ByVal viewType As String, ByVal htmlReport As String, ByVal forPrint As Boolean, ByVal forPdf As Boolean, ByVal reportNo As String, ByVal informedRemark As String, ByVal showInterpret As String, ByVal hideRepeatHead As String) As System.Text.StringBuilder
            Dim sb As New System.Text.StringBuilder
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT sample_no, lrd_date, test_name, parameter_name, result, units, normal_range, interpretation, informed_remark" &
                                                               " FROM lab_result WHERE pt_no = @p0 AND ip_no = (SELECT ip_no FROM discharge_summary WHERE ds_slno = CAST(NULLIF(@p1, '') AS bigint))" &
                                                               " ORDER BY lrd_date, test_name, sample_no, lr_slno", ptNo, dsSlno)
            If dt.Rows.Count = 0 Then Return sb
            Dim sColumnHead As String = "<tr><td class='TableHead'>Test</td><td class='TableHead'>Result</td><td class='TableHead'>Units</td><td class='TableHead'>Normal Range</td></tr>"
            Dim sReport As String = Nothing
            sb.AppendLine("<div Class='DisHead'>Lab Results</div>")
            sb.AppendLine("<table class='TableData LabResult' style='width:100%;'>")
            If hideRepeatHead = "Y" Then sb.AppendLine(sColumnHead)
            For Each dr As DataRow In dt.Rows
                Dim sThis As String = dr("test_name") & "|" & dr("sample_no") & "|" & CDate(dr("lrd_date")).Ticks
                If sThis <> sReport Then
                    sReport = sThis
                    Dim sHead As String = System.Web.HttpUtility.HtmlEncode(dr("test_name").ToString)
                    If hideOtherInHead <> "Y" Then
                        If Not IsDBNull(dr("sample_no")) Then sHead &= " &nbsp; Sample No : " & System.Web.HttpUtility.HtmlEncode(dr("sample_no").ToString)
                        sHead &= " &nbsp; Reported : " & CDate(dr("lrd_date")).ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    sb.AppendLine("<tr><th colspan='4' class='LabHead' style='text-align:left;'>" & sHead & "</th></tr>")
                    If hideRepeatHead <> "Y" Then sb.AppendLine(sColumnHead)
                End If
                sb.AppendLine("<tr><td class='TableData'>" & Enc(dr("parameter_name")) & "</td><td class='TableData'>" & Enc(dr("result")) & "</td><td class='TableData'>" & Enc(dr("units")) & "</td><td class='TableData'>" & Enc(dr("normal_range")) & "</td></tr>")
                If showInterpret = "Y" AndAlso Not IsDBNull(dr("interpretation")) Then
                    sb.AppendLine("<tr><td class='TableData' colspan='4' style='white-space: pre-wrap;'>Interpretation : " & Enc(dr("interpretation")) & "</td></tr>")
                End If
                If informedRemark = "Y" AndAlso Not IsDBNull(dr("informed_remark")) Then
                    sb.AppendLine("<tr><td class='TableData' colspan='4'>Informed : " & Enc(dr("informed_remark")) & "</td></tr>")
                End If
            Next
            sb.AppendLine("</table>")
            Return sb
        End Function

        ' The radiology reports of patient ptNo in the admission of summary dsSlno: per report its examination,
        ' date and text. No reports: "". The other arguments have no effect (see LoadLabResult).
        Public Function LoadRadiologyResult(ByVal doCode As String, ByVal htmlReport As String, ByVal ipNo As String, ByVal fromDate As String, ByVal toDate As String, ByVal callFrom As String, ByVal opIp As String, ByVal examCode As String, ByVal reportNo As String, ByVal ptNo As String, ByVal dsSlno As String, ByVal showReport As String, ByVal userCode As String, ByVal viewType As String) As System.Text.StringBuilder
            Dim sb As New System.Text.StringBuilder
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT rrd_date, exam_name, report FROM radiology_report" &
                                                               " WHERE pt_no = @p0 AND ip_no = (SELECT ip_no FROM discharge_summary WHERE ds_slno = CAST(NULLIF(@p1, '') AS bigint))" &
                                                               " ORDER BY rrd_date, rr_slno", ptNo, dsSlno)
            If dt.Rows.Count = 0 Then Return sb
            sb.AppendLine("<div Class='DisHead'>Radiology Results</div>")
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<p><b>" & Enc(dr("exam_name")) & "</b> &nbsp; " & CDate(dr("rrd_date")).ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</p>")
                sb.AppendLine("<p style='text-align:justify;white-space: pre-wrap;word-break: break-word;'>" & Enc(dr("report")) & "</p>")
            Next
            Return sb
        End Function

        Private Shared Function Enc(ByVal value As Object) As String
            Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
        End Function

    End Class

End Namespace
