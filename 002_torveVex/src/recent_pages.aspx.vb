Option Compare Text
Imports System.Text.RegularExpressions

''' <summary>
''' Builds the chart data for visits per country and writes it straight to the response as a single
''' graph XML document, with no page markup involved.
''' </summary>
Public Class countries
    Inherits iChangePage


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Runs Prerender, then builds one grouped query over the log table named in the request. Each
    ''' result row, ordered largest count first, becomes one set element inside graph.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()

        ' The chart component reading this response expects XML, so the content type has to be set
        ' before any body is written.
        Response.ContentType = "text/xml"

        ' Declared with 101 slots, but only indexes 0 to 20 are filled below, and the loop only
        ' ever reads them through i Mod 21.
        Dim colorAR(100)

        Dim theday = Request("theday")
        Dim themonth = Request("themonth")
        Dim theyear = Request("theyear")
        ' An empty week_id becomes "0" before it is handed to generateWhere.
        Dim week_id = Request("week_id") : If week_id = "" Then week_id = "0"
        Dim site_id = Session("site_id")
        ' Removes every character that is neither a word character nor a dot, because the value is
        ' spliced into the SQL as a table name; for example "log_x; --" becomes "log_x".
        Dim xtable_name = Regex.Replace("" & Request("xtable_name"), "[^\w.]", "")



        Dim filter_mode
        filter_mode = Request("filter_mode")
        Dim thefilter = Request("thefilter")

        Dim mailer = Request("mailer")
        Dim date_format = Request("date_format")


        Dim i
        Dim sql

        ' Opens the root element here; the matching close is written after the loop, so an empty
        ' result still yields a well-formed document.
        Response.Write("<graph caption='Countries' subCaption='' yaxisname='Number of visits' xaxisname='' numdivlines='2' zeroPlaneColor='333333' zeroPlaneAlpha='40'  canvasbgcolor='FFC700' gridbgcolor='FFECAA' hovercapbg='FFECAA' hovercapborder='F47E00' divlinecolor='F47E00'>")

        colorAR(0) = "33FF66"
        colorAR(1) = "FF6600"
        colorAR(2) = "3399FF"
        colorAR(3) = "009966"
        colorAR(4) = "CC3399"
        colorAR(5) = "FFCC33"
        colorAR(6) = "6699CC"
        colorAR(7) = "CC3366"
        colorAR(8) = "33FF66"
        colorAR(9) = "FF6600"
        colorAR(10) = "3399FF"
        colorAR(11) = "009966"
        colorAR(12) = "CC3399"
        colorAR(13) = "FFCC33"
        colorAR(14) = "6699CC"
        colorAR(15) = "CC3366"
        colorAR(16) = "33FF66"
        colorAR(17) = "FF6600"
        colorAR(18) = "3399FF"
        colorAR(19) = "009966"
        colorAR(20) = "CC3399"

        sql = "SELECT countryLONG, COUNT (" & xtable_name & ".ip_address) AS number_of_visits "
        sql = sql & " FROM " & xtable_name
        ' The WHERE clause below tests columns of xtable_name, so country rows with no matching
        ' log rows are dropped and only countries with visits are returned.
        sql = sql & " RIGHT OUTER JOIN drarario_country ON drarario_country.countrySHORT=" & xtable_name & ".country_code "
        ' Val turns the year text into a number, so "abc" gives 0 and "12x" gives 12; site_id
        ' comes from the session and is inserted as it is.
        sql = sql & " WHERE " & xtable_name & ".site_id = " & site_id & "  and  theyear=" & Val(theyear)

        Dim report As New MJLOG.reporter
        ' date_format is set on the reporter before generateWhere is called.
        report.date_format = date_format
        ' Whatever generateWhere returns is concatenated directly after the year test and before
        ' GROUP BY, so it has to fit between those two pieces of SQL.
        sql = sql & report.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)

        sql = sql & "  GROUP BY countryLONG  "
        ' Because of the descending order, the first row is the country with the most visits, and
        ' only that row gets isSliced below.
        sql = sql & " ORDER BY COUNT (" & xtable_name & ".ip_address) DESC"

        Dim recordset As New TaldaTo.recordset
        With recordset
            .connectionString = Session("connectionStringLOG")
            .open(sql, False, False)

            i = 0
            While Not .eof

                Response.Write("<set ")
                If i = 0 Then
                    Response.Write("isSliced='1' ")
                End If
                ' SecurityElement.Escape replaces XML special characters in the country name.
                ' Colours repeat every 21 rows, so row 21 gets colorAR(0) again.
                Response.Write("name='" & System.Security.SecurityElement.Escape(.field("countryLONG")) & "' value='" & CInt(.field("number_of_visits")) & "' color='" & colorAR(i Mod 21) & "'/> ")

                i = i + 1
                .movenext()
            End While
            .close()
        End With
        recordset = Nothing
        Response.Write(" </graph>")

    End Sub
    
End Class

''' <summary>
''' Prepares a chart page instead of data. It points the chart at reportXML.aspx with the current
''' query string plus report_name=countries, and picks the chart file from the request or from an
''' application default.
''' </summary>
Public Class country_chart
    Inherits iChangePage

    ''' <summary>
    ''' These are public so that binding expressions in the page markup can read them when DataBind
    ''' runs.
    ''' </summary>
    Public Xstring As Object, ChartFile As String = "", XMLurl As String = ""

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()

        ' With a query string such as "theyear=5&mailer=0", this gives
        ' "reportXML.aspx?theyear=5&mailer=0&report_name=countries".
        XMLurl = "reportXML.aspx?" & Request.ServerVariables("Query_String") & "&report_name=countries"
        ' Encoding turns ?, & and = into %3f, %26 and %3d, so the whole address can travel as one
        ' parameter value.
        XMLurl = Server.UrlEncode(XMLurl)

        ChartFile = Request("chart")
        ' The application key is looked up with exactly this spelling.
        If ChartFile = "" Then ChartFile = Application("DefualtPieChartFile")

        ' Must come after XMLurl and ChartFile are assigned, because binding expressions read them
        ' at this point.
        Me.DataBind()

    End Sub

