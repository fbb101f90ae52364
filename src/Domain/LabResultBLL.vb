Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    ''' <summary>
    ''' Both public methods query the patient's results and hand the rows to RenderSection, which
    ''' returns ready HTML, or "" when there are none.
    ''' </summary>
    Public Class LabResultBLL
        'The patient's lab results from FromDate to ToDate (dd/MM/yyyy, either may be empty) as a section of the summary's HTML.
        Public Function LoadLabResult(ByVal DoCode As String, ByVal PtNo As String, ByVal DsSlno As String, ByVal IpNo As String, ByVal FromDate As String, ByVal ToDate As String,
                                      ByVal TestCode As String, ByVal SampleNo As String, ByVal DeptCode As String, ByVal GroupCode As String, ByVal CallFrom As String,
                                      ByVal ModuleCode As String, ByVal OrderNo As String, ByVal HideOtherInHead As String, ByVal PageName As String, ByVal ResultType As String,
                                      ByVal ScreenCode As String, ByVal VisitNo As String, ByVal ViewType As String, ByVal AbnormalOnly As String, ByVal IsPrint As Boolean,
                                      ByVal IsPopup As Boolean, ByVal SortField As String, ByVal SortOrder As String, ByVal SearchText As String, ByVal ShowGraph As String) As String
            ' The range is half-open: ToDate plus one day as the upper bound keeps results at any
            ' time on ToDate itself. An empty FromDate gives Date.MinValue, so there is no lower
            ' bound. An empty ToDate gives Date.MaxValue.Date less a day, so adding the day back
            ' cannot overflow. to_char formats the time in the database, whatever the server's
            ' culture.
            Dim dtResults As DataTable = DataHelper.GetDataTable("SELECT to_char(result_date, 'DD/MM/YYYY HH24:MI') AS resulttime, test_name, result_value, units, normal_range " &
                "FROM lab_result WHERE pt_no = @p0 AND result_date >= @p1 AND result_date < @p2 ORDER BY result_date, test_name",
                PtNo, ParseDate(FromDate, Date.MinValue), ParseDate(ToDate, Date.MaxValue.Date.AddDays(-1)).AddDays(1))
            Return RenderSection("Lab Results", New String() {"Date", "Test", "Result", "Units", "Normal Range"}, dtResults)
        End Function

        'The patient's radiology reports as a section of the summary's HTML.
        Public Function LoadRadiologyResult(ByVal DoCode As String, ByVal IsPrint As String, ByVal IpNo As String, ByVal FromDate As String, ByVal ToDate As String,
                                            ByVal StudyCode As String, ByVal OrderNo As String, ByVal DeptCode As String, ByVal VisitNo As String, ByVal PtNo As String,
                                            ByVal CallFrom As String, ByVal ShowReport As String, ByVal SortField As String, ByVal SortOrder As String) As String
            ' Unlike lab results, every report of the patient comes back, oldest first.
            Dim dtReports As DataTable = DataHelper.GetDataTable("SELECT to_char(report_date, 'DD/MM/YYYY HH24:MI') AS reporttime, study_name, report " &
                "FROM radiology_report WHERE pt_no = @p0 ORDER BY report_date", PtNo)
            Return RenderSection("Radiology Results", New String() {"Date", "Study", "Report"}, dtReports)
        End Function

        Private Function ParseDate(ByVal DateText As String, ByVal EmptyDate As Date) As Date
            ' Nothing and "" both give EmptyDate. A blank made of spaces does not; it goes on to
            ' ParseExact.
            If String.IsNullOrEmpty(DateText) Then
                Return EmptyDate
            End If
            ' Only the dd/MM/yyyy layout parses. A date written with dashes throws FormatException
            ' to the caller.
            Return Date.ParseExact(DateText, "dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End Function

        'A heading, then a row of the table for each of its rows, in the discharge summary's table style; "" for no rows.
        Private Function RenderSection(ByVal Heading As String, ByVal ColumnHeads() As String, ByVal dtRows As DataTable) As String
            Dim sHtml As New System.Text.StringBuilder("")
            ' Returns before any markup, so the caller can tell an empty section from a filled one
            ' and show its own message.
            If dtRows.Rows.Count = 0 Then
                Return ""
            End If
            sHtml.AppendLine("<table class='TableData FS11' style='width:100%;'>")
            sHtml.AppendLine("<tr style='height:20px'>")
            sHtml.AppendLine("<th Class='DisHead'>" & Heading & "</th>")
            sHtml.AppendLine("</tr>")
            sHtml.AppendLine("</Table>")
            sHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
            sHtml.AppendLine("<tr>")
            For Each strHead As String In ColumnHeads
                sHtml.AppendLine("<td class='TableHead'>" & strHead & "</td>")
            Next
            sHtml.AppendLine("</tr>")
            ' Cells follow the query's column order, not its names, so each SELECT list must match
            ' ColumnHeads. For example, resulttime, test_name, result_value, units, normal_range
            ' sit under Date, Test, Result, Units, Normal Range.
            For Each row As DataRow In dtRows.Rows
                sHtml.AppendLine("<tr>")
                For Each oValue As Object In row.ItemArray
                    ' HtmlEncode shows a value such as <5 as text. A NULL becomes an empty cell,
                    ' and pre-wrap keeps a report's line breaks.
                    sHtml.AppendLine("<td class='TableData' style='white-space: pre-wrap;'>" & HttpUtility.HtmlEncode(oValue.ToString()) & "</td>")
                Next
                sHtml.AppendLine("</tr>")
            Next
            sHtml.AppendLine("</Table>")
            Return sHtml.ToString()
        End Function
    End Class
End Namespace
