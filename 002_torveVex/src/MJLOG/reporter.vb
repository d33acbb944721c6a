Option Compare Text
Imports torveVex.MJLOG
Namespace MJLOG
Public Class reporter
    ''' <summary>
    ''' Read by generateWhere to choose which date columns to constrain. Because of Option Compare
    ''' Text, comparisons against "day", "week" and "year" ignore case.
    ''' </summary>
    Public date_format As String
    ''' <summary>
    ''' generalReport copies these into its queries as theday, themonth and theyear, so the caller
    ''' must set them before calling it. The week case takes its week number from ReportDate but
    ''' still takes the year from year here.
    ''' </summary>
    Public day, month, year As Integer
    ''' <summary>
    ''' Captured once, when the object is constructed. clearData therefore uses the request and
    ''' session that were current at that moment, which ties an instance to the request that created
    ''' it.
    ''' </summary>
    Private _context As System.Web.HttpContext = System.Web.HttpContext.Current
    Private _thefilter As String
    ''' <summary>
    ''' Filter value that generalReport applies to the column named by filter_mode. An empty string
    ''' adds no filter.
    ''' </summary>
    Public Property thefilter() As String
        Get
            Return _thefilter
        End Get
        Set(ByVal Value As String)
            _thefilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes this site's log rows from drarario_counterx that are dated strictly before the
    ''' older_date request value. Rows dated on older_date itself are kept because the comparison is
    ''' &lt;.
    ''' </summary>
    Public Sub clearData()
        Dim strsql2, older_date
        Dim rs2 As TaldaTo.Recordset
        older_date = Trim(_context.Request("older_date"))
        ' Stripping # first lets a value already wrapped in date delimiters, such as #2020-01-31#,
        ' pass IsDate. The code adds its own delimiters when it builds the statement.
        older_date = Replace(older_date, "#", "")
        If Not IsDate(older_date) Then
            ' Thrown before any database work, so an unparseable value deletes nothing.
            Throw New ArgumentException("older_date is not a valid date.", "older_date")
        End If
        ' Normalising to yyyy-MM-dd makes the literal independent of how the input was written.
        ' For example, "1/31/2020" parsed under a month-first culture becomes 2020-01-31.
        older_date = Format(CDate(older_date), "yyyy-MM-dd")
        ' The site comes from the session, so only the current site's rows are removed. The #...#
        ' form is the Access date literal syntax.
        strsql2 = "delete  from drarario_counterx  where site_id=" & _context.Session("site_id") & " and date_entered<#" & older_date & "#"
        rs2 = New TaldaTo.Recordset
        ' Uses the session key connectionStringLOG, the same connection that generalReport reads.
        rs2.connectionString = _context.Session("connectionStringLOG")
        rs2.execute(strsql2)
        rs2.close()
        rs2 = Nothing
    End Sub

    ''' <summary>
    ''' Xtable_name and filter_mode are concatenated into generalReport's SQL as a table name and a
    ''' column name, so both must hold valid identifiers before it runs. site_id is overwritten from
    ''' the session on each generalReport call.
    ''' </summary>
    Public Xtable_name
    Public filter_mode
    Public site_id
    Public DD
    Public users
    ''' <summary>
    ''' These statistics are outputs of generalReport, and most of them are FormatNumber strings
    ''' rounded to whole numbers. They are not cleared between calls, so a run that skips the
    ''' averages leaves earlier values in place.
    ''' </summary>
    Public number_of_visits_avg
    Public number_of_visits_per_hour_avg
    Public number_of_pages_avg
    Public number_of_pages_per_hour_avg
    Public number_of_pages_per_visit
    Public uniqe_users_per_hour
    Public pages_per_user
    Public number_of_visits
    Public uniqe_users
    Public number_of_pages
    ''' <summary>
    ''' Declared with 12 slots (0 to 11), but only 0 to 10 are filled. The loops below run to UBound
    ''' - 1 = 10, so they visit exactly the filled entries.
    ''' </summary>
    Public reportsARR(11)
    Public Sub New()
        ' Each entry has the form "name,description,url,type" and is split on commas, so no field
        ' may itself contain a comma. Split does not trim, so leading spaces in some URL fields
        ' reach the generated onClick handlers, and session_route has a blank URL. The type picks
        ' the layout in renderReports: chart_simple, chart_pie or simple.
        reportsARR(0) = "visits,Visit Trends,stats/reports/chart.aspx?,chart_simple"
        reportsARR(1) = "pages,Requested Pages,stats/reports/chart_pages.aspx?,simple"
        reportsARR(2) = "info,Info Requests, stats/reports/chart_info.aspx?,simple"
        reportsARR(3) = "IP,IP Adresses & Nationality, stats/reports/chart_IP.aspx?,simple"
        reportsARR(4) = "session,User Sessions,stats/reports/chart_sessions.aspx?,simple"
        reportsARR(5) = "session_route,Session route - Click a session, ,simple"
        reportsARR(6) = "referer,Site Referers,stats/reports/chart_referer.aspx?,simple"
        reportsARR(7) = "browsers,Used Internet Browsers,stats/reports/browser_chart.aspx?,chart_pie"
        reportsARR(8) = "country,Countries,stats/reports/country_chart.aspx?,chart_pie"
        reportsARR(9) = "Screen,Screen Resolution,stats/reports/screen_chart.aspx?,chart_pie"
        reportsARR(10) = "Depth,Color Depth,stats/reports/color_chart.aspx?,chart_pie"
    End Sub
    ''' <summary>
    ''' Builds one checkbox row for every report and pre-checks those named in requestedReports. All
    ''' checkboxes share the name requestedReports, so a posted form returns the checked names as
    ''' one comma-separated value.
    ''' </summary>
    Function DisplayReportList(ByVal requestedReports) As String
        Dim info_url, report_name, x, report_type, desc, line, arr
        For x = 0 To UBound(reportsARR) - 1
            arr = Split(reportsARR(x), ",")
            report_name = arr(0)
            desc = arr(1)
            info_url = arr(2)
            report_type = arr(3)
            line = line & "<tr><td width=""1%"" CLASS=""datarow""><input name=""requestedReports"" type=""checkbox"" id=""requestedReports"" value=""" & report_name & """"
            ' This is a plain substring test with no delimiter, unlike reportListLinks and
            ' renderReports, which look for the name followed by a comma. Option Compare Text
            ' makes it case-insensitive.
            If InStr(1, requestedReports, report_name) > 0 Then line = line & "checked"

            line = line & "></td><td width=""30%"" CLASS=""datarow"">"
            ' The panel call receives the row ID name_panel and the report URL, which match the
            ' hidden row that renderReports emits for the same report.
            line = line & "<A style=""cursor: pointer"" CLASS=""report_links"" onClick=""panel('" & report_name & "_panel','" & info_url & "');"">" & desc & "</a></td></tr>"
        Next
        Return line
    End Function

    '==================================================================
    'SIMPLIFIED METHOD FOR INCLUDING SCRIPT IN THE STATS/SYSTEM PAGES
    'Leave the functions here for backward compatibility

    Function generateWhere(ByVal filter_mode As String, ByVal Xtable_name As String, ByVal theday As Integer, ByVal themonth As Integer, ByVal week_id As Integer, ByVal thefilter As String, ByVal mailer As Integer) As String
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim strsql As String
        ' Every clause is prefixed with " and ", so the caller must append the result after a
        ' WHERE that already holds a condition. The date clauses read Me.date_format rather than a
        ' parameter.
        If Me.date_format = "day" Then strsql = strsql & " and theday=" & theday
        If Me.date_format <> "year" And Me.date_format <> "week" <> "0" Then strsql = strsql & " and themonth=" & themonth
        If Me.date_format = "week" Then strsql = strsql & " and week_id=" & week_id

        ' The parameters filter_mode, Xtable_name and thefilter shadow the class members of the
        ' same names, so only the passed values are used here.
        If thefilter <> "" Then
            ' info_id alone is compared as a number. Val keeps the leading number, so "12abc"
            ' gives 12 and "abc" gives 0. Every other column is compared as a quoted string with
            ' single quotes doubled.
            If filter_mode <> "info_id" Then
                strsql = strsql & " and " & Xtable_name & "." & filter_mode & "='" & Replace(thefilter, "'", "''") & "'"
            Else
                strsql = strsql & " and " & Xtable_name & "." & filter_mode & "=" & Val(thefilter)
            End If
        End If
        ' Any value other than 1, including 0, selects mailer=0. The result therefore always ends
        ' with a mailer clause and is never empty.
        If mailer <> ("1") Then
            strsql = strsql & " and mailer=0"
        Else
            strsql = strsql & " and mailer=1"
        End If
        Return strsql
    End Function
    ''' <summary>
    ''' BindObj is late-bound and needs an Items collection of ListItem, such as a DropDownList.
    ''' Items are added in the order day, week, month, year, the same values that generalReport's
    ''' Select Case handles.
    ''' </summary>
    Sub FillDateFormat(ByRef BindObj As Object, Optional ByVal date_format As String = "")
        Dim c As New System.Web.UI.WebControls.ListItem

        c.Value = ("day")
        c.Text = ("Day")
        BindObj.Items.Add(c)
        ' A new ListItem is created before each Add because the collection holds the instance
        ' itself. Reusing c would alter the item already added.
        c = New System.Web.UI.WebControls.ListItem

        c.Value = ("week")
        c.Text = ("Week")
        BindObj.Items.Add(c)
        c = New System.Web.UI.WebControls.ListItem

        c.Value = ("month")
        c.Text = ("Month")
        BindObj.Items.Add(c)
        c = New System.Web.UI.WebControls.ListItem

        c.Value = ("year")
        c.Text = ("Year")
        BindObj.Items.Add(c)
        ' date_format must be one of the four values added above. Otherwise FindByValue returns
        ' Nothing and setting Selected raises a NullReferenceException.
        If date_format <> "" Then
            BindObj.Items.FindByValue(date_format).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Adds the live table and the archive table as choices whose values are the table names
    ''' themselves. The function always returns Nothing.
    ''' </summary>
    Function FillTableName(ByRef BindObj)
        Dim c As New System.Web.UI.WebControls.ListItem
        FillTableName = Nothing

        c.Value = ("drarario_counterx")
        c.Text = ("Current")
        BindObj.Items.Add(c)
        c = New System.Web.UI.WebControls.ListItem

        c.Value = ("drarario_counterx_archive")
        c.Text = ("Archive")
        BindObj.Items.Add(c)
    End Function


    ''' <summary>
    ''' Runs three counts (pages, visits, unique users) for one period, then derives per-hour and
    ''' per-visit averages into the public fields. dateFormat picks the period, and ReportDate is
    ''' read only in the week case.
    ''' </summary>
    Sub generalReport(ByVal dateFormat, ByVal ReportDate)
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        site_id = context.Session("site_id")

        Dim this_day, this_month, this_year
        Dim strsql, db_type, uniqe_users_field, number_of_visits_field As String
        this_day = day
        this_month = month
        this_year = year
        ' InStr returns a 1-based position, and this test needs sqloledb to appear after the first
        ' character, as in a string with a Provider= prefix. Anything else is treated as Access.
        If InStr(context.Session("connectionStringLOG").ToString, "sqloledb", CompareMethod.Text) > 1 Then
            db_type = "SQL"
        Else
            db_type = "ACCESS"
        End If
        ' ### is a placeholder for a grouped subquery, and counting its rows counts distinct
        ' session_id or ip_address values, which Access SQL cannot do with COUNT(DISTINCT). Only
        ' the day case switches to COUNT(DISTINCT) for SQL Server; the other periods always use
        ' the subquery form.
        number_of_visits_field = "select count(*) as results from (###) "
        uniqe_users_field = "select count(*) as results from (###)"
        number_of_visits_field = "select count (*) as results   from (###)"

        ' Option Compare Text makes these case labels match regardless of case. An unmatched
        ' dateFormat runs no query and leaves the output fields as they were.
        Select Case dateFormat

            Case "day"
                strsql = " from " & Xtable_name
                ' Each period builds one FROM/WHERE tail (date columns, site, optional filter,
                ' mailer flag) and shares it across all three counts, so the counts always cover
                ' identical rows.
                strsql = strsql & " WHERE theday=" & this_day & " and site_id=" & site_id & " and "
                strsql = strsql & " themonth=" & this_month & " and theyear=" & this_year
                If _thefilter <> "" Then
                    If filter_mode <> "info_id" Then
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "='" & Replace(_thefilter, "'", "''") & "'"
                    Else
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "=" & Val(_thefilter)
                    End If
                End If
                ' Unlike generateWhere, this reads the mailer flag straight from the request. Only
                ' the exact value "1" selects mailer=1.
                If context.Request("mailer") <> ("1") Then
                    strsql = strsql & " and mailer=0"
                Else
                    strsql = strsql & " and mailer=1"
                End If

                Dim rs2 As TaldaTo.Recordset
                Dim rs2_strsql As String
                rs2 = New TaldaTo.Recordset
                rs2.connectionString = context.Session("connectionStringLOG")
                rs2_strsql = "select count(serial) AS results " & strsql
                ' count(serial) counts rows, one per logged page request.
                number_of_pages = rs2.getResult(rs2_strsql, Nothing)
                If db_type = "ACCESS" Then

                    number_of_visits_field = Replace(number_of_visits_field, "###", "select session_id " & strsql & " GROUP BY session_id ")
                    uniqe_users_field = Replace(uniqe_users_field, "###", "select ip_address " & strsql & " GROUP BY ip_address ")
                Else
                    number_of_visits_field = "select count(distinct session_id ) as session_id " & strsql
                    uniqe_users_field = "select count ( distinct ip_address ) as ip_address  " & strsql
                End If

                rs2.connectionString = context.Session("connectionStringLOG")
                number_of_visits = rs2.getResult(number_of_visits_field, Nothing)
                ' An empty result becomes 0, so the test below skips the averages instead of
                ' dividing an empty string.
                If number_of_visits = "" Then number_of_visits = 0
                rs2.connectionString = context.Session("connectionStringLOG")
                uniqe_users = rs2.getResult(uniqe_users_field, Nothing)
                If number_of_visits <> 0 Then
                    number_of_visits_avg = number_of_visits
                    ' A day is averaged over 24 hours and rounded to a whole number. For example,
                    ' 50 visits gives 50/24 = 2.08, shown as "2", and 120 pages over 50 visits
                    ' gives 2.4 pages per visit, shown as "2".
                    number_of_visits_per_hour_avg = FormatNumber(number_of_visits / 24, 0)
                    If number_of_visits <> 0 Then
                        ' Dividing by 1 only passes the count through FormatNumber, so it is
                        ' stored in the same formatted form as the averages.
                        number_of_pages_avg = FormatNumber(number_of_pages / 1, 0)
                        number_of_pages_per_hour_avg = FormatNumber(number_of_pages / 24, 0)
                        number_of_pages_per_visit = FormatNumber(number_of_pages / number_of_visits, 0)
                        uniqe_users_per_hour = FormatNumber(uniqe_users / 24, 0)
                        pages_per_user = FormatNumber(number_of_pages / uniqe_users, 0)
                    End If
                End If

            Case "week"
                ' With FirstWeekOfYear.Jan1, the week containing January 1 is week 1, and
                ' FirstDayOfWeek.System takes the week's first day from the system setting. The
                ' resulting number is compared with the stored week_id.
                Dim thisweek As Object = DatePart(DateInterval.WeekOfYear, ReportDate, Microsoft.VisualBasic.FirstDayOfWeek.System, FirstWeekOfYear.Jan1)
                strsql = " from " & Xtable_name
                ' The week is filtered by the year field rather than ReportDate's year, and by no
                ' month, so a week spanning two months is counted whole.
                strsql = strsql & " WHERE week_id=" & thisweek & " and site_id=" & site_id & " and "
                strsql = strsql & " theyear=" & this_year
                If _thefilter <> "" Then
                    If filter_mode <> "info_id" Then
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "='" & Replace(_thefilter, "'", "''") & "'"
                    Else
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "=" & Val(_thefilter)
                    End If
                End If
                If context.Request("mailer") <> ("1") Then
                    strsql = strsql & " and mailer=0"
                Else
                    strsql = strsql & " and mailer=1"
                End If

                Dim rs2 As TaldaTo.Recordset
                Dim rs2_strsql As String
                rs2 = New TaldaTo.Recordset
                rs2.connectionString = context.Session("connectionStringLOG")
                rs2_strsql = "select count(serial) AS results " & strsql
                number_of_pages = rs2.getResult(rs2_strsql, Nothing)
                ' Here the grouped-subquery template is used whatever db_type holds.
                rs2_strsql = Replace(number_of_visits_field, "###", "select session_id " & strsql & " GROUP BY session_id ")

                number_of_visits = rs2.getResult(rs2_strsql, Nothing)
                rs2_strsql = Replace(uniqe_users_field, "###", "select ip_address" & strsql & " GROUP BY ip_address ")
                uniqe_users = rs2.getResult(rs2_strsql, Nothing).ToString
                ' Trim(...) <> "" is the emptiness test here. An empty result skips every average
                ' and leaves the earlier values in the fields.
                If Trim(number_of_visits) <> "" Then
                    number_of_visits_avg = number_of_visits
                    ' A week has 24 * 7 = 168 hours, so 336 visits gives 336/24/7 = 2 visits per
                    ' hour.
                    number_of_visits_per_hour_avg = FormatNumber(number_of_visits / 24 / 7, 0)
                    If number_of_visits <> 0 Then
                        number_of_pages_avg = FormatNumber(number_of_pages / 1, 0)
                        number_of_pages_per_hour_avg = FormatNumber(number_of_pages / 24 / 7, 0)
                        number_of_pages_per_visit = FormatNumber(number_of_pages / number_of_visits, 0)
                        uniqe_users_per_hour = FormatNumber(uniqe_users / 24 / 7, 0)
                        pages_per_user = FormatNumber(number_of_pages / uniqe_users, 0)
                    End If
                End If

            Case "month"
                strsql = " from " & Xtable_name
                strsql = strsql & " WHERE site_id=" & site_id & " and "
                strsql = strsql & " themonth=" & this_month & " and theyear=" & this_year
                If _thefilter <> "" Then
                    If filter_mode <> "info_id" Then
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "='" & Replace(_thefilter, "'", "''") & "'"
                    Else
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "=" & Val(_thefilter)
                    End If
                End If
                If context.Request("mailer") <> ("1") Then
                    strsql = strsql & " and mailer=0"
                Else
                    strsql = strsql & " and mailer=1"
                End If

                Dim rs2 As TaldaTo.Recordset
                Dim rs2_strsql As String
                rs2 = New TaldaTo.Recordset
                rs2.connectionString = context.Session("connectionStringLOG")
                rs2_strsql = "select count(serial) AS results " & strsql
                number_of_pages = rs2.getResult(rs2_strsql, Nothing)
                rs2_strsql = Replace(number_of_visits_field, "###", "select session_id " & strsql & " GROUP BY session_id ")

                number_of_visits = rs2.getResult(rs2_strsql, Nothing)
                rs2_strsql = Replace(uniqe_users_field, "###", "select ip_address" & strsql & " GROUP BY ip_address ")
                uniqe_users = rs2.getResult(rs2_strsql, Nothing).ToString
                If Trim(number_of_visits) <> "" Then
                    number_of_visits_avg = number_of_visits
                    ' As in the day case, the month's visits are divided by 24, so 720 visits
                    ' gives 30.
                    number_of_visits_per_hour_avg = FormatNumber(number_of_visits / 24, 0)
                    If number_of_visits <> 0 Then
                        number_of_pages_avg = FormatNumber(number_of_pages / 1, 0)
                        number_of_pages_per_hour_avg = FormatNumber(number_of_pages / 24, 0)
                        number_of_pages_per_visit = FormatNumber(number_of_pages / number_of_visits, 0)
                        uniqe_users_per_hour = FormatNumber(uniqe_users / 24, 0)
                        pages_per_user = FormatNumber(number_of_pages / uniqe_users, 0)
                    End If
                End If
                rs2.close()
                rs2 = Nothing

            Case "year"
                strsql = " from " & Xtable_name
                strsql = strsql & " WHERE site_id=" & site_id & " and "
                strsql = strsql & " theyear=" & this_year
                If _thefilter <> "" Then
                    If filter_mode <> "info_id" Then
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "='" & Replace(_thefilter, "'", "''") & "'"
                    Else
                        strsql = strsql & " and " & Xtable_name & "." & filter_mode & "=" & Val(_thefilter)
                    End If
                End If
                If context.Request("mailer") <> ("1") Then
                    strsql = strsql & " and mailer=0"
                Else
                    strsql = strsql & " and mailer=1"
                End If

                Dim rs2 As TaldaTo.Recordset
                Dim rs2_strsql As String
                rs2 = New TaldaTo.Recordset
                rs2.connectionString = context.Session("connectionStringLOG")
                rs2_strsql = "select count(serial) AS results " & strsql
                number_of_pages = rs2.getResult(rs2_strsql, Nothing)
                rs2_strsql = Replace(number_of_visits_field, "###", "select session_id " & strsql & " GROUP BY session_id ")

                number_of_visits = rs2.getResult(rs2_strsql, Nothing)
                rs2_strsql = Replace(uniqe_users_field, "###", "select ip_address" & strsql & " GROUP BY ip_address ")
                uniqe_users = rs2.getResult(rs2_strsql, Nothing).ToString
                If Trim(number_of_visits) <> "" Then
                    number_of_visits_avg = number_of_visits
                    ' The year total is likewise divided by 24, so 8760 visits gives 365.
                    number_of_visits_per_hour_avg = FormatNumber(number_of_visits / 24, 0)
                    If number_of_visits <> 0 Then
                        number_of_pages_avg = FormatNumber(number_of_pages / 1, 0)
                        number_of_pages_per_hour_avg = FormatNumber(number_of_pages / 24, 0)
                        number_of_pages_per_visit = FormatNumber(number_of_pages / number_of_visits, 0)
                        uniqe_users_per_hour = FormatNumber(uniqe_users / 24, 0)
                        pages_per_user = FormatNumber(number_of_pages / uniqe_users, 0)
                    End If
                End If


        End Select
    End Sub

    '==========================================================

    Function reportListLinks(ByVal requestedReports) As String
        ' Counts the links written so far and drives the row breaks.
        Dim n As Object = 0
        Dim report_name, info_url, desc, x, report_type, arr
        Dim line As String
        For x = 0 To UBound(reportsARR) - 1
            arr = Split(reportsARR(x), ",")
            report_name = arr(0)
            desc = arr(1)
            info_url = arr(2)
            report_type = arr(3)
            ' The name must be followed by a comma, so a value such as "visits,pages," needs a
            ' trailing comma after its last name. The comma also stops "session," from matching
            ' inside "session_route,".
            If InStr(1, requestedReports, report_name & ",") > 0 Then
                line = line & " <td WIDTH=""26%""><a HREF=""#" & report_name & """ CLASS=""report_links"" onClick=""panel('" & report_name & "_panel','" & info_url & "');"">" & desc & "</a></td>"
                ' The break is tested after a cell is written but before n is incremented, so it
                ' fires after the 4th, 7th and 10th links. The first row therefore holds four
                ' links and later rows hold three.
                If n Mod 3 = 0 And n > 0 Then

                    line = line & " </tr><tr>"
                End If
                n = n + 1
            End If
        Next
        ' The result begins with a td rather than a tr, so the caller supplies the opening and
        ' closing row tags. When no report matches, it returns Nothing.
        Return line
    End Function
    ''' <summary>
    ''' generates the html code for the reports
    ''' </summary>
    Function renderReports(ByVal requestedReports)
        Dim info_url, report_name, desc, line, report_type, arr
        Dim x As Integer

        ' For each requested report, emits a row holding a nested table: a header that toggles the
        ' panel, a control cell, and a hidden panel row whose div is filled by client script from
        ' the report URL.
        For x = 0 To UBound(reportsARR) - 1
            arr = Split(reportsARR(x), ",")
            report_name = arr(0)
            desc = arr(1)
            info_url = arr(2)
            report_type = arr(3)
            ' Uses the same name-plus-comma match as reportListLinks, so both list the same
            ' reports in the same reportsARR order.
            If InStr(1, requestedReports, report_name & ",") > 0 Then
                line = line & "<tr><td COLSPAN=""4""><A name=""" & report_name & """></A><table WIDTH=""100%"" BORDER=""0"" CELLSPACING=""0"" CELLPADDING=""0"">"
                line = line & "<tr><td CLASS=""PanelLine""><span title=""Open/Close this panel"" align=""right"" onClick=""panel('" & report_name & "_panel','" & info_url & "');"" style=""cursor: hand""><span CLASS=""symbol"">4</span> "
                ' The hidden input name_panelLNK keeps the report URL on the page next to the URL
                ' passed directly in the onClick calls.
                line = line & "<input type='hidden' name='" & report_name & "_panelLNK' id='" & report_name & "_panelLNK' value='" & info_url & "'>"
                line = line & "&nbsp;" & desc & "</span></td>"
                line = line & "<td width=""1"" align=""right"" valign=""top"" CLASS=""PanelLine""><table width=""15"" height=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
                line = line & "<tr><td align=""center"" valign=""middle"" class=""chart_links"" width=""1"">"
                'Show "full view" symbol ONLY for simple reports
                If report_type = "simple" Then
                    line = line & "<span  title=""Full View""  align=""right"" onClick=""scrollToggle('" & report_name & "_div');"" style=""cursor: hand"" CLASS=""symbol"">2</span>"
                Else 'show the dropbox for chart reports
                    ' Chart reports get a chart-type select instead, and its chosen value is
                    ' passed to ChangeChart along with the report name and URL.
                    line = line & "<select class=""smallBTN"" onChange=""ChangeChart('" & report_name & "',this.value,'" & info_url & "');"">"
                    line = line & "<option value=""FC_2_3_Column3D"">3D</option>"
                    line = line & "<option value=""FC_2_3_Column2D"">2D</option>"
                    line = line & "<option value=""FC_2_3_Bar2D"">Bar2D</option>"
                    line = line & "<option value=""FC_2_3_Pie2D"">Pie2D</option>"
                    line = line & "<option value=""FC_2_3_Pie3D"">Pie3D</option>"
                    line = line & "</select> "
                End If
                ' panelR receives the same panel ID and URL as panel does, for reloading the
                ' contents.
                line = line & "</td><td align=""center"" valign=""middle"" class=""chart_links""><span  title=""Refresh panel contents""  align=""right"" onClick=""panelR('" & report_name & "_panel','" & info_url & "');"" style=""cursor: hand"" CLASS=""symbol"">i</span>"
                line = line & "</td></tr></table></td></tr>"
                line = line & "<tr><td HEIGHT=""1"" colspan=""2"" BGCOLOR=""#666666""></td>"
                ' The panel row starts hidden with display: none. Its ID name_panel is the first
                ' argument passed to panel and panelR here, in DisplayReportList and in
                ' reportListLinks.
                line = line & "</tr><tr ID=""" & report_name & "_panel"" style=""display: none"">"
                line = line & "<td colspan=""2"" VALIGN=""BOTTOM"" class=""BlackBorder"" ID=""chart5"" >"
                line = line & "<A name=""" & report_name & """></A>"

                ' The content div's height depends on the report type: 450px for chart_simple,
                ' 400px with separate pie and legend divs for chart_pie, and 350px with scrolling
                ' for everything else, including session_route.
                If report_type = "chart_simple" Then
                    'render SS2 Chart report
                    line = line & "<div ID=""" & report_name & "_DIV"" NAME=""" & report_name & "_DIV"" style=""position: relative; overflow: hidden; height: 450px""></div>"
                ElseIf report_type = "chart_pie" Then
                    'render Pie chart report
                    line = line & "<div ID=""" & report_name & "_DIV"" NAME=""" & report_name & "_DIV"" style=""position: relative; overflow: hidden; height: 400px""><table><tr><td><div id=""" & report_name & "_pie""></div></td><td><div id=""" & report_name & "_legend""></div></td></tr></table></div>"

                Else
                    'render a simple report (no chart)
                    line = line & "<div ID=""" & report_name & "_DIV""  NAME=""" & report_name & "_DIV"" style=""position: relative; overflow: auto; height: 350px""></div>"
                End If

                ' Each report also gets a zero-height iframe with the ID name_panel_frame.
                line = line & "</td></tr><iframe width=""100%"" height=""0"" ID=""" & report_name & "_panel_frame"" frameborder=""0""></iframe>"
                line = line & "<tr><td colspan=""2""></td></tr>"
                line = line & "</table></td></tr>"
            End If
            info_url = ""
            report_name = ""
            desc = ""
        Next
        Return line
    End Function
End Class
End Namespace