End Class

''' <summary>
''' Does nothing beyond the shared Prerender call.
''' </summary>
Public Class mail
    Inherits iChangePage

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()
    End Sub

End Class

''' <summary>
''' Writes graph XML for the number of visits over time. date_format chooses the time unit, the
''' columns to group by, and the chart captions.
''' </summary>
Public Class main_chart
    Inherits iChangePage


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()

        Dim i

        Dim colorAR(100)

        Dim recordset As TaldaTo.recordset
        Dim theday = Request("theday"), SQL, group_by
        Dim themonth = Request("themonth")
        Dim theyear = Request("theyear")
        Dim week_id = Request("week_id") : If week_id = "" Then week_id = "0"
        Dim site_id = Session("site_id")
        Dim xtable_name = Regex.Replace("" & Request("xtable_name"), "[^\w.]", "")

        Dim filter_mode, thefilter
        ' Only word characters are kept, because filter_mode is spliced in below as a column name
        ' after the table name.
        filter_mode = Regex.Replace("" & Request("filter_mode"), "\W", "")
        thefilter = Request("thefilter")

        Dim mailer = Request("mailer")
        Dim date_format = Request("date_format")

        Dim caption, xaxisname
        ' Option Compare Text makes these matches ignore case, so "Day" selects the day case. Any
        ' other value matches nothing, and SQL, group_by, caption and xaxisname stay empty.
        Select Case date_format
            Case "day"
                SQL = "select  COUNT (session_id) AS number_of_visits ,thehour from " & xtable_name & " WHERE "
                group_by = " GROUP BY thehour order by thehour"

                caption = "User trends -  number of visits per hour"
                xaxisname = "Time Of Day"
            Case "week"
                SQL = "select  COUNT (session_id) AS number_of_visits ,theday,themonth from " & xtable_name & " WHERE "
                group_by = " GROUP BY theday ,themonth order by theday,themonth"

                caption = "User trends -  number of visits per day"
                xaxisname = "Day In Week"

            Case "month"
                SQL = "select  COUNT (session_id) AS number_of_visits ,theday from " & xtable_name & " WHERE "
                group_by = " GROUP BY theday order by theday"

                caption = "User trends -  number of visits per day"
                xaxisname = "Day In Month"

            Case "year"
                SQL = "select  COUNT (session_id) AS number_of_visits ,themonth from " & xtable_name & " WHERE "
                group_by = " GROUP BY themonth order by themonth"

                caption = "User trends -  number of visits per Month"
                xaxisname = "Month In Year"
        End Select


        ' The time-unit cases above all end with WHERE, so the site condition has to come first
        ' and every later condition starts with " and".
        SQL = SQL & "  site_id=" & site_id
        ' A value of "0" means no restriction; the month test is added in every mode.
        If Not theyear = "0" Then
            SQL = SQL & " and theyear=" & Val(theyear)
        End If
        If Not themonth = "0" Then
            SQL = SQL & " and themonth=" & Val(themonth)
        End If
        ' Only day mode filters by a single day, and only week mode filters by week_id.
        If date_format = "day" And Not theday = "0" Then
            SQL = SQL & " and theday=" & Val(theday)
        End If
        If date_format = "week" And Not week_id = "0" Then
            SQL = SQL & " and week_id=" & Val(week_id)
        End If
        If Not thefilter = "" Then
            ' info_id is compared as a number through Val. Any other column is compared as quoted
            ' text with quotes doubled, so O'Neil becomes 'O''Neil'.
            If Not filter_mode = "info_id" Then
                SQL = SQL & " and " & xtable_name & "." & filter_mode & "='" & Replace(thefilter, "'", "''") & "'"
            Else
                SQL = SQL & " and " & xtable_name & "." & filter_mode & "=" & Val(thefilter)
            End If
        End If

        ' Any value other than "1", including a missing one, restricts the query to mailer=0.
        If Not mailer = "1" Then
            SQL = SQL & " and mailer=0"
        Else
            SQL = SQL & " and mailer=1"
        End If

        SQL = SQL & group_by
        recordset = New TaldaTo.recordset
        recordset.connectionString = Session("connectionStringLOG")
        recordset.open(SQL, False, False)

        Response.Write("<graph caption='" & caption & "' subCaption='' yaxisname='Number Of Visits' xaxisname='" & xaxisname & "' numdivlines='2' zeroPlaneColor=""333333"" zeroPlaneAlpha='40'  canvasbgcolor='FFC700' gridbgcolor='FFECAA' hovercapbg='FFECAA' hovercapborder='F47E00' divlinecolor='F47E00'>")

        colorAR(0) = "33FF66"
        colorAR(1) = "FF6600"
        colorAR(2) = "3399FF"
        colorAR(3) = "009966"
        colorAR(4) = "CC3399"
        colorAR(5) = "FFCC33"
        colorAR(6) = "6699CC"
        colorAR(7) = "CC3366"
        colorAR(8) = "33FF66"
        colorAR(9) = "FF6600"
        colorAR(10) = "3399FF"
        colorAR(11) = "009966"
        colorAR(12) = "CC3399"
        colorAR(13) = "FFCC33"
        colorAR(14) = "6699CC"
        colorAR(15) = "CC3366"
        colorAR(16) = "33FF66"
        colorAR(17) = "FF6600"
        colorAR(18) = "3399FF"
        colorAR(19) = "009966"
        colorAR(20) = "CC3399"


        'Iterate through the data
        Select Case date_format
            ' Walks all 24 hours in order against rows sorted by thehour. The cursor moves on only
            ' when the current row's hour equals i, so hours without visits write no set. For
            ' example, rows for hours 3 and 7 produce exactly two sets, coloured colorAR(3) and
            ' colorAR(7).
            Case "day"
                For i = 0 To 23

                    Dim col = colorAR(i Mod 21)

                    If Not recordset.eof Then
                        If i = CInt(recordset("thehour")) Then

                            Response.Write("<set name='" & i & "' link=""javascript:filter('thehour'," & i & ");"" value='" & recordset("number_of_visits") & "' color='" & col & "'/>")

                            If Not recordset.eof Then recordset.movenext()
                        End If
                    End If
                Next
            Case "week"
                ' The other modes start numbering at 1, so their first bar is coloured colorAR(1),
                ' not colorAR(0).
                i = 1
                While Not recordset.eof

                    Dim col = colorAR(i Mod 21)

                    ' The label joins day and month, for example "12/3". The link calls a
                    ' client-side filter function with the column name and the day value.
                    Response.Write("<set name='" & recordset("theday") & "/" & recordset("themonth") & "' link=""javascript:filter('theday'," & recordset("theday") & ");"" value='" & recordset("number_of_visits") & "' color='" & col & "'/>")

                    i = i + 1

                    recordset.movenext()
                End While

            Case "month"
                i = 1
                While Not recordset.eof

                    Dim col = colorAR(i Mod 21)

                    Response.Write("<set name='" & recordset("theday") & "' link=""javascript:filter('theday'," & recordset("theday") & ");"" value='" & recordset("number_of_visits") & "' color='" & col & "'/>")

                    i = i + 1

                    recordset.movenext()
                End While


            Case "year"
                i = 1
                While Not recordset.eof

                    Dim col = colorAR(i Mod 21)

                    Response.Write("<set name='" & recordset("themonth") & "' link=""javascript:filter('themonth'," & recordset("themonth") & ");"" value='" & recordset("number_of_visits") & "' color='" & col & "'/>")

                    i = i + 1

                    recordset.movenext()
                End While

        End Select
        Response.Write(" </graph>")

        ' Closed only after every row has been written, since the loops above read from the open
        ' recordset.
        recordset.close()
        recordset = Nothing

    End Sub

End Class

''' <summary>
''' Works like country_chart, except that the data address carries report_name=screen.
''' </summary>
Public Class screen_chart
    Inherits iChangePage

    Public Xstring, XMLdata As String, ChartFile As String = "", XMLurl As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()


        XMLurl = "reportXML.aspx?" & Request.ServerVariables("Query_String") & "&report_name=screen"
        XMLurl = Server.UrlEncode(XMLurl)

        ChartFile = Request("chart")
        If ChartFile = "" Then ChartFile = Application("DefualtPieChartFile")

        Me.DataBind()
    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

