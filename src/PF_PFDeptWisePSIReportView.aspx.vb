Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Text
Imports System.Web

Partial Class PF_PFDeptWisePSIReportView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On the first request only, chooses which report to build from the Page value. The value is
    ''' upper-cased, so any casing matches. Postbacks render nothing new. The Page value must be
    ''' present, because ToUpper is called on it directly. A value matching neither case leaves the
    ''' report area as the markup defines it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim gFun As New GenFunction
        If Not IsPostBack Then
            Select Case Request("Page").ToUpper()
                Case "DEPTPSIREPORTVIEW"
                    loadReport()
                Case "YEARLYDEPTPSIREPORTVIEW"
                    loadYearlyReport()
            End Select
        End If
        ' Runs after any report has been written, on first loads and postbacks alike, so the
        ' report HTML is already built by the time this call is made.
        gFun.CheckSession()
    End Sub
#Region "Function"

    ''' <summary>
    ''' Turns the yearly rows into a multi-series column chart with one category per distinct group
    ''' and subgroup pair and twelve series, one per month. Each value is that pair's average for
    ''' the month. Returns a div holding the chart script. With no rows it returns only the closing
    ''' div tag. After an exception the error is logged and the caller receives Nothing, since
    ''' retString is assigned only at the end of the Try.
    ''' </summary>
    Private Function LoadYearlyGraph(ByVal _dt As DataTable) As String
        Dim Clfun As New ClassDbFunctions
        Dim EmrBll As New EMRItemBLL
        Dim output As StringBuilder = New StringBuilder()
        Dim builder As StringBuilder = New StringBuilder()
        Dim OpConDto As New OpConsultDto
        Dim OpConsultBllObj As New OpConsultBLL
        Dim retString As String
        Dim HospSettingsDto As New HospitalSettingsDto
        Dim HospSettingsBllObj As New SettingsBLL
        Dim VitalsBllObj As VitalsBLL
        Try
            VitalsBllObj = New VitalsBLL
            If _dt.Rows.Count > 0 Then
                ' The div id divChart must match the sDivId passed to GetChart below, because the
                ' script renders the chart into the element with that id.
                output.AppendLine("<div class='DashContent' ID='divChart' style='width:auto;height:400px !important'>")
                Dim singleFusionChart As String = ""
                ' The twelve series strings are named out of step with the months: forthQ_dataset
                ' holds April, Four_dataset May, and so on up to Eleven_dataset for December, as
                ' set where each gets its opening tag.
                Dim firstQ_dataset As String = ""
                Dim secondQ_dataset As String = ""
                Dim thirdQ_dataset As String = ""
                Dim forthQ_dataset As String = ""
                Dim Four_dataset As String = ""
                Dim Five_dataset As String = ""
                Dim Six_dataset As String = ""
                Dim Seven_dataset As String = ""
                Dim Eight_dataset As String = ""
                Dim Nine_dataset As String = ""
                Dim Ten_dataset As String = ""
                Dim Eleven_dataset As String = ""

                ' Shared chart attributes, spliced into the opening graph tag.
                Dim FusionChartStyle As String = "useRoundEdges='1'  bgColor='FFFFFF,FFFFFF' showBorder='0' "

                If _dt.Rows.Count <> 0 Then
                    Dim dv As DataView
                    ' SubGroup is created just above, so its column check always passes. It gets
                    ' one row per pair, holding the two descriptions and then the twelve monthly
                    ' averages in month order, which the positional Rows.Add below relies on.
                    Dim SubGroup As New DataTable
                    If SubGroup.Columns.Count = 0 Then
                        SubGroup.Columns.Add("GRC_DESC")
                        SubGroup.Columns.Add("SGC_DESC")
                        SubGroup.Columns.Add("JAN")
                        SubGroup.Columns.Add("FEB")
                        SubGroup.Columns.Add("MAR")
                        SubGroup.Columns.Add("APR")
                        SubGroup.Columns.Add("MAY")
                        SubGroup.Columns.Add("JUN")
                        SubGroup.Columns.Add("JUL")
                        SubGroup.Columns.Add("AUG")
                        SubGroup.Columns.Add("SEP")
                        SubGroup.Columns.Add("OCT")
                        SubGroup.Columns.Add("NOV")
                        SubGroup.Columns.Add("DEC")
                    End If
                    Dim dtGrp As New DataTable
                    dv = _dt.DefaultView
                    ' Distinct is true, so each group and subgroup pair appears once, in the order
                    ' it first occurs in the source rows. For example rows (A, X), (A, X), (A, Y)
                    ' give two pairs, (A, X) then (A, Y).
                    dtGrp = dv.ToTable(True, "GRC_DESC", "SGC_DESC")
                    For j = 0 To dtGrp.Rows.Count - 1
                        ' Each month column is averaged over the source rows matching both
                        ' descriptions. Single quotes are doubled so a description containing an
                        ' apostrophe stays a valid filter literal. For example two rows of one
                        ' pair with JAN values 80 and 90 give a JAN average of 85.
                        SubGroup.Rows.Add(dtGrp.Rows(j).Item(0).ToString(), dtGrp.Rows(j).Item(1).ToString(), _
                                          _dt.Compute("Avg(JAN)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(FEB)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(MAR)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(APR)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                         _dt.Compute("Avg(MAY)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(JUN)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(JUL)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(AUG)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(SEP)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(OCT)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                         _dt.Compute("Avg(NOV)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"), _
                                          _dt.Compute("Avg(DEC)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"))
                    Next
                    ' Opening graph tag. The chart shows category names, hides the values on the
                    ' columns and formats numbers with no decimals.
                    singleFusionChart = "<graph caption='PSI Charts' subcaption=''  xAxisName='Sub Groups' yAxisName='PSI' showNames='1' showValues='0' decimalPrecision='0' formatNumberScale='0'  " & FusionChartStyle & " >"
                    firstQ_dataset = "<dataset seriesName='January'>"
                    secondQ_dataset = "<dataset seriesName='February'>"
                    thirdQ_dataset = "<dataset seriesName='March'>"
                    forthQ_dataset = "<dataset seriesName='April'>"
                    Four_dataset = "<dataset seriesName='May'>"
                    Five_dataset = "<dataset seriesName='June'>"
                    Six_dataset = "<dataset seriesName='July'>"
                    Seven_dataset = "<dataset seriesName='August'>"
                    Eight_dataset = "<dataset seriesName='September'>"
                    Nine_dataset = "<dataset seriesName='October'>"
                    Ten_dataset = "<dataset seriesName='November'>"
                    Eleven_dataset = "<dataset seriesName='December'>"

                    ' The categories element and all twelve datasets are filled in the same loop,
                    ' so the nth set of each series lines up with the nth category label. Any
                    ' change must keep that one-to-one order.
                    singleFusionChart = singleFusionChart & "<categories >"
                    Dim subGrpdr As DataRow
                    For Each subGrpdr In SubGroup.Rows
                        ' Labels use only the upper-cased subgroup description, HTML-encoded so
                        ' characters such as & or < don't break the XML. Two groups sharing a
                        ' subgroup name therefore show identical labels.
                        singleFusionChart = singleFusionChart & "<category Label='" & HttpUtility.HtmlEncode(StrConv(CType(subGrpdr.Item("SGC_DESC"), String), VbStrConv.Uppercase)) & "'/>"
                        firstQ_dataset = firstQ_dataset & "<set value='" & subGrpdr.Item("JAN") & "' /> "
                        secondQ_dataset = secondQ_dataset & "<set value='" & subGrpdr.Item("FEB") & "' /> "
                        thirdQ_dataset = thirdQ_dataset & "<set value='" & subGrpdr.Item("MAR") & "' /> "
                        forthQ_dataset = forthQ_dataset & "<set value='" & subGrpdr.Item("APR") & "' /> "
                        Four_dataset = Four_dataset & "<set value='" & subGrpdr.Item("MAY") & "' /> "
                        Five_dataset = Five_dataset & "<set value='" & subGrpdr.Item("JUN") & "' /> "
                        Six_dataset = Six_dataset & "<set value='" & subGrpdr.Item("JUL") & "' /> "
                        Seven_dataset = Seven_dataset & "<set value='" & subGrpdr.Item("AUG") & "' /> "
                        Eight_dataset = Eight_dataset & "<set value='" & subGrpdr.Item("SEP") & "' /> "
                        Nine_dataset = Nine_dataset & "<set value='" & subGrpdr.Item("OCT") & "' /> "
                        Ten_dataset = Ten_dataset & "<set value='" & subGrpdr.Item("NOV") & "' /> "
                        Eleven_dataset = Eleven_dataset & "<set value='" & subGrpdr.Item("DEC") & "' /> "

                    Next
                    singleFusionChart = singleFusionChart & "</categories>"

                    firstQ_dataset = firstQ_dataset & "</dataset>"
                    secondQ_dataset = secondQ_dataset & "</dataset>"
                    thirdQ_dataset = thirdQ_dataset & "</dataset>"
                    forthQ_dataset = forthQ_dataset & "</dataset>"
                    Four_dataset = Four_dataset & "</dataset>"
                    Five_dataset = Five_dataset & "</dataset>"
                    Six_dataset = Six_dataset & "</dataset>"
                    Seven_dataset = Seven_dataset & "</dataset>"
                    Eight_dataset = Eight_dataset & "</dataset>"
                    Nine_dataset = Nine_dataset & "</dataset>"
                    Ten_dataset = Ten_dataset & "</dataset>"
                    Eleven_dataset = Eleven_dataset & "</dataset>"

                    ' The order of concatenation sets the series order, January first through
                    ' December last, placed after the categories element.
                    singleFusionChart = singleFusionChart & firstQ_dataset & secondQ_dataset & thirdQ_dataset & forthQ_dataset & Four_dataset & Five_dataset & Six_dataset & Seven_dataset & Eight_dataset & Nine_dataset & Ten_dataset & Eleven_dataset & "</graph>"

                    ' MSColumn2D draws grouped columns, one per month within each subgroup, at
                    ' full width and 250px high inside divChart.
                    output.AppendLine(GetChart("MSColumn2D", "100%", "250px", "divChart", singleFusionChart))

                End If
            End If
            ' The closing tag is appended even when there were no rows, so a successful call never
            ' returns an empty string.
            output.AppendLine("</div>")
            retString = output.ToString()
        Catch ex As Exception
            ' Logs the method name, the message and the raw request URL. The exception is not
            ' rethrown.
            Dim gFun As New GenFunction()
            gFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message() & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
        Return retString
    End Function
    ''' <summary>
    ''' Same flow as LoadYearlyGraph but with a single PSI series: one category per distinct group
    ''' and subgroup pair, valued at the average PSI of that pair's rows. Returns the div and chart
    ''' script, only the closing div tag when there are no rows, and Nothing if an exception was
    ''' logged.
    ''' </summary>
    Private Function Load_Graph(ByVal _dt As DataTable) As String
        Dim Clfun As New ClassDbFunctions
        Dim EmrBll As New EMRItemBLL
        Dim output As StringBuilder = New StringBuilder()
        Dim builder As StringBuilder = New StringBuilder()
        Dim OpConDto As New OpConsultDto
        Dim OpConsultBllObj As New OpConsultBLL
        Dim retString As String
        Dim HospSettingsDto As New HospitalSettingsDto
        Dim HospSettingsBllObj As New SettingsBLL
        Dim VitalsBllObj As VitalsBLL
        Try
            VitalsBllObj = New VitalsBLL
            If _dt.Rows.Count > 0 Then

                ' Unlike the yearly chart div, no height is forced here; the chart itself is drawn
                ' 250px high.
                output.AppendLine("<div class='DashContent' ID='divChart' style='width:auto;'>")
                Dim singleFusionChart As String = ""
                Dim dataset As String = ""

                Dim FusionChartStyle As String = "useRoundEdges='1'  bgColor='FFFFFF,FFFFFF' showBorder='0' "

                If _dt.Rows.Count <> 0 Then
                    Dim dv As DataView
                    Dim SubGroup As New DataTable
                    If SubGroup.Columns.Count = 0 Then
                        SubGroup.Columns.Add("GRC_DESC")
                        SubGroup.Columns.Add("SGC_DESC")
                        SubGroup.Columns.Add("PSI")
                    End If
                    Dim dtGrp As New DataTable
                    dv = _dt.DefaultView
                    dtGrp = dv.ToTable(True, "GRC_DESC", "SGC_DESC")
                    For j = 0 To dtGrp.Rows.Count - 1
                        ' Average PSI over the rows matching both descriptions, with apostrophes
                        ' doubled for the filter. For example PSI values 70, 80 and 90 for one
                        ' pair give 80.
                        SubGroup.Rows.Add(dtGrp.Rows(j).Item(0).ToString(), dtGrp.Rows(j).Item(1).ToString(), _
                                           _dt.Compute("Avg(PSI)", "GRC_DESC='" & dtGrp.Rows(j).Item(0).ToString.Replace("'", "''") & "' AND SGC_DESC='" & dtGrp.Rows(j).Item(1).ToString.Replace("'", "''") & "'"))
                    Next
                    singleFusionChart = "<graph caption='PSI Charts' subcaption=''  xAxisName='Sub Groups' yAxisName='PSI' showNames='1' showValues='0' decimalPrecision='0' formatNumberScale='0'  " & FusionChartStyle & " >"
                    dataset = "<dataset seriesName='Patient Satisfaction Index'>"
                    singleFusionChart = singleFusionChart & "<categories >"
                    Dim subGrpdr As DataRow
                    ' Writes one category label and one set per SubGroup row in the same pass,
                    ' keeping labels and values aligned.
                    For Each subGrpdr In SubGroup.Rows
                        singleFusionChart = singleFusionChart & "<category Label='" & HttpUtility.HtmlEncode(StrConv(CType(subGrpdr.Item("SGC_DESC"), String), VbStrConv.Uppercase)) & "'/>"
                        dataset = dataset & "<set value='" & subGrpdr.Item("PSI") & "' /> "
                    Next
                    singleFusionChart = singleFusionChart & "</categories>"
                    dataset = dataset & "</dataset>"
                    singleFusionChart = singleFusionChart & dataset & "</graph>"
                    ' Same chart type and size as the yearly chart, with one column per subgroup.
                    output.AppendLine(GetChart("MSColumn2D", "100%", "250px", "divChart", singleFusionChart))
                End If
            End If
            output.AppendLine("</div>")
            retString = output.ToString()
        Catch ex As Exception
            Dim gFun As New GenFunction()
            gFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message() & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
        Return retString
    End Function

    ''' <summary>
    ''' Wraps chart XML in an inline script that builds and renders a FusionCharts chart. It expects
    ''' the FusionCharts script to be loaded on the page already. Every call uses the chart id
    ''' ChartId_flash and the script variable name chart.
    ''' </summary>
    Private Function GetChart(ByVal sChartType As String, ByVal sWidth As String, ByVal sHeight As String, ByVal sDivId As String, ByVal sXml As String) As String
        Dim str_final As String
        Dim str_Scr As String
        str_Scr = ""
        str_Scr = "<script type='text/javascript'>  "
        ' Selects the JavaScript renderer before the chart object is created.
        str_Scr = str_Scr & "FusionCharts.setCurrentRenderer('javascript');"
        str_Scr = str_Scr & "var chart = new FusionCharts('" & sChartType & "', 'ChartId_flash', '" & sWidth & "', '" & sHeight & "', '0', '1');"
        ' JavaScriptStringEncode escapes quotes and line breaks in the XML so it stays inside the
        ' double-quoted script literal.
        str_Scr = str_Scr & "chart.setXMLData( """ & HttpUtility.JavaScriptStringEncode(sXml) & """ );"
        ' Renders into the element whose id is sDivId, which the callers open just before this
        ' script is appended.
        str_Scr = str_Scr & "chart.render('" & sDivId & "');"
        str_Scr = str_Scr & "</script>"
        str_final = str_Scr
        Return str_final
    End Function


#Region "Report"
    ''' <summary>
    ''' Builds the date-range report from the FromDate, Todate, Group, Form, TYPE and ViewMode
    ''' request values. It fetches the rows, fills the form summary, builds both the chart and a
    ''' grouped HTML table, then shows one of them in PSIREPORT according to ViewMode. Any exception
    ''' is logged and the page keeps whatever was set before it.
    ''' </summary>
    Private Sub loadReport()
        Dim Criteria As New Criteria()
        Dim dtDept As New DataTable
        Dim retStr As String = ""
        Dim mdls As New List(Of FeedBackFormDetlDto)
        Dim FeedBackObj As New PatientFeedBackBLL()
        Dim Main As New FeedBackFormDto
        Dim CriteriaObj As New Criteria
        Dim detl As New List(Of FeedBackFormDetlDto)
        Dim dtGrps As New DataTable
        Dim OpOrExcel As String = ""
        Dim flag As Boolean = False
        dtDept = New DataTable
        Dim dt As New DataTable
        Dim strFromDate As String = ""
        Dim sb As New StringBuilder
        Dim gFun As New GenFunction
        Dim PsiPerc As Double
        Dim TotCntPerc As Double
        Dim TotCnt As Double
        Dim TotPsi As Double
        Dim SearchList As String = ""
        sb.Append("")

        dtGrps = New DataTable
        dt = New DataTable

        TotCnt = 0
        TotPsi = 0
        PsiPerc = 0
        TotCntPerc = 0
        Try
            Dim Fdate, Tdate As Date
            Dim dt_singleChart As New DataTable
            ' FromDate must be present, since Trim is called on it. A blank FromDate, or one that
            ' doesn't parse as dd/MM/yyyy, falls back to today.
            If Request("FromDate").Trim() = "" Then
                Fdate = Date.Today
            Else
                If ((gFun.ConvertToDate(Request("FromDate").Trim(), Fdate, "dd/MM/yyyy")) = False) Then
                    Fdate = Date.Today
                End If
            End If
            ' A blank or unparsable Todate falls back to Fdate, giving a one-day range. The two
            ' dates are neither compared nor reordered here.
            If (Request("Todate").Trim()) = "" Then
                Tdate = Fdate
            Else
                If (gFun.ConvertToDate(Request("Todate").Trim(), Tdate, "dd/MM/yyyy")) = False Then
                    Tdate = Fdate
                End If
            End If
            Dim Flg As String = ""
            Dim FrmCode As String
            Dim GrpCode As String = Request("Group")
            Dim EntryType As String = ""
            Dim IpOp As String = ""

            ' A Group value of ..All.. becomes an empty group code with Flg set to All. Likewise a
            ' Form value of ..All.. gives an empty form code with EntryType All. Both pairs go to
            ' the data layer as given.
            If Request("Group") = "..All.." Then
                Flg = "All"
                GrpCode = ""
            End If
            If Request("Form") = "..All.." Then
                EntryType = "All"
                FrmCode = ""
            Else
                FrmCode = Request("Form")
            End If

            ' The returned rows carry the GRC_DESC, SGC_DESC, PFC_OPTION, PSI and FBORDER columns
            ' that the steps below read.
            dt_singleChart = FeedBackObj.GetDeptWisePSIReport(Fdate, Tdate, Request("TYPE"), GrpCode, Flg, FrmCode, EntryType)
            ' The summary is written to SummaryDiv before, and regardless of, the view mode. The
            ' chart HTML is also built even when the list view is chosen.
            PageCount(FrmCode, Fdate, Tdate, GrpCode, Request("TYPE"))
            retStr = Load_Graph(dt_singleChart)

            If dt_singleChart.Rows.Count > 0 And Not IsNothing(dt_singleChart) Then
                flag = True
                Dim dtGroup As New DataTable
                Dim dv = dt_singleChart.DefaultView
                ' Distinct group descriptions, one table section each, in the order they first
                ' occur.
                dtGroup = dv.ToTable(True, "GRC_DESC")
                Dim grdr As DataRow
                Dim dtsubGrp As New DataTable
                Dim dtOpt As New DataTable
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                sb.AppendLine("<tr>")
                sb.AppendLine("        <th colspan='2' style='text-align: left;'  align='center'>Sub Group / Options</th>")
                sb.AppendLine("        <th style='width:4%;text-align: left;'> PSI % </th>")
                sb.AppendLine("</tr>")
                Dim grpCount As Integer = 0

                If (dtGroup.Rows.Count > 0) Then
                    grpCount = grpCount + 1
                    For Each grdr In dtGroup.Rows
                        ' Each group came from these same rows, so Select always finds at least
                        ' one row and CopyToDataTable has rows to copy. The rows are sorted by
                        ' FBORDER ascending, which also fixes the later subgroup and option order.
                        dtsubGrp = dt_singleChart.Select("GRC_DESC='" & grdr.Item("GRC_DESC").ToString.Replace("'", "''") & "'", ("FBORDER ASC")).CopyToDataTable
                        If (Request("TYPE") = "I") Then
                            sb.AppendLine("<tr  style='background-color:#BDAEAE; font-weight:bold;  font-size:16px;'>")
                            sb.AppendLine("<td  colspan='2'>" & grdr.Item("GRC_DESC").ToString().ToUpper() & "</td>")
                            sb.AppendLine("<td style='text-align:left;'>" & If(IsDBNull(dtsubGrp.Compute("AVG(PSI)", "")), "", Math.Round(dtsubGrp.Compute("AVG(PSI)", ""), 2)) & "</td>")
                            sb.AppendLine("</tr>")
                        End If
                        If (dtsubGrp.Rows.Count > 0) Then
                            Dim dtsubGroup As New DataTable
                            Dim dvsubGroup = dtsubGrp.DefaultView
                            ' Distinct subgroups in FBORDER order, since dtsubGrp was sorted.
                            dtsubGroup = dvsubGroup.ToTable(True, "SGC_DESC")
                            Dim subGrouprRow As DataRow
                            For Each subGrouprRow In dtsubGroup.Rows
                                ' No sort is given, so the option rows keep the FBORDER order of
                                ' dtsubGrp. The subgroup came from these rows, so at least one row
                                ' matches.
                                dtOpt = dtsubGrp.Select("SGC_DESC='" & subGrouprRow.Item("SGC_DESC").ToString.Replace("'", "''") & "'").CopyToDataTable
                                If (Request("TYPE") = "I") Then
                                    sb.AppendLine("<tr  style='background-color:#dddddd; font-weight:bold; font-size:15px;'>")
                                    sb.AppendLine("<td> Sl# </td> ")
                                    sb.AppendLine("<td >" & subGrouprRow.Item("SGC_DESC").ToString().ToUpper() & "</td>")
                                    ' The subgroup average is rounded to a whole number, unlike
                                    ' the two decimals of the group row. For example options at
                                    ' 72.4 and 85.6 give 79.
                                    sb.AppendLine("<td style='text-align:left;'>" & If(IsDBNull(dtOpt.Compute("AVG(PSI)", "")), "", Math.Round(dtOpt.Compute("AVG(PSI)", ""), 0)) & "</td>")
                                    sb.AppendLine("</tr>")
                                End If
                                ' The serial number restarts at 1 in each subgroup.
                                Dim ctr As Integer = 0
                                Dim optRow As DataRow
                                For Each optRow In dtOpt.Rows
                                    ctr = ctr + 1
                                    sb.AppendLine("<tr  style='background-color:#ffffff;'>")
                                    sb.AppendLine("<td>" & ctr & "</td> ")
                                    sb.AppendLine("<td >" & optRow.Item("PFC_OPTION").ToString() & "</td>")
                                    ' A DBNull PSI shows as an underscore, where the heading rows
                                    ' show blank. Other values are rounded to whole numbers.
                                    sb.AppendLine("<td style='text-align:left;'>" & If(IsDBNull(optRow.Item("PSI")), "_", Math.Round(optRow.Item("PSI"), 0)) & "</td>")
                                    sb.AppendLine("</tr>")
                                Next
                            Next
                        End If
                    Next
                End If
                sb.AppendLine("</table>")
                If flag Then

                    ' ViewMode List shows the table and Graph shows the chart. Any other value
                    ' leaves PSIREPORT unchanged, although SummaryDiv is already filled.
                    If Request("ViewMode") = "List" Then
                        PSIREPORT.InnerHtml = sb.ToString()
                    ElseIf (Request("ViewMode") = "Graph") Then
                        PSIREPORT.InnerHtml = retStr
                    End If


                Else
                    PSIREPORT.InnerHtml = "<br /><div class='cssNoContent'>There is no Records..</div>"
                End If
            Else
                ' Reached when the query returns no rows.
                PSIREPORT.InnerHtml = "<br /><div class='cssNoContent'>There is no Records.</div>"
            End If
        Catch ex As Exception
            gFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message() & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

#End Region

#Region "Yearlyreport"
    ''' <summary>
    ''' Yearly counterpart of loadReport. It reads the year, Group, Form, TYPE and ViewMode values
    ''' and fetches rows carrying one column per month. It then fills the form summary, builds the
    ''' chart and a table with twelve month columns, and shows one of them in PSIREPORT by ViewMode.
    ''' Exceptions are logged only.
    ''' </summary>
    Private Sub loadYearlyReport()
        Dim Criteria As New Criteria()
        Dim dt As New DataTable
        Dim retStr As String = ""
        Dim mdls As New List(Of FeedBackFormDetlDto)
        Dim FeedBackObj As New PatientFeedBackBLL()
        Dim Main As New FeedBackFormDto
        Dim sb As New StringBuilder
        Dim gFun As New GenFunction
        Dim TotalCnt(12) As Integer
        Dim TotalPsi(12) As Double
        Dim TotalPsiPerc(12) As Double
        Dim FlgCheckFormDetailsAvailableOrNot As Boolean = False
        Dim SearchList As String = ""
        sb.Append("")
        Try
            Dim flg As String = ""
            Dim Grp_Code As String = Request("Group")
            Dim OpOrIp As String = ""
            Dim FrmCode As String = ""
            ' Same ..All.. handling as the date-range report: an empty group code with flg set to
            ' All, and an empty form code with OpOrIp set to All.
            If Request("Group") = "..All.." Then
                flg = "All"
                Grp_Code = ""
            End If
            If Request("Form") = "..All.." Then
                OpOrIp = "All"
                FrmCode = ""
            Else
                FrmCode = Request("Form")
            End If
            ' The year value is passed on as the raw request string, without parsing or checking
            ' here.
            dt = FeedBackObj.GetYearlyDeptWisePSIReport(Request("year"), Request("TYPE"), Grp_Code, flg, FrmCode, OpOrIp)
            ' As in the date-range report, the summary is filled and the chart built before the
            ' view mode is checked.
            GetPageCountYear(FrmCode, Request("year"), Grp_Code, Request("TYPE"))
            retStr = LoadYearlyGraph(dt)
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                FlgCheckFormDetailsAvailableOrNot = True
                Dim dtGroup As New DataTable
                Dim dv = dt.DefaultView
                dtGroup = dv.ToTable(True, "GRC_DESC")
                Dim grpRow As DataRow
                Dim dtsubGrp As New DataTable
                Dim dtOpt As New DataTable
                ' The header has fourteen columns: two for the serial number and name, then JAN
                ' through DEC. Every row below follows that order.
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")
                sb.AppendLine("<tr>")
                sb.AppendLine("        <th  colspan='2' style='text-align: left;'  align='center'>Sub Group / Options</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>JAN</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>FEB</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>MAR</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>APR</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>MAY</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>JUN</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>JUL</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>AUG</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>SEP</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>OCT</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>NOV</th>")
                sb.AppendLine("        <th style='width:4%;text-align: center;' align='center'>DEC</th>")
                sb.AppendLine("</tr>")
                Dim ctrGrp As Integer = 0

                If (dtGroup.Rows.Count > 0) Then
                    ctrGrp = ctrGrp + 1
                    For Each grpRow In dtGroup.Rows
                        ' Rows of one group sorted by FBORDER. Each group came from dt itself, so
                        ' at least one row always matches.
                        dtsubGrp = dt.Select("GRC_DESC='" & grpRow.Item("GRC_DESC").ToString.Replace("'", "''") & "'", ("FBORDER ASC")).CopyToDataTable
                        ' For TYPE I, the group heading puts the upper-cased group name in one
                        ' cell and thirteen empty cells after it. Unlike the date-range report, no
                        ' group average is shown.
                        If (Request("TYPE") = "I") Then
                            sb.AppendLine("<tr  style='background-color:#BDAEAE; font-weight:bold;  font-size:16px;'>")
                            sb.AppendLine("<td colspn='2' >" & grpRow.Item("GRC_DESC").ToString().ToUpper() & "</td>")
                            sb.AppendLine("<td colspan='13'></td>")
                            sb.AppendLine("</tr>")
                        End If
                        If (dtsubGrp.Rows.Count > 0) Then
                            Dim dtsubGroup As New DataTable
                            Dim dvsubGroup = dtsubGrp.DefaultView
                            dtsubGroup = dvsubGroup.ToTable(True, "SGC_DESC")
                            Dim subGrouprRow As DataRow
                            For Each subGrouprRow In dtsubGroup.Rows
                                ' The empty sort string keeps the FBORDER order of dtsubGrp.
                                dtOpt = dtsubGrp.Select("SGC_DESC='" & subGrouprRow.Item("SGC_DESC").ToString.Replace("'", "''") & "'", "").CopyToDataTable
                                ' The subgroup heading averages each month over its option rows,
                                ' rounded to two decimals, and is blank when the average is
                                ' DBNull. For example JAN values 80 and 91 give 85.5.
                                If (Request("TYPE") = "I") Then
                                    sb.AppendLine("<tr  style='background-color:#dddddd; font-weight:bold; font-size:15px;'>")
                                    sb.AppendLine("<td> Sl# </td> ")
                                    sb.AppendLine("<td colspn='1' >" & subGrouprRow.Item("SGC_DESC").ToString().ToUpper() & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(JAN)", "")), "", Math.Round(dtOpt.Compute("AVG(JAN)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(FEB)", "")), "", Math.Round(dtOpt.Compute("AVG(FEB)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(MAR)", "")), "", Math.Round(dtOpt.Compute("AVG(MAR)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(APR)", "")), "", Math.Round(dtOpt.Compute("AVG(APR)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(MAY)", "")), "", Math.Round(dtOpt.Compute("AVG(MAY)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(JUN)", "")), "", Math.Round(dtOpt.Compute("AVG(JUN)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(JUL)", "")), "", Math.Round(dtOpt.Compute("AVG(JUL)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(AUG)", "")), "", Math.Round(dtOpt.Compute("AVG(AUG)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(SEP)", "")), "", Math.Round(dtOpt.Compute("AVG(SEP)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(OCT)", "")), "", Math.Round(dtOpt.Compute("AVG(OCT)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(NOV)", "")), "", Math.Round(dtOpt.Compute("AVG(NOV)", ""), 2)) & "</td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(dtOpt.Compute("AVG(DEC)", "")), "", Math.Round(dtOpt.Compute("AVG(DEC)", ""), 2)) & "</td>")
                                    sb.AppendLine("</tr>")
                                End If
                                ' Serial numbers restart at 1 for each subgroup.
                                Dim ctr As Integer = 0
                                Dim optRow As DataRow
                                For Each optRow In dtOpt.Rows
                                    ctr = ctr + 1
                                    sb.AppendLine("<tr  style='background-color:#ffffff;'>")
                                    sb.AppendLine("<td>" & ctr & "</td> ")
                                    sb.AppendLine("<td colspn='1' >" & optRow.Item("PFC_OPTION").ToString() & "</td>")
                                    ' Option rows show each month's value unrounded, in its string
                                    ' form, with an underscore for DBNull.
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("JAN")), "_", optRow.Item("JAN").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("FEB")), "_", optRow.Item("FEB").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("MAR")), "_", optRow.Item("MAR").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("APR")), "_", optRow.Item("APR").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("MAY")), "_", optRow.Item("MAY").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("JUN")), "_", optRow.Item("JUN").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("JUL")), "_", optRow.Item("JUL").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("AUG")), "_", optRow.Item("AUG").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("SEP")), "_", optRow.Item("SEP").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("OCT")), "_", optRow.Item("OCT").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("NOV")), "_", optRow.Item("NOV").ToString()) & " </td>")
                                    sb.AppendLine("<td style='text-align:center;'>" & If(IsDBNull(optRow.Item("DEC")), "_", optRow.Item("DEC").ToString()) & " </td>")
                                    sb.AppendLine("</tr>")
                                Next
                            Next
                        End If

                    Next
                End If
                sb.AppendLine("</table>")
                If FlgCheckFormDetailsAvailableOrNot Then

                    ' Same ViewMode choice as the date-range report; other values leave PSIREPORT
                    ' unchanged.
                    If Request("ViewMode") = "List" Then
                        PSIREPORT.InnerHtml = sb.ToString()
                    ElseIf (Request("ViewMode") = "Graph") Then
                        PSIREPORT.InnerHtml = retStr
                    End If
                Else
                    PSIREPORT.InnerHtml = "<br /><div class='cssNoContent'>There is no Records.</div>"
                End If
            Else
                PSIREPORT.InnerHtml = "<br /><div class='cssNoContent'>There is no Records.</div>"
            End If
        Catch ex As Exception
            gFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message() & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Fills SummaryDiv with one row per form, showing Fbc_Formname and FORMCOUNT from
    ''' GetPageCount. It is called with the same form code, dates, group code and TYPE as the
    ''' report. With no rows, SummaryDiv is left untouched.
    ''' </summary>
    Private Sub PageCount(ByVal FrmTypeID As String, ByVal Fdate As Date, ByVal Tdate As Date, ByVal GrpCode As String, ByVal IpOp As String)
        Dim dtPageCount As DataTable
        Dim FeedBackDeatilsObj As New PatientFeedBackBLL
        Dim gFun = New GenFunction
        dtPageCount = FeedBackDeatilsObj.GetPageCount(FrmTypeID, Fdate, Tdate, GrpCode, IpOp)
        If dtPageCount.Rows.Count > 0 Then
            Dim SummaryValue As New StringBuilder
            SummaryValue.AppendLine("<table class='CommonTable' style='width:30%; border:1px solid #ccc; padding:5px;'>")
            SummaryValue.AppendLine("<tr><td colspan='3' style='border-bottom:1px solid #ccc; padding-bottom:2px; padding:5px; font-size:15px; font-weight:bold;' > Form(s) Summary  ")
            SummaryValue.AppendLine("</td></tr>")
            For Each dr As DataRow In dtPageCount.Rows
                SummaryValue.AppendLine("<tr >")
                SummaryValue.AppendLine("<td style='padding:5px;'>" & dr.Item("Fbc_Formname") & "</td>")
                SummaryValue.AppendLine("<td style='text-align:right; padding:5px;'>" & dr.Item("FORMCOUNT") & "</td>")
                SummaryValue.AppendLine("</tr>")
            Next
            SummaryValue.AppendLine("</table>")
            SummaryDiv.InnerHtml = SummaryValue.ToString()
        End If
    End Sub
    ''' <summary>
    ''' Yearly version of PageCount. It builds the same summary table, but the counts come from
    ''' GetPageCountYear for the given year string, and with no rows SummaryDiv is left untouched.
    ''' </summary>
    Private Sub GetPageCountYear(ByVal FrmTypeID As String, ByVal Year As String, ByVal GrpCode As String, ByVal IpOp As String)
        Dim dtPageCount As DataTable
        Dim FeedBackDeatilsObj As New PatientFeedBackBLL
        Dim gFun = New GenFunction
        dtPageCount = FeedBackDeatilsObj.GetPageCountYear(FrmTypeID, Year, GrpCode, IpOp)
        If dtPageCount.Rows.Count > 0 Then
            Dim SummaryValue As New StringBuilder
            SummaryValue.AppendLine("<table class='CommonTable' style='width:30%; border:1px solid #ccc; padding:5px;'>")
            SummaryValue.AppendLine("<tr><td colspan='3' style='border-bottom:1px solid #ccc; padding-bottom:2px; padding:5px; font-size:15px; font-weight:bold;' > Form(s) Summary  ")
            SummaryValue.AppendLine("</td></tr>")
            For Each dr As DataRow In dtPageCount.Rows
                SummaryValue.AppendLine("<tr >")
                SummaryValue.AppendLine("<td style='padding:5px;'>" & dr.Item("Fbc_Formname") & "</td>")
                SummaryValue.AppendLine("<td style='text-align:right; padding:5px;'>" & dr.Item("FORMCOUNT") & "</td>")
                SummaryValue.AppendLine("</tr>")
            Next
            SummaryValue.AppendLine("</table>")
            SummaryDiv.InnerHtml = SummaryValue.ToString()
        End If
    End Sub

End Class
