Imports System.Net
Imports System.Text.RegularExpressions

' Statistics. Visits are logged through the hit page, then dated into 4-6 March 2024 and given a country
' (the logger writes the time of the request and no country); two browsers the server's browscap knows.
Public Class StatsHost
    Implements IDisposable
    ''' <summary>
    ''' The fixture's single site, started with the DebugMode setting on; every test in StatsTests
    ''' shares it, its cookies and its log database.
    ''' </summary>
    Public ReadOnly Host As New SiteHost("DebugMode", "On")
    ''' <summary>
    ''' Visit compares the browser against this constant to choose the screen figures, so IE visits
    ''' log 1024*768 at 32 bits and all others 1280*1024 at 24 bits.
    ''' </summary>
    Const IE As String = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)"
    Const FF As String = "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.8.1) Gecko/20061010 Firefox/2.0"

    ' Day 4: 6 requests in 2 visits, day 5: 7 in 2, day 6: 6 in 2. IE from Israel 8, Firefox from the US 11.
    Public Sub New()
        Visit(4, IE, "IL", "http://www.google.com/search", "home", "about", "home", "news")
        Visit(4, FF, "US", "", "home", "about")
        Visit(5, IE, "IL", "http://www.google.com/search", "home", "news", "about")
        Visit(5, FF, "US", "http://www.bing.com/", "home", "about", "news", "news")
        Visit(6, FF, "US", "http://www.google.com/search", "home", "about", "home", "about", "news")
        Visit(6, IE, "IL", "", "home")
    End Sub

    ''' <summary>
    ''' Each call is one visit: its pages go out through the hit page in order, sharing one cookie
    ''' container, and the rows they log are then dated to the given day and country.
    ''' </summary>
    Private Sub Visit(ByVal day As Integer, ByVal browser As String, ByVal country As String, ByVal referer As String, ByVal ParamArray pages() As String)
        Dim session As New CookieContainer
        For Each page As String In pages
            ' The index in this array becomes info_id, so home is 1, about 2 and news 3; a page
            ' not in the array would give -1.
            Dim info As Integer = Array.IndexOf(New String() {"", "home", "about", "news"}, page)
            Dim req = CType(WebRequest.Create("http://127.0.0.1:" & Host.Port & "/IC/components/counter/count.aspx?mailer=0&info_id=" & info & "&info_title=" & page & _
                "&sr=" & If(browser = IE, "1024*768&cd=32", "1280*1024&cd=24") & "&p=http://site/" & page & ".aspx&re=" & WebUtility.UrlEncode(referer) & "&script_name=/x.aspx"), HttpWebRequest)
            req.UserAgent = browser
            ' Sharing the container keeps every page of the call in one server session, which the
            ' reports count as one visit.
            req.CookieContainer = session
            ' Only the side effect is wanted; closing the response frees the connection before the
            ' next hit.
            req.GetResponse().Close()
        Next
        ' The filter theyear<>2024 touches only rows the logger has just written with the time of
        ' the request, so earlier visits keep their dates. The minute comes from serial, so
        ' consecutive serials fall a minute apart. The three ? take day, day and country in that
        ' order.
        SiteHost.Sql(LogFile("log.mde"), "update drarario_counterx set date_entered=printf('2024-03-%02d 10:%02d:00', ?, serial), theday=?, themonth=3, theyear=2024, thehour=10, week_id=10, country_code=? where theyear<>2024", day, day, country)
    End Sub

    Public Function LogFile(ByVal name As String) As String
        Return Path.Combine(Host.Site, "application_data", name)
    End Function

    ' A new session working on a copy of the log database, chosen in the panel's list as a user would.
    Public Sub SwitchToCopy(ByVal name As String)
        ' The copy holds the fixture's 19 rows; a test then edits only the copy.
        IO.File.Copy(LogFile("log.mde"), LogFile(name))
        ' Fresh cookies start a new session, so the database choice below belongs to that session
        ' only.
        Host.Cookies = New CookieContainer
        ' Posting with __EVENTTARGET set to DBlistBox plays the list's own postback; the selected
        ' option in the answer shows the panel accepted the name.
        Dim panel = Host.PostBack("/IC/site_stats/panel.aspx", "__EVENTTARGET", "DBlistBox", "DBlistBox", name)
        Assert.Contains("<option selected=""selected"" value=""" & name & """>", panel.Body)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Dispose()
    End Sub
End Class

''' <summary>
''' The class fixture builds StatsHost once for all these tests. Tests that change data do so on a
''' copy chosen by SwitchToCopy and reset the cookies in Finally, which returns later requests to a
''' new session on the shared log.mde and its unchanged 19 rows.
''' </summary>
Public Class StatsTests
    Implements IClassFixture(Of StatsHost)
    Private ReadOnly f As StatsHost
    Private ReadOnly host As SiteHost
    Const Reports As String = "/IC/site_stats/stats/reports/"
    ''' <summary>
    ''' The query string of a month report for March 2024; it ends with xtable_name= so each call
    ''' appends the table to read.
    ''' </summary>
    Const March As String = "date_format=month&theyear=2024&themonth=3&theday=5&week_id=10&xtable_name="

    Public Sub New(ByVal fixture As StatsHost)
        f = fixture
        host = fixture.Host
    End Sub

    ' The requests and visits a statistics page shows.
    Private Shared Function Figures(ByVal page As SiteHost.Reply) As String
        Assert.Equal(200, page.Status)
        ' The answer is "requests/visits"; a missing figure leaves its side empty, so a page
        ' without both rows gives "/".
        Return Regex.Match(page.Body, "Pages</td><td>(\d*)").Groups(1).Value & "/" & Regex.Match(page.Body, "Visits</td><td>(\d*)").Groups(1).Value
    End Function

    ' The dashboard's answer to its date form.
    Private Function DashboardPage(ByVal reportDate As String, ByVal format As String) As SiteHost.Reply
        ' reportDate is day/month/year: 05/03/2024 is 5 March, which the "day" view answers with
        ' day 5's 7 requests in 2 visits.
        Return host.Request("/IC/site_stats/default2.aspx", "validate=1&reportDate=" & reportDate & "&date_format=" & format & "&Xtable_name=drarario_counterx")
    End Function

    Private Function Dashboard(ByVal format As String) As String
        Return Figures(DashboardPage("05/03/2024", format))
    End Function

    <Fact>
    Public Sub DashboardAndReportsShowTheFiguresOfADayAMonthAndAYear()
        ' Day 5 has 7 requests in 2 visits; March and 2024 both hold all 19 in 6.
        Assert.Equal("7/2", Dashboard("day"))
        Assert.Equal("19/6", Dashboard("month"))
        Assert.Equal("19/6", Dashboard("year"))
        ' The reports page takes an ISO date; day 6 holds 6 requests in 2 visits.
        Assert.Equal("6/2", Figures(host.Request("/IC/site_stats/reports.aspx?validate=1&reportDate=2024-03-06&theday=6&themonth=3&theyear=2024&date_format=day")))
    End Sub

    <Fact>
    Public Sub ChartFeedsGiveTrendsBrowsersCountriesColourDepthAndScreens()
        Dim feed = host.Request(Reports & "reportXML.aspx?" & March & "drarario_counterx&report_name=trends")
        ' The type can carry a charset after a semicolon, so only the media type is compared.
        Assert.Equal("text/xml", feed.ContentType.Split(";"c)(0))
        ' The trend feed has one set per day, in order, with the requests of days 4, 5 and 6: 6, 7
        ' and 6.
        Assert.Contains("<set name='4' value='6' color='FF6600'/>" & vbNewLine & "<set name='5' value='7' color='3399FF'/>" & vbNewLine & "<set name='6' value='6'", feed.Body)
        Dim browsers = host.Request(Reports & "reportXML.aspx?" & March & "drarario_counterx&report_name=browsers").Body
        Assert.Contains("name='Firefox 2.0' value='11'", browsers)
        Assert.Contains("name='IE 6.0' value='8'", browsers)
        ' Every Firefox visit was given US, so the United States has 11 requests; IE's 8 sit under
        ' Israel.
        Assert.Contains("name='United States' value='11'", host.Request(Reports & "reportXML.aspx?" & March & "drarario_counterx&report_name=countries").Body)
        Assert.Contains("name='32' value='8'", host.Request(Reports & "reportXML.aspx?" & March & "drarario_counterx&report_name=color_depth").Body)
        Assert.Contains("name='1280*1024' value='11'", host.Request(Reports & "reportXML.aspx?" & March & "drarario_counterx&report_name=screen").Body)
        ' The chart page embeds its feed's address with the query URL-encoded, so %3f is "?" and
        ' %3d is "=".
        Assert.Contains("dataURL=reportXML.aspx%3fdate_format%3dmonth", host.Request(Reports & "browser_chart.aspx?" & March & "drarario_counterx").Body)
    End Sub

    <Fact>
    Public Sub TabularReportsListPagesInfoAddressesReferersSessionsAndARoute()
        ' home was requested 2+1 times on day 4, 1+1 on day 5 and 2+1 on day 6, 8 in all.
        Assert.Contains("<td>http://site/home.aspx</td><td>8</td>", host.Request(Reports & "chart_pages.aspx?" & March & "drarario_counterx").Body)
        ' 3 is the info_id Visit gives news; news was requested 5 times in March.
        Assert.Contains("<td>news</td><td>3</td><td>5</td>", host.Request(Reports & "chart_info.aspx?" & March & "drarario_counterx").Body)
        Assert.Contains("<td>127.0.0.1</td><td>Israel (IL)</td><td>8</td>", host.Request(Reports & "chart_IP.aspx?" & March & "drarario_counterx").Body)
        Dim referers = host.Request(Reports & "chart_referer.aspx?" & March & "drarario_counterx").Body
        ' Google referred the three visits with 4, 3 and 5 requests, 12 in all; Bing only the
        ' 4-request visit.
        Assert.Contains("<td>http://www.google.com/search</td><td>12</td>", referers)
        Assert.Contains("<td>http://www.bing.com/</td><td>4</td>", referers)
        Dim sessions = host.Request(Reports & "chart_sessions.aspx?date_format=day&theyear=2024&themonth=3&theday=6&xtable_name=drarario_counterx").Body
        Dim ids = Regex.Matches(sessions, "session_id=(\w+)&")
        Assert.Equal(2, ids.Count)
        ' The 5-request visit of day 6 spans consecutive minutes from its first request to its
        ' last, 4 minutes apart.
        Assert.Contains("<td>00:04:00</td>", sessions)
        ' The first session listed is that 5-request visit, whose route ends on news.
        Dim route = host.Request(Reports & "session_route.aspx?session_id=" & ids(0).Groups(1).Value & "&xtable_name=drarario_counterx").Body
        Assert.Contains("<td>news</td><td>http://site/news.aspx</td>", route)
        Assert.Contains("Requests: 5<", route)
    End Sub

    ' The sets of a chart feed, each "name=color", the feed read as XML.
    Private Function ChartSets(ByVal url As String) As List(Of String)
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(host.Request(Reports & url & March & "drarario_counterx").Body)
        ' Each /graph/set element gives "name=colour", so an empty colour leaves the string ending
        ' in "=".
        Return (From s As Xml.XmlElement In doc.SelectNodes("/graph/set") Select s.GetAttribute("name") & "=" & s.GetAttribute("color")).ToList()
    End Function

    <Fact>
    Public Sub ChartFeedsAndReferersTakeManyRowsAndAnyName()
        Try
            f.SwitchToCopy("many.mde")
            ' Doubled quotes in SQL are one quote, so the names read "Cote D'Ivoire & 1" to "Cote
            ' D'Ivoire & 102", under codes Z1 to Z102.
            SiteHost.Sql(f.LogFile("many.mde"), "with recursive n(x) as (select 1 union all select x + 1 from n where x < 102) insert into drarario_country select 'Z' || x, 'Cote D''Ivoire & ' || x from n")
            ' 102 rows on 7 March, each with its own browser, screen, colour depth and country,
            ' all with one referer holding a "%".
            SiteHost.Sql(f.LogFile("many.mde"), "with recursive n(x) as (select 1 union all select x + 1 from n where x < 102) " & _
                "insert into drarario_counterx (site_id, session_id, ip_address, theday, themonth, theyear, week_id, mailer, Browser_version, ScreenSize, ColorDepth, country_code, referer) " & _
                "select 1, 'm' || x, '10.0.0.1', 7, 3, 2024, 10, 0, 'Browser ''' || x || ''' & Co', x || '*768', x, 'Z' || x, 'http://www.example.com/?q=100%' from n")
            ' Each feed ends in "?" or "&" so ChartSets can append the March query.
            For Each feed In {"browsers.aspx?", "countries.aspx?", "reportXML.aspx?report_name=browsers&", "reportXML.aspx?report_name=countries&", "reportXML.aspx?report_name=screen&", "reportXML.aspx?report_name=color_depth&"}
                Dim sets = ChartSets(feed)
                ' 102 new values plus the fixture's, so more than 101 sets shows no row was
                ' dropped; every set must also carry a colour.
                Assert.True(sets.Count > 101, feed)
                Assert.DoesNotContain(sets, Function(s) s.EndsWith("="))
                ' The names contain quotes and an ampersand, so the feed must escape them for
                ' LoadXml to read it and give them back unchanged.
                If feed.Contains("browsers") Then Assert.Contains(sets, Function(s) s.StartsWith("Browser '7' & Co="))
                If feed.Contains("countries") Then Assert.Contains(sets, Function(s) s.StartsWith("Cote D'Ivoire & 7="))
            Next
            ' The "%" in the referer must be shown as stored, with all 102 rows counted under it.
            Assert.Contains("<td>http://www.example.com/?q=100%</td><td>102</td>", host.Request(Reports & "chart_referer.aspx?" & March & "drarario_counterx").Body)
        Finally
            host.Cookies = New CookieContainer
        End Try
    End Sub

    <Fact>
    Public Sub LoggedMailIsShownToManagersOnly()
        Try
            host.Scalar("insert into drarario_mail_log (log_id, site_id, email_content) values (70, 1, '<p>Hello list</p>')")
            Assert.Equal("<p>Hello list</p>", host.Request(Reports & "show_mail.aspx?log_id=70").Body.Trim())
            ' After relogin the same cookies are no longer a manager's, and the mail page sends
            ' them to the login page.
            host.Request("/IC/relogin.aspx")
            Dim visitor = host.Request(Reports & "show_mail.aspx?log_id=70")
            Assert.Equal(302, visitor.Status)
            Assert.EndsWith("/IC/default.aspx", visitor.Location)
        Finally
            host.Cookies = New CookieContainer
        End Try
    End Sub

    ' A log database on SQL Server (the provider its connection string names) counts the visits and users of a day;
    ' a week's visits per hour are over the week's hours.
    <Fact>
    Public Sub DayAndWeekFiguresOfASqlServerLog()
        ' The log connection string names SQLOLEDB; #path# is kept as written in the setting.
        Using sqlHost As New SiteHost("DebugMode", "On", "connectionStringLOG", "Provider=SQLOLEDB;Data Source=#path#\application_data\log.mde")
            SiteHost.Sql(Path.Combine(sqlHost.Site, "application_data", "log.mde"), "with recursive n(x) as (select 1 union all select x + 1 from n where x < 168) " & _
                "insert into drarario_counterx (site_id, session_id, ip_address, theday, themonth, theyear, week_id, mailer) select 1, 's' || x, '10.0.0.' || (x % 3), 5, 3, 2024, 10, 0 from n")
            Dim day = sqlHost.Request("/IC/site_stats/default2.aspx", "validate=1&reportDate=05/03/2024&date_format=day&Xtable_name=drarario_counterx").Body
            Assert.Contains("<td>Visits</td><td>168</td>", day)
            Assert.Contains("<td>Unique users</td><td>3</td>", day)
            Dim week = sqlHost.Request("/IC/site_stats/default2.aspx", "validate=1&reportDate=05/03/2024&date_format=week&Xtable_name=drarario_counterx").Body
            ' A week has 7*24 = 168 hours, so 168 visits give 1 per hour.
            Assert.Contains("<td>Visits</td><td>168</td><td>per hour</td><td>1</td>", week)
        End Using
    End Sub

    <Fact>
    Public Sub ChartGeneratorDrawsBarAndPieChartsAsPng()
        ' The bar chart draws the trend figures, days 4 to 6 against 6, 7 and 6 requests; the
        ' image must be 700 by 400.
        Dim bar = host.Request(Reports & "ChartGenerator.aspx?chartType=bar&xValues=4|5|6&yValues=6|7|6&sign=Requests")
        Assert.Equal("image/png", bar.ContentType)
        Using image As New Drawing.Bitmap(New MemoryStream(bar.Bytes))
            Assert.Equal(New Drawing.Size(700, 400), image.Size)
        End Using
        ' %25 is an encoded "%", sent as the pie chart's sign.
        Dim pie = host.Request(Reports & "ChartGenerator.aspx?chartType=pie&xValues=IE|Firefox&yValues=8|11&sign=%25")
        Using image As New Drawing.Bitmap(New MemoryStream(pie.Bytes))
            Assert.Equal(Drawing.Imaging.ImageFormat.Png, image.RawFormat)
        End Using
    End Sub

    ' The trend chart's feed, as the dashboard's chart frame asks for it: "name:value" a bar.
    Private Function TrendFeed(ByVal reportDate As String, ByVal format As String) As String
        Dim dashboard = DashboardPage(reportDate, format).Body
        ' The dashboard writes the chart's query into a script variable q; the chart page in turn
        ' carries its feed's address URL-encoded in dataURL.
        Dim chart = host.Request(Reports & "chart.aspx?" & Regex.Match(dashboard, "var q = '([^']*)'").Groups(1).Value).Body
        Dim feed = host.Request(Reports & WebUtility.UrlDecode(Regex.Match(chart, "dataURL=([^""]*)").Groups(1).Value)).Body
        ' Names may hold "/" because week feeds name each day as day/month.
        Return String.Join(" ", From m As Match In Regex.Matches(feed, "name='([\d/]+)'\s+value='(\d+)'") Select m.Groups(1).Value & ":" & m.Groups(2).Value)
    End Function

    <Fact>
    Public Sub YearAndWeekFeedsListEveryMonthWithRows()
        Try
            f.SwitchToCopy("year.mde")
            ' Day 4 moves to February and day 6 to December; day 5 stays in March, and all rows
            ' keep week_id 10.
            SiteHost.Sql(f.LogFile("year.mde"), "update drarario_counterx set themonth=case theday when 4 then 2 when 6 then 12 else 3 end")
            ' The year view lists only the months with rows: February 6, March 7, December 6.
            Assert.Equal("2:6 3:7 12:6", TrendFeed("15/12/2024", "year"))
            ' The week view keeps the rows by week_id and names each day day/month, so the moved
            ' months show in its names.
            Assert.Equal("4/2:6 5/3:7 6/12:6", TrendFeed("05/03/2024", "week"))
        Finally
            host.Cookies = New CookieContainer
        End Try
    End Sub

    <Fact>
    Public Sub PanelSwitchesTheSessionToAnotherLogDatabase()
        Try
            f.SwitchToCopy("other.mde")
            SiteHost.Sql(f.LogFile("other.mde"), "delete from drarario_counterx where theday=6")
            ' Without day 6 the copy holds 13 requests in 4 visits.
            Assert.Equal("13/4", Dashboard("month"))
        Finally
            host.Cookies = New CookieContainer
        End Try
        ' With fresh cookies the session is back on log.mde, whose 19 rows are untouched.
        Assert.Equal("19/6", Dashboard("month"))
    End Sub

    <Fact>
    Public Sub PurgeDeletesTheRowsBeforeTheDateAndCompacts()
        Try
            f.SwitchToCopy("purge.mde")
            ' The added row has no theday and a referer of 800,000 hex characters, so the file
            ' grows by far more than 400,000 bytes.
            SiteHost.Sql(f.LogFile("purge.mde"), "insert into drarario_counterx (site_id, date_entered, referer) select 1, '2024-03-01 10:00:00', hex(zeroblob(400000))")
            Dim size = New IO.FileInfo(f.LogFile("purge.mde")).Length
            Assert.Equal(200, host.Request("/IC/site_stats/panel.aspx?mode=clear&older_date=05/03/2024").Status)
            ' Rows before 5 March go, among them the row with no theday.
            Assert.Equal(0L, SiteHost.Sql(f.LogFile("purge.mde"), "select count(*) from drarario_counterx where theday<=4 or theday is null"))
            ' Days 5 and 6 keep their 7 + 6 rows.
            Assert.Equal(13L, SiteHost.Sql(f.LogFile("purge.mde"), "select count(*) from drarario_counterx"))
            ' Deleting alone need not shrink the file; a drop of more than 400,000 bytes shows it
            ' was compacted.
            Assert.True(New IO.FileInfo(f.LogFile("purge.mde")).Length < size - 400000)
        Finally
            host.Cookies = New CookieContainer
        End Try
    End Sub

    <Fact>
    Public Sub ArchiveMovesTheOldRowsAndItsReportsReadThem()
        Try
            f.SwitchToCopy("archive.mde")
            Assert.Equal(200, host.Request("/IC/site_stats/default2.aspx", "mode=clear&older_date=05/03/2024&site_id=1").Status)
            ' Days 5 and 6 remain, 7 + 6 rows.
            Assert.Equal(13L, SiteHost.Sql(f.LogFile("archive.mde"), "select count(*) from drarario_counterx"))
            ' The archive table holds day 4's 6 requests in 2 visits.
            Assert.Equal("6/2", Figures(host.Request("/IC/site_stats/default2.aspx", "validate=1&reportDate=04/03/2024&date_format=day&Xtable_name=drarario_counterx_archive")))
            ' home was requested 3 times on day 4.
            Assert.Contains("<td>http://site/home.aspx</td><td>3</td>", host.Request(Reports & "chart_pages.aspx?" & March & "drarario_counterx_archive").Body)
        Finally
            host.Cookies = New CookieContainer
        End Try
    End Sub
End Class
