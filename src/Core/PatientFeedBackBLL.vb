Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>The PSI reports: an option's PSI is the average score of its answers.</summary>
    Public Class PatientFeedBackBLL
        ''' <summary>
        ''' Every alias is double-quoted so that PostgreSQL keeps the upper case; unquoted, the
        ''' DataTable columns would come back named in lower case.
        ''' </summary>
        Private Const ReportColumns As String = "SELECT g.GRC_DESC AS ""GRC_DESC"", s.SGC_DESC AS ""SGC_DESC"", o.PFC_OPTION AS ""PFC_OPTION"", o.FBORDER AS ""FBORDER"""
        ''' <summary>
        ''' Inner joins drop any answer that lacks an entry, form, option, subgroup or group. A flag
        ''' equal to 'All' switches its filter off; any other flag keeps only rows whose code equals
        ''' the given one, and a Nothing code then matches no row.
        ''' </summary>
        Private Const ReportFrom As String = " FROM FB_ANSWER a JOIN FB_ENTRY e ON e.FBE_ID = a.FBE_ID JOIN FB_FORM f ON f.FBC_CODE = e.FBC_CODE" &
            " JOIN FB_OPTION o ON o.PFC_CODE = a.PFC_CODE JOIN FB_SUBGROUP s ON s.SGC_CODE = o.SGC_CODE JOIN FB_GROUP g ON g.GRC_CODE = s.GRC_CODE" &
            " WHERE f.FBC_TYPE = @type AND (@groupFlag = 'All' OR g.GRC_CODE = @groupCode) AND (@formFlag = 'All' OR f.FBC_CODE = @formCode)"
        ''' <summary>
        ''' PFC_CODE is grouped as well, so two options with the same text and order stay as two
        ''' rows; rows are sorted by group, then subgroup, then FBORDER.
        ''' </summary>
        Private Const ReportGroupBy As String = " GROUP BY g.GRC_DESC, s.SGC_DESC, o.PFC_CODE, o.PFC_OPTION, o.FBORDER ORDER BY g.GRC_DESC, s.SGC_DESC, o.FBORDER"
        ''' <summary>
        ''' Here an empty or Nothing formCode or groupCode means no filter, unlike the 'All' flags
        ''' above. An entry counts towards a group when at least one of its answers falls in that
        ''' group, and EXISTS makes it count once even with several such answers.
        ''' </summary>
        Private Const PageCountSql As String = "SELECT f.FBC_FORMNAME AS ""FBC_FORMNAME"", COUNT(*) AS ""FORMCOUNT"" FROM FB_ENTRY e JOIN FB_FORM f ON f.FBC_CODE = e.FBC_CODE" &
            " WHERE f.FBC_TYPE = @type AND (COALESCE(@formCode, '') = '' OR f.FBC_CODE = @formCode) AND (COALESCE(@groupCode, '') = '' OR EXISTS (SELECT 1" &
            " FROM FB_ANSWER a JOIN FB_OPTION o ON o.PFC_CODE = a.PFC_CODE JOIN FB_SUBGROUP s ON s.SGC_CODE = o.SGC_CODE WHERE a.FBE_ID = e.FBE_ID AND s.GRC_CODE = @groupCode))"
        ''' <summary>
        ''' Grouping by FBC_CODE keeps two forms that share a name as separate rows.
        ''' </summary>
        Private Const PageCountGroupBy As String = " GROUP BY f.FBC_CODE, f.FBC_FORMNAME ORDER BY f.FBC_FORMNAME"
        ''' <summary>
        ''' BETWEEN includes both bounds.
        ''' </summary>
        Private Const InRange As String = " AND e.FBE_DATE BETWEEN @fromDate AND @toDate"
        ''' <summary>
        ''' year is sent as text and cast in SQL, so a non-numeric year makes the query raise an
        ''' error instead of returning no rows.
        ''' </summary>
        Private Const InYear As String = " AND EXTRACT(YEAR FROM e.FBE_DATE) = CAST(@year AS integer)"

        ''' <summary>
        ''' PSI is the mean FBA_SCORE of the option's answers inside the range, rounded to 2 places;
        ''' for example, answers of 80 and 90 give 85.00.
        ''' </summary>
        Public Function GetDeptWisePSIReport(ByVal fromDate As Date, ByVal toDate As Date, ByVal type As String, ByVal groupCode As String, ByVal groupFlag As String, ByVal formCode As String, ByVal formFlag As String) As Data.DataTable
            Return New ClassDbFunctions().GetDataTable(ReportColumns & ", ROUND(AVG(a.FBA_SCORE), 2) AS ""PSI""" & ReportFrom & InRange & ReportGroupBy,
                New Dictionary(Of String, Object) From {{"type", type}, {"groupCode", groupCode}, {"groupFlag", groupFlag}, {"formCode", formCode}, {"formFlag", formFlag}, {"fromDate", fromDate}, {"toDate", toDate}})
        End Function

        ''' <summary>The same rows for a year, with the option's average in each month (JAN to DEC) in place of PSI.</summary>
        Public Function GetYearlyDeptWisePSIReport(ByVal year As String, ByVal type As String, ByVal groupCode As String, ByVal groupFlag As String, ByVal formCode As String, ByVal formFlag As String) As Data.DataTable
            ' Builds twelve filtered averages, one per month; a month in which the option has no
            ' answers gives NULL, which arrives as DBNull in the table.
            Dim months As String = ""
            For Each monthCode In "JAN FEB MAR APR MAY JUN JUL AUG SEP OCT NOV DEC".Split(" "c)
                ' TO_CHAR with 'MON' gives upper-case English abbreviations such as MAR, which
                ' match these literals. monthCode only ever comes from the fixed list, so it is
                ' concatenated straight into the SQL.
                months &= ", ROUND(AVG(a.FBA_SCORE) FILTER (WHERE TO_CHAR(e.FBE_DATE, 'MON') = '" & monthCode & "'), 2) AS """ & monthCode & """"
            Next
            ' The year filter takes the place of the date range; for example, scores of 80 and 90
            ' in March and 70 in May give an option MAR 85.00 and MAY 70.00, with NULL in every
            ' other month.
            Return New ClassDbFunctions().GetDataTable(ReportColumns & months & ReportFrom & InYear & ReportGroupBy,
                New Dictionary(Of String, Object) From {{"type", type}, {"groupCode", groupCode}, {"groupFlag", groupFlag}, {"formCode", formCode}, {"formFlag", formFlag}, {"year", year}})
        End Function

        ''' <summary>FBC_FORMNAME and FORMCOUNT, the filled-in forms of each form in the range.</summary>
        Public Function GetPageCount(ByVal formCode As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal groupCode As String, ByVal type As String) As Data.DataTable
            ' No flags are passed, because the empty-string checks inside PageCountSql decide
            ' whether the form and group filters apply.
            Return New ClassDbFunctions().GetDataTable(PageCountSql & InRange & PageCountGroupBy,
                New Dictionary(Of String, Object) From {{"type", type}, {"groupCode", groupCode}, {"formCode", formCode}, {"fromDate", fromDate}, {"toDate", toDate}})
        End Function

        ''' <summary>
        ''' Returns the same counts as GetPageCount, limited to entries whose FBE_DATE falls in the
        ''' given calendar year.
        ''' </summary>
        Public Function GetPageCountYear(ByVal formCode As String, ByVal year As String, ByVal groupCode As String, ByVal type As String) As Data.DataTable
            Return New ClassDbFunctions().GetDataTable(PageCountSql & InYear & PageCountGroupBy,
                New Dictionary(Of String, Object) From {{"type", type}, {"groupCode", groupCode}, {"formCode", formCode}, {"year", year}})
        End Function
    End Class
End Namespace
