''' <summary>Drives PF/PFDeptWisePSIReportView.aspx over HTTP on the started site (./site.sh test), on feedback rows that the tests insert and remove.</summary>
Public Class PSIReportViewTests
    Implements IDisposable

    ''' <summary>
    ''' Climbs from the test binaries to the folder that holds src/web.config; both the connection
    ''' string and the error log are read from there, so the tests must share a machine with the
    ''' site.
    ''' </summary>
    Private Shared ReadOnly SiteFolder As String = FindSiteFolder()
    Private Shared ReadOnly PageUrl As String = If(Environment.GetEnvironmentVariable("PSI_SITE_URL"), "http://127.0.0.1:8080/PF/PFDeptWisePSIReportView.aspx")
    ''' <summary>
    ''' Seeded entries take ids 900001 to 900008, and RemoveRows deletes every entry and answer with
    ''' an id at or above 900001.
    ''' </summary>
    Private Const FirstEntryId As Integer = 900001
    ''' <summary>
    ''' LIKE pattern used by cleanup, which deletes every option, form, subgroup and group whose
    ''' code starts with XT; every seeded code uses that prefix.
    ''' </summary>
    Private Const CodePrefix As String = "XT%"

    ''' <summary>
    ''' xUnit creates a new instance for each test, so this constructor reseeds before every test.
    ''' It calls RemoveRows first so that rows left behind by a run that stopped before Dispose do
    ''' not cause duplicate inserts.
    ''' </summary>
    Public Sub New()
        Using connection = Open()
            RemoveRows(connection)
            ' Insert names no columns, so values must follow each table's column order.
            Insert(connection, "FB_GROUP", "XTG1", "Nursing Care")
            Insert(connection, "FB_GROUP", "XTG2", "Ward Services")
            Insert(connection, "FB_SUBGROUP", "XTS1", "Courtesy", "XTG1")
            Insert(connection, "FB_SUBGROUP", "XTS2", "Cleanliness", "XTG2")
            Insert(connection, "FB_GROUP", "XTG3", "Doctor's Care")
            Insert(connection, "FB_SUBGROUP", "XTS3", "Patient's Comfort", "XTG3")
            Insert(connection, "FB_FORM", "XTFI", "Inpatient Feedback", "I")
            Insert(connection, "FB_FORM", "XTFJ", "Discharge Feedback", "I")
            Insert(connection, "FB_FORM", "XTFO", "Outpatient Feedback", "O")
            ' Option values are code, text, FBORDER, subgroup and form. XTO1 and XTO3 share
            ' subgroup XTS1 but sit on forms of different types, so TYPE decides which of them
            ' appears under COURTESY.
            Insert(connection, "FB_OPTION", "XTO1", "Nurses were polite", 1, "XTS1", "XTFI")
            Insert(connection, "FB_OPTION", "XTO2", "Room was clean", 2, "XTS2", "XTFI")
            Insert(connection, "FB_OPTION", "XTO3", "Doctor explained", 1, "XTS1", "XTFO")
            ' XTO4 is on form XTFJ but shares subgroup XTS2 with XTO2, so CLEANLINESS mixes
            ' answers from two forms.
            Insert(connection, "FB_OPTION", "XTO4", "Bathroom clean", 1, "XTS2", "XTFJ")
            Insert(connection, "FB_OPTION", "XTO5", "Bed was comfortable", 1, "XTS3", "XTFI")
            AddEntry(connection, 0, "XTFI", #3/10/2003#, "XTO1", 80D, "XTO2", 60D)
            AddEntry(connection, 1, "XTFI", #3/12/2003#, "XTO1", 90D)
            ' This May entry lies outside the March range, but it fills the MAY cell (70.00) of
            ' the 2003 yearly report and is XTFI's third entry in 2003.
            AddEntry(connection, 2, "XTFI", #5/1/2003#, "XTO1", 70D)
            ' This is the only type O answer, so only TYPE=O reports show it.
            AddEntry(connection, 3, "XTFO", #3/10/2003#, "XTO3", 40D)
            AddEntry(connection, 4, "XTFJ", #3/11/2003#, "XTO4", 30D)
            ' These entries move with the run date: today's 55 and tomorrow's 15 drive the
            ' fallback-date test, alone or averaged together to 35.
            AddEntry(connection, 5, "XTFI", Date.Today, "XTO1", 55D)
            AddEntry(connection, 6, "XTFI", Date.Today.AddDays(1), "XTO1", 15D)
            ' This is the only 2004 entry, answered under the group and subgroup whose names
            ' contain apostrophes.
            AddEntry(connection, 7, "XTFI", #6/2/2004#, "XTO5", 75D)
        End Using
    End Sub

    ''' <summary>
    ''' Runs after each test, including a failing one, and removes what the constructor inserted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Using connection = Open()
            RemoveRows(connection)
        End Using
    End Sub

    <Fact>
    Public Sub DateRangeListShowsGroupSubGroupAndOptionPsiWithFormsSummary()
        ' Dates are day/month/year, so 10/03/2003 is 10 March, and ..All.. selects every group and
        ' every form.
        Dim html = GetPage("Page=DEPTPSIREPORTVIEW&FromDate=10/03/2003&Todate=12/03/2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=List")
        ' The expectations are exact markup, including the double spaces inside the tags, so any
        ' change to the page's HTML spacing breaks these asserts.
        Assert.Contains("<td  colspan='2'>NURSING CARE</td><td style='text-align:left;'>85.00</td>", html)
        Assert.Contains("<td  colspan='2'>WARD SERVICES</td><td style='text-align:left;'>45.00</td>", html)
        ' The subgroup row must be followed directly by its first option row, numbered 1 within
        ' the subgroup.
        Assert.Contains(Cell("COURTESY", 85) & "</tr><tr  style='background-color:#ffffff;'><td>1</td> " & Cell("Nurses were polite", 85), html)
        ' Bathroom clean is numbered first in CLEANLINESS because its FBORDER of 1 is lower than
        ' the 2 of Room was clean, even though it belongs to a different form.
        Assert.Contains(Cell("CLEANLINESS", 45) & "</tr><tr  style='background-color:#ffffff;'><td>1</td> " & Cell("Bathroom clean", 30), html)
        Assert.Contains("<td>2</td> " & Cell("Room was clean", 60), html)
        Assert.Contains(Summary("Inpatient Feedback", 2), html)
        Assert.Contains(Summary("Discharge Feedback", 1), html)
        ' The type O form is absent from both the report and the summary.
        Assert.DoesNotContain("Outpatient Feedback", html)
    End Sub

    <Fact>
    Public Sub DateRangeGraphHasOneCategoryPerSubGroupWithItsAverage()
        Dim html = GetPage("Page=DEPTPSIREPORTVIEW&FromDate=10/03/2003&Todate=12/03/2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=Graph")
        ' Expects one category per subgroup in report order, and one set per category holding that
        ' subgroup's average.
        Assert.Contains("<categories ><category Label='COURTESY'/><category Label='CLEANLINESS'/></categories>" &
                        "<dataset seriesName='Patient Satisfaction Index'><set value='85.00' /> <set value='45.00' /> </dataset></graph>", ChartXml(html))
        Assert.DoesNotContain("tblOpWaiting", html)
    End Sub

    <Fact>
    Public Sub YearlyListShowsEachMonthsAverage()
        Dim html = GetPage("Page=YEARLYDEPTPSIREPORTVIEW&year=2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=List")
        ' These are the expected JAN to DEC cells: an underscore for a month without answers,
        ' 85.00 for March (80 and 90) and 70.00 for May.
        Dim months = {"_", "_", "85.00", "_", "70.00", "_", "_", "_", "_", "_", "_", "_"}
        Assert.Contains("<td colspn='1' >Nurses were polite</td>" & String.Concat(months.Select(Function(m) "<td style='text-align:center;'>" & m & " </td>")), html)
        ' Subgroup rows show empty cells where option rows show an underscore, and carry no
        ' trailing space.
        Assert.Contains("<td colspn='1' >COURTESY</td><td style='text-align:center;'></td><td style='text-align:center;'></td><td style='text-align:center;'>85.00</td>", html)
        ' XTFI has three entries in 2003: 10 March, 12 March and 1 May.
        Assert.Contains(Summary("Inpatient Feedback", 3), html)
    End Sub

    <Fact>
    Public Sub YearlyGraphHasTwelveMonthlyDatasets()
        Dim xml = ChartXml(GetPage("Page=YEARLYDEPTPSIREPORTVIEW&year=2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=Graph"))
        ' Splitting on the marker gives one more piece than the number of matches, so subtracting
        ' 1 counts the datasets.
        Assert.Equal(12, xml.Split({"<dataset seriesName="}, StringSplitOptions.None).Length - 1)
        ' March holds one set per category: COURTESY 85.00 and CLEANLINESS 45.00, the latter from
        ' 60 and 30.
        Assert.Contains("<dataset seriesName='March'><set value='85.00' /> <set value='45.00' /> </dataset>", xml)
        ' CLEANLINESS has no May answers, so its set has an empty value rather than zero.
        Assert.Contains("<dataset seriesName='May'><set value='70.00' /> <set value='' /> </dataset>", xml)
    End Sub

    <Fact>
    Public Sub GroupAndSubGroupNamesWithAnApostropheAreShownInEveryView()
        ' Both report kinds are checked against the single 2004 entry.
        For Each query In {"Page=DEPTPSIREPORTVIEW&FromDate=01/06/2004&Todate=30/06/2004", "Page=YEARLYDEPTPSIREPORTVIEW&year=2004"}
            Dim html = GetPage(query & "&TYPE=I&Group=..All..&Form=..All..&ViewMode=List")
            Assert.Contains(">DOCTOR'S CARE</td>", html)
            Assert.Contains(">PATIENT'S COMFORT</td>", html)
            Assert.Contains(">Bed was comfortable</td>", html)
            ' XDocument.Parse throws if the apostrophe leaves the chart XML malformed; .@Label
            ' reads the first category, which is the only one in this data.
            Dim chart = XDocument.Parse(ChartXml(GetPage(query & "&TYPE=I&Group=..All..&Form=..All..&ViewMode=Graph")))
            Assert.Equal("PATIENT'S COMFORT", chart.<graph>.<categories>.<category>.@Label)
        Next
    End Sub

    <Fact>
    Public Sub DateRangeIncludesBothBoundDaysAndNothingBeyond()
        ' The range 11 to 12 March keeps the 12 March XTFI entry (90) and the 11 March XTFJ entry
        ' (30), and drops 10 March, the only day with a Room was clean answer.
        Dim html = GetPage("Page=DEPTPSIREPORTVIEW&FromDate=11/03/2003&Todate=12/03/2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=List")
        Assert.Contains(Cell("Nurses were polite", 90), html)
        Assert.Contains(Cell("Bathroom clean", 30), html)
        Assert.DoesNotContain("Room was clean", html)
        ' The range 10 to 11 March keeps only the 10 March XTFI entry, giving 80 and one Inpatient
        ' Feedback entry.
        html = GetPage("Page=DEPTPSIREPORTVIEW&FromDate=10/03/2003&Todate=11/03/2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=List")
        Assert.Contains(Cell("Nurses were polite", 80), html)
        Assert.Contains(Summary("Inpatient Feedback", 1), html)
    End Sub

    <Fact>
    Public Sub OutPatientTypeShowsItsFormsWithoutGroupRows()
        ' For TYPE=O the page shows option rows only, with no #BDAEAE group rows and no Sl#
        ' column.
        Dim html = GetPage("Page=DEPTPSIREPORTVIEW&FromDate=10/03/2003&Todate=12/03/2003&TYPE=O&Group=..All..&Form=..All..&ViewMode=List")
        Assert.Contains(Cell("Doctor explained", 40), html)
        Assert.DoesNotContain("Nurses were polite", html)
        Assert.DoesNotContain("#BDAEAE", html)
        Assert.DoesNotContain("Sl#", html)
        Assert.Contains(Summary("Outpatient Feedback", 1), html)
        html = GetPage("Page=YEARLYDEPTPSIREPORTVIEW&year=2003&TYPE=O&Group=..All..&Form=..All..&ViewMode=List")
        ' The March cell shows 40.00 from the single outpatient answer.
        Assert.Contains("<td colspn='1' >Doctor explained</td><td style='text-align:center;'>_ </td><td style='text-align:center;'>_ </td><td style='text-align:center;'>40.00 </td>", html)
        Assert.DoesNotContain("#BDAEAE", html)
    End Sub

    <Fact>
    Public Sub OneGroupOrOneFormNarrowsReportAndSummary()
        ' Group XTG2 leaves only the CLEANLINESS rows. The summary counts one XTFI entry, because
        ' only the 10 March entry answered an XTG2 option (XTO2).
        Dim html = GetPage("Page=DEPTPSIREPORTVIEW&FromDate=10/03/2003&Todate=12/03/2003&TYPE=I&Group=XTG2&Form=..All..&ViewMode=List")
        Assert.Contains(Cell("Room was clean", 60), html)
        Assert.Contains(Cell("Bathroom clean", 30), html)
        Assert.DoesNotContain("Nurses were polite", html)
        Assert.Contains(Summary("Inpatient Feedback", 1), html)
        ' Form XTFJ alone leaves just its 11 March entry.
        html = GetPage("Page=YEARLYDEPTPSIREPORTVIEW&year=2003&TYPE=I&Group=..All..&Form=XTFJ&ViewMode=List")
        Assert.Contains("Bathroom clean", html)
        Assert.DoesNotContain("Room was clean", html)
        Assert.Contains(Summary("Discharge Feedback", 1), html)
        Assert.DoesNotContain("Inpatient Feedback", html)
    End Sub

    <Fact>
    Public Sub NothingMatchedSaysThereIsNoRecords()
        ' No seeded rows fall in 2002 or 1990, and both the list and graph views print the same
        ' message.
        Assert.Contains("<div class='cssNoContent'>There is no Records.</div>", GetPage("Page=DEPTPSIREPORTVIEW&FromDate=01/01/2002&Todate=31/12/2002&TYPE=I&Group=..All..&Form=..All..&ViewMode=List"))
        Assert.Contains("<div class='cssNoContent'>There is no Records.</div>", GetPage("Page=YEARLYDEPTPSIREPORTVIEW&year=1990&TYPE=I&Group=..All..&Form=..All..&ViewMode=Graph"))
    End Sub

    <Fact>
    Public Sub EmptyOrUnparsableDatesFallBackToTodayAndFromDate()
        ' The backslashes make the slashes literal, so the text is dd/MM/yyyy whatever the
        ' machine's culture is.
        Dim tomorrow = Date.Today.AddDays(1).ToString("dd\/MM\/yyyy")
        ' With both dates empty, only today's entry matches, so the average is 55.
        Assert.Contains(Cell("Nurses were polite", 55), GetPage("Page=DEPTPSIREPORTVIEW&FromDate=&Todate=&TYPE=I&Group=..All..&Form=XTFI&ViewMode=List"))
        ' The expected 15 means an empty Todate takes FromDate's value, since a range from
        ' tomorrow back to today would match nothing.
        Assert.Contains(Cell("Nurses were polite", 15), GetPage("Page=DEPTPSIREPORTVIEW&FromDate=" & tomorrow & "&Todate=&TYPE=I&Group=..All..&Form=XTFI&ViewMode=List"))
        ' 31/02/2003 fails to parse, so FromDate becomes today; today to tomorrow averages 55 and
        ' 15 to 35.
        Assert.Contains(Cell("Nurses were polite", 35), GetPage("Page=DEPTPSIREPORTVIEW&FromDate=31/02/2003&Todate=" & tomorrow & "&TYPE=I&Group=..All..&Form=XTFI&ViewMode=List"))
    End Sub

    <Fact>
    Public Sub MissingFromDateIsLoggedAndLeavesReportEmpty()
        ' This is the same path that AddToLogFile appends to.
        Dim logFile = Path.Combine(SiteFolder, "App_Data", "ErrorLog.txt")
        ' Recording the current line count lets the test inspect only the lines this request adds.
        Dim linesBefore = If(File.Exists(logFile), File.ReadAllLines(logFile).Length, 0)
        Dim html = GetPage("Page=DEPTPSIREPORTVIEW&Todate=12/03/2003&TYPE=I&Group=..All..&Form=..All..&ViewMode=List")
        ' With FromDate absent, the PSIREPORT div must be rendered with nothing inside it.
        Assert.Matches("<div id=""PSIREPORT""[^>]*>\s*</div>", html)
        Dim added = File.ReadAllLines(logFile).Skip(linesBefore).ToArray()
        ' Exactly one line is expected, which relies on AddToLogFile replacing the exception's
        ' line breaks.
        Assert.Single(added)
        Assert.Contains("Method : loadReport , Exception: ", added(0))
        Assert.Contains("System.NullReferenceException", added(0))
    End Sub

    ''' <summary>
    ''' psi is concatenated as an Integer, so these cells are expected to read, for example, 85
    ''' rather than 85.00.
    ''' </summary>
    Private Shared Function Cell(ByVal label As String, ByVal psi As Integer) As String
        Return "<td >" & label & "</td><td style='text-align:left;'>" & psi & "</td>"
    End Function

    ''' <summary>
    ''' Builds one row of the forms summary: the form name followed by its entry count.
    ''' </summary>
    Private Shared Function Summary(ByVal formName As String, ByVal count As Integer) As String
        Return "<td style='padding:5px;'>" & formName & "</td><td style='text-align:right; padding:5px;'>" & count & "</td>"
    End Function

    ''' <summary>The chart XML that the page hands to setXMLData, as the script reads it.</summary>
    Private Shared Function ChartXml(ByVal html As String) As String
        ' The lazy group stops at the first closing quote followed by " );", and Regex.Unescape
        ' removes the backslash escapes from the captured text. When the page has no setXMLData
        ' call, the result is an empty string.
        Return Text.RegularExpressions.Regex.Unescape(Text.RegularExpressions.Regex.Match(html, "chart\.setXMLData\( ""(.*?)"" \);").Groups(1).Value)
    End Function

    ''' <summary>The page's HTML with its line breaks taken out.</summary>
    Private Shared Function GetPage(ByVal query As String) As String
        Using client As New Net.WebClient()
            ' Removing CR and LF lets the expected strings match markup that the page writes
            ' across several lines. DownloadString throws on an error status such as 500.
            Return client.DownloadString(PageUrl & "?" & query).Replace(vbCr, "").Replace(vbLf, "")
        End Using
    End Function

    Private Shared Function FindSiteFolder() As String
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "src", "web.config"))
            ' TrimEnd removes BaseDirectory's trailing separator; without it, GetDirectoryName
            ' would return the same folder and the loop would never climb.
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Path.Combine(folder, "src")
    End Function

    Private Shared Function Open() As Npgsql.NpgsqlConnection
        ' Uses the connectionString of the first add element under connectionStrings.
        Dim connection As New Npgsql.NpgsqlConnection(XDocument.Load(Path.Combine(SiteFolder, "web.config")).<configuration>.<connectionStrings>.<add>.@connectionString)
        connection.Open()
        Return connection
    End Function

    Private Shared Sub Insert(ByVal connection As Npgsql.NpgsqlConnection, ByVal table As String, ByVal ParamArray values() As Object)
        ' Produces @p0, @p1 and so on in value order, matching the names that Execute adds.
        Execute(connection, "INSERT INTO " & table & " VALUES (" & String.Join(", ", values.Select(Function(v, i) "@p" & i)) & ")", values)
    End Sub

    ''' <summary>A filled-in form with its answers, given as option code and score pairs.</summary>
    Private Shared Sub AddEntry(ByVal connection As Npgsql.NpgsqlConnection, ByVal number As Integer, ByVal formCode As String, ByVal day As Date, ByVal ParamArray answers() As Object)
        ' The entry row holds the id, form code and date, in column order.
        Insert(connection, "FB_ENTRY", FirstEntryId + number, formCode, day)
        ' answers alternates option code and score, so it needs an even length; with an odd
        ' length, answers(i + 1) would be out of range.
        For i = 0 To answers.Length - 1 Step 2
            Insert(connection, "FB_ANSWER", FirstEntryId + number, answers(i), answers(i + 1))
        Next
    End Sub

    Private Shared Sub RemoveRows(ByVal connection As Npgsql.NpgsqlConnection)
        ' Deletes in reverse of the reports' join chain: answers and entries go before the options
        ' and forms they point to, and subgroups go before groups.
        Execute(connection, "DELETE FROM FB_ANSWER WHERE FBE_ID >= @p0", FirstEntryId)
        Execute(connection, "DELETE FROM FB_ENTRY WHERE FBE_ID >= @p0", FirstEntryId)
        ' Each string ends with its code column, so appending LIKE @p0 completes the condition.
        For Each table In {"FB_OPTION WHERE PFC_CODE", "FB_FORM WHERE FBC_CODE", "FB_SUBGROUP WHERE SGC_CODE", "FB_GROUP WHERE GRC_CODE"}
            Execute(connection, "DELETE FROM " & table & " LIKE @p0", CodePrefix)
        Next
    End Sub

    Private Shared Sub Execute(ByVal connection As Npgsql.NpgsqlConnection, ByVal sql As String, ByVal ParamArray values() As Object)
        Using command As New Npgsql.NpgsqlCommand(sql, connection)
            For i = 0 To values.Length - 1
                ' The names omit the @ and match the @pN placeholders; AddWithValue takes each
                ' parameter's type from its value, such as Decimal scores and Date days.
                command.Parameters.AddWithValue("p" & i, values(i))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub
End Class
