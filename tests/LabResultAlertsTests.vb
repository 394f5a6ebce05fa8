' Drives the site that ../start.sh starts, over HTTP with a cookie session, on rows that each
' test inserts for a hospital code of its own.
Public Class LabResultAlertsTests
    ''' <summary>
    ''' The site and its MySQL database must both be running on the local machine; every search
    ''' posts to this page.
    ''' </summary>
    Private Const PageUrl As String = "http://127.0.0.1:8080/LabResult/LabResultAlerts.aspx"
    Private Const ConnectionString As String = "Server=127.0.0.1;Port=3306;Database=labresult;User ID=labresult;Password=labresult"

    ''' <summary>
    ''' The cookie container carries the session cookie set by sign-in into every later GET and
    ''' post, so the hospital stays signed in.
    ''' </summary>
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own code, and the query's
    ''' HO_CODE filter hides rows from other tests and earlier runs.
    ''' </summary>
    Private ReadOnly _hoCode As String = "T" & Guid.NewGuid.ToString("N").Substring(0, 12)
    Private _bills As Integer

    ' One bill with one result; normal range 10 - 20, panic range 5 - 30.
    Private Sub AddResult(ByVal testName As String, ByVal billDate As Date, ByVal result As Double, Optional ByVal hoCode As String = Nothing)
        ' The counter rises before it is used, so the first bill is the code followed by "-1".
        _bills += 1
        Using connection As New MySqlConnection(ConnectionString)
            connection.Open()
            ' One @bill value serves as the patient number, the bill number and the bill's patient
            ' link, so each bill gets its own patient; the first two inserts rely on the column
            ' order of their tables.
            Dim command As New MySqlCommand("INSERT INTO patients VALUES (@bill, 'Test Patient', '1990-01-01', 'Female'); " &
                "INSERT INTO bills VALUES (@bill, @billDate, @hoCode, @bill); " &
                "INSERT INTO test_results (BM_NO, BilledProcedure, TESTNAME, RESULT, NORMAL_LOW, NORMAL_HIGH, PANIC_LOW, PANIC_HIGH, TSD_ENTDATE, LabTechnician) " &
                "VALUES (@bill, 'Panel', @testName, @result, 10, 20, 5, 30, NOW(), 'Tech')", connection)
            command.Parameters.AddWithValue("@bill", _hoCode & "-" & _bills)
            command.Parameters.AddWithValue("@billDate", billDate)
            ' Passing hoCode files the bill under another hospital, while the bill number still
            ' carries this instance's code and so stays unique.
            command.Parameters.AddWithValue("@hoCode", If(hoCode, _hoCode))
            command.Parameters.AddWithValue("@testName", testName)
            command.Parameters.AddWithValue("@result", result)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function DateText(ByVal value As Date) As String
        Return value.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ' The listed rows as "test name:status", sorted.
    Private Shared Function Rows(ByVal html As String) As String()
        ' Group 1 is the title of the second TdWidth cell in a row, and group 2 is the first word
        ' after the _Style marker; Singleline lets .*? cross line breaks, and the sort makes
        ' comparisons independent of page order.
        Return Regex.Matches(html, "TdWidth"" title=""[^""]*"">.*?TdWidth"" title=""([^""]*)"".*?_Style"">\s*(\w+)", RegexOptions.Singleline) _
            .Cast(Of Match).Select(Function(m) m.Groups(1).Value & ":" & m.Groups(2).Value).OrderBy(Function(r) r).ToArray
    End Function

    Private Function Post(ByVal url As String, ByVal html As String, ByVal ParamArray fields() As String) As String
        Dim values As New Dictionary(Of String, String)
        ' Both hidden fields are copied back from the previous response so that ASP.NET accepts
        ' the postback; when a field is absent, its value is an empty string.
        For Each name In {"__VIEWSTATE", "__EVENTVALIDATION"}
            values(name) = WebUtility.HtmlDecode(Regex.Match(html, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value)
        Next
        ' The fields are read as name, value pairs.
        For i = 0 To fields.Length - 1 Step 2
            values(fields(i)) = fields(i + 1)
        Next
        ' Blocking on .Result keeps each test sequential; the body is returned whatever the status
        ' code.
        Return _client.PostAsync(url, New FormUrlEncodedContent(values)).Result.Content.ReadAsStringAsync.Result
    End Function

    ' Opening the page without a session leads to the sign-in stand-in, which leads back.
    Private Function SignIn() As String
        ' The handler follows the redirect, so RequestUri is the final sign-in address rather than
        ' PageUrl.
        Dim login = _client.GetAsync(PageUrl).Result
        Dim loginUrl = login.RequestMessage.RequestUri.ToString
        Assert.Contains("/Login.aspx?ReturnUrl=", loginUrl)
        Return Post(loginUrl, login.Content.ReadAsStringAsync.Result, "txtHoCode", _hoCode, "btnSignIn", "Sign in")
    End Function

    Private Function Search(ByVal page As String, ByVal status As String, ByVal fromText As String, ByVal toText As String) As String
        ' Naming btnSearch in __EVENTTARGET makes the post act as a click on search; Status
        ' carries the chosen radio button.
        Return Post(PageUrl, page, "__EVENTTARGET", "btnSearch", "Status", status, "txtFromDate", fromText, "txtToDate", toText)
    End Function

    <Fact>
    Public Sub OpeningThePageListsTodaysAlertsOfTheSignedInHospital()
        ' 4 is below the panic low of 5, so the row is Panic; 25 is above the normal high of 20
        ' but within 30, so it is Abnormal.
        AddResult("TodayPanic", Date.Today.AddHours(9), 4)
        AddResult("TodayAbnormal", Date.Today.AddHours(9), 25)
        AddResult("OtherHospitalPanic", Date.Today.AddHours(9), 4, "OTHER")
        Dim page = SignIn()
        Assert.Contains("id=""txtToDate"" type=""text"" class=""Search"" value=""" & DateText(Date.Today) & """", page)
        ' Only Panic rows are listed by default; reqType=Abnormal switches to Abnormal rows, and
        ' the other hospital's row is never listed.
        Assert.Equal({"TodayPanic:Panic"}, Rows(page))
        Assert.Equal({"TodayAbnormal:Abnormal"}, Rows(_client.GetStringAsync(PageUrl & "?reqType=Abnormal").Result))
    End Sub

    <Fact>
    Public Sub SearchListsTheChosenStatusBetweenTheDates()
        ' 35 is above the panic high of 30, and 8 is below the normal low of 10 but within the
        ' panic low of 5.
        AddResult("EarlierPanic", Date.Today.AddDays(-3), 35)
        AddResult("TodayAbnormal", Date.Today, 8)
        Dim all = Search(SignIn(), "rbtnAll", DateText(Date.Today.AddDays(-3)), DateText(Date.Today))
        Assert.Equal({"EarlierPanic:Panic", "TodayAbnormal:Abnormal"}, Rows(all))
        Assert.Equal({"TodayAbnormal:Abnormal"}, Rows(Search(all, "rbtnAbnormal", DateText(Date.Today.AddDays(-3)), DateText(Date.Today))))
        ' Today has only an Abnormal row, so a Panic search over today finds nothing.
        Dim none = Search(all, "rbtnPanic", DateText(Date.Today), DateText(Date.Today))
        Assert.Empty(Rows(none))
        Assert.Contains("No Data Found !", none)
    End Sub

    <Fact>
    Public Sub AnEmptyDateWarnsWithoutSearchingAndAnInvalidDateIsLogged()
        AddResult("EarlierPanic", Date.Today.AddDays(-3), 4)
        Dim page = SignIn()
        Dim noFrom = Search(page, "rbtnAll", "", DateText(Date.Today))
        Assert.Contains("ShowError('Warning','Please enter From date ');", noFrom)
        Assert.Empty(Rows(noFrom))
        Dim listed = Search(page, "rbtnAll", DateText(Date.Today.AddDays(-3)), DateText(Date.Today))
        ' Posting from the listed page keeps its rows, so the warning leaves the earlier result in
        ' place.
        Dim noTo = Search(listed, "rbtnAll", DateText(Date.Today.AddDays(-3)), "")
        Assert.Contains("ShowError('Warning','Please enter To date ');", noTo)
        Assert.Equal({"EarlierPanic:Panic"}, Rows(noTo))
        ' Four levels up from the test output folder is the repository root, where the site's
        ' App_Data log is found.
        Dim logFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/error.log")
        Dim linesBefore = If(IO.File.Exists(logFile), IO.File.ReadAllLines(logFile).Length, 0)
        ' 31 February cannot be parsed, so the search fails and exactly one line is appended to
        ' the log.
        Assert.Contains("ShowError('Warning','Error on loading repeater');", Search(page, "rbtnAll", DateText(Date.Today), "31/02/2026"))
        Dim lines = IO.File.ReadAllLines(logFile)
        Assert.Equal(linesBefore + 1, lines.Length)
        Assert.Contains("Invalid To date format", lines.Last)
    End Sub

    <Fact>
    Public Sub StatusAndDateRangeRulesHoldAtTheirEdges()
        Dim fromDate = Date.Today.AddDays(-10)
        Dim toDate = Date.Today.AddDays(-5)
        ' 5 equals the panic low and the comparison is strict, so the row is only Abnormal; 20
        ' equals the normal high, so that row is normal and not listed.
        AddResult("AtPanicLow", fromDate, 5)
        AddResult("AtNormalHigh", fromDate, 20)
        AddResult("BelowNormalLow", fromDate, 9.9)
        ' The last second of toDate falls inside the range, while one second before fromDate and
        ' the midnight after toDate fall outside.
        AddResult("AbovePanicHigh", toDate.AddDays(1).AddSeconds(-1), 30.5)
        AddResult("BeforeFrom", fromDate.AddSeconds(-1), 4)
        AddResult("AfterTo", toDate.AddDays(1), 4)
        Assert.Equal({"AbovePanicHigh:Panic", "AtPanicLow:Abnormal", "BelowNormalLow:Abnormal"},
                     Rows(Search(SignIn(), "rbtnAll", DateText(fromDate), DateText(toDate))))
    End Sub
End Class