End Class

''' <summary>
''' Lists the pages requested in one session, newest first, through the reportTable repeater, and
''' exposes the row count as total_pages for the markup.
''' </summary>
Public Class session_route
    Inherits iChangePage

    Protected WithEvents reportTable As System.Web.UI.WebControls.Repeater
    Public total_pages, total_requests
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()

        ' Response.Expires is measured in minutes, so -100000 marks the page as already expired
        ' and makes the browser fetch it again. ScriptTimeout is measured in seconds.
        Response.Buffer = True

        Response.CacheControl = "Private"
        Response.Expires = -100000
        Server.ScriptTimeout = 99999

        Dim session_id = Request("session_id")
        Dim theday = Request("theday")
        Dim themonth = Request("themonth")
        Dim theyear = Request("theyear")
        Dim week_id = Request("week_id") : If week_id = "" Then week_id = "0"
        Dim site_id = Request("site_id")
        ' This pattern is stricter than the one in the other pages, because \W also removes dots.
        ' An empty result falls back to the default log table.
        Dim xtable_name = Regex.Replace("" & Request("xtable_name"), "\W", "")
        If xtable_name = "" Then xtable_name = "drarario_counterx"

        Dim filter_mode
        filter_mode = Request("filter_mode")
        Dim thefilter = Request("thefilter")

        Dim mailer = Request("mailer")

        Dim sql As Object, recordset As TaldaTo.recordset


        sql = "SELECT info_title, file_name , date_entered FROM " & xtable_name & " "
        sql = sql & " WHERE "
        ' Quotes in session_id are doubled, because the value sits inside a quoted string literal.
        sql = sql & " session_id='" & Replace(session_id, "'", "''") & "'"
        sql = sql & " ORDER BY date_entered DESC"

        recordset = New TaldaTo.recordset
        With recordset
            .connectionString = Session("connectionStringLOG")
            .open(sql, False, False)
            ' Read before the eof test, so total_pages is set even when no rows come back.
            total_pages = .recordcount
            ' The repeater gets a data source only when rows exist; otherwise it renders nothing.
            If Not .eof Then
                reportTable.DataSource = .data
                reportTable.DataBind()
            End If
            .close()
        End With
        recordset = Nothing


        ' A page-level DataBind also binds child controls, so reportTable is bound again with the
        ' same source while total_pages is evaluated in the markup.
        Me.DataBind()

    End Sub

End Class

''' <summary>
''' Writes one stored e-mail body, chosen by log_id, directly as the response.
''' </summary>
Public Class show_mail
    Inherits iChangePage

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'This placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Prerender()

        Dim recordSet As New TaldaTo.recordset
        ' Val makes log_id numeric, so "abc" becomes 0.
        Dim sql = "select email_content from drarario_mail_log where log_id=" & Val(Request("log_id"))

        ' This reads through the application connection string, not the session log connection
        ' used by the other pages.
        recordSet.connectionString = Application("connectionString")
        recordSet.open(sql, False, False)


        If Not recordSet.eof Then
            ' The content is written exactly as stored. When no row matches, the response body
            ' stays empty.
            Response.Write(recordSet("email_content"))
        End If
        recordSet.close()
        recordSet = Nothing

    End Sub

End Class
