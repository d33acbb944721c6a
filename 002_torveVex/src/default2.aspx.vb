Option Compare Text

Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Page that reads report settings from the request, can move old counter rows into the archive
''' table, runs the general report when validate is 1, and always fills the table-name list before
''' data binding.
''' </summary>
Public Class _default2 : Inherits iChangePage
    Public Xsite_url As String
    Public thedate As String
    Public older_date As String
    Public ReportDate As Date
    Public visualDate As String
    Public theFilter As String
    Public theyear, themonth, theday, week_id As Object
    Public filter_mode As String
    Public report As New MJLOG.reporter
    Public IDE As New MJIDE.MJapp
    Public sInfo As New MJIDE.siteInfo
    Public requestedReports As String
    Public requestedReportsList As String
    Public DD As Object
    Public site_id, from_date, to_date As Object
    Public date_format As Object
    Public mailer As String
    ''' <summary>
    ''' Stays "inline" unless the request carries a filter_mode, in which case Page_Load sets it to
    ''' "hidden".
    ''' </summary>
    Public panelMode As String = "inline"

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

    Protected WithEvents XtableNameLst As System.Web.UI.WebControls.DropDownList
    Protected WithEvents DateFormatLst As System.Web.UI.WebControls.DropDownList

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        ' A missing parameter comes back as Nothing, which VB treats as equal to "", so both
        ' absent and empty values fall back to the current time; a value that is not a date makes
        ' Convert.ToDateTime throw.
        If Request("reportDate") <> "" Then
            ReportDate = Convert.ToDateTime(Request("ReportDate"))
        Else
            ReportDate = DateTime.Now
        End If
        visualDate = ReportDate.ToShortDateString

        Response.Buffer = True
        Response.CacheControl = "Private"
        ' Response.Expires is in minutes, so a large negative value marks the response as already
        ' expired and a browser will not reuse a cached copy.
        Response.Expires = -100000
        Server.ScriptTimeout = 99999

        filter_mode = Request("filter_mode")

        If filter_mode <> "" Then : panelMode = "hidden" : End If

        ' The trailing comma means an empty request yields exactly ",", which is how the next test
        ' detects that no reports were chosen; "browsers,countries" becomes "browsers,countries,".
        requestedReports = Request("requestedReports") & ","
        requestedReportsList = requestedReports
        ' A new selection is saved in a cookie for three months; with no selection the last saved
        ' list is restored instead. requestedReportsList keeps the request value, so it holds just
        ' "," when the cookie supplies the list.
        If requestedReports <> "," Then
            Dim cookie00 As New System.Web.HttpCookie("requestedReports")
            cookie00.Value = requestedReports
            cookie00.Expires = System.DateTime.Now.AddMonths(3)
            Response.Cookies.Add(cookie00)
        Else
            If Request.Cookies("requestedReports") IsNot Nothing Then
                Dim myCookie As System.Web.HttpCookie
                myCookie = Request.Cookies("requestedReports")
                requestedReports = myCookie.Value
            End If

        End If

        ' This local variable hides the public site_id field, so the field is not set by
        ' Page_Load.
        Dim site_id As Object
        theFilter = Request("thefilter")
        mailer = Request("mailer")
        site_id = Request("site_id")
        ' A non-empty value that is not numeric makes CInt throw; an absent value falls back to
        ' the session's site.
        If site_id <> "" Then
            site_id = CInt(site_id)
        Else
            site_id = Session("site_id")
        End If


        Dim Xtable_name As Object = Request("Xtable_name")
        ' With no table named in the request, the default counter table is used for clearing,
        ' reporting and the report's Xtable_name.
        If Xtable_name = "" Then
            Xtable_name = "drarario_counterx"
        End If


        date_format = Request("date_format")


        Dim from_day, from_week, from_month As Object
        from_day = Request("from_day")
        from_week = Request("from_week")
        from_month = Request("from_month")

        ' Under Option Compare Text the match is case-insensitive, so "Year" also selects the
        ' year-only form; otherwise thedate is the full date converted to a string in the current
        ' culture.
        If date_format = "year" Then
            thedate = Year(ReportDate)
        Else
            thedate = ReportDate
        End If

        ' Clear mode moves rows dated on or before older_date from the chosen table into
        ' drarario_counterx_archive, then deletes them from the source.
        If Request("mode") = "clear" Then
            site_id = Request("site_id")

            ' Here site_id comes only from the request: an absent value gives 0 through CInt of
            ' Nothing, while an empty or non-numeric value throws.
            site_id = CInt(site_id)
            Dim olderDate As Object
            olderDate = Trim(Request("older_date"))
            ' Closing brackets in the table name and single quotes in the date are doubled so each
            ' stays inside its delimiter; style 103 reads the date as day/month/year, so 03/04 is
            ' the third day of the fourth month.
            Dim sql As Object = "select * from  [" & Replace(CStr(Xtable_name), "]", "]]") & "] where site_id=" & site_id & " and date_entered<=convert(datetime,'" & Replace(CStr(olderDate), "'", "''") & "',103)"
            Dim rs00 As New TaldaTo.Recordset
            Dim DATAfld As Object

            rs00.connectionString = Session("connectionStringLOG")
            rs00.open(sql, , )

            Dim rs01 As New TaldaTo.Recordset
            rs01.connectionString = Session("connectionStringLOG")
            ' This recordset is opened only as the target for addnew in the loop below, so the
            ' rows it returns are not read.
            sql = "select * from drarario_counterx_archive where serial=0"
            rs01.open(sql, , )
            ' Each source row is first copied and saved to the archive and only then deleted, so a
            ' failure in update stops the loop before that row is removed.
            While Not rs00.eof

                rs01.addnew()


                ' dataFld is the DATAfld declared above, since VB names are case-insensitive; null
                ' fields are skipped so the archive column keeps whatever value addnew gives it.
                For Each dataFld In rs00.Rows.Values
                    If Not IsDBNull(dataFld.value) Then rs01(dataFld.key) = dataFld.value
                Next
                rs01.update()

                rs00.delete()

                rs00.movenext()

            End While

            rs00.close()
            rs00 = Nothing
            rs01.close()
            rs01 = Nothing

        End If

        ' The report runs only when validate is 1; without it the page shows just the form and the
        ' table list.
        If Request("validate") = "1" Then

            theyear = DateAndTime.Year(ReportDate)
            themonth = DateAndTime.Month(ReportDate)
            theday = DateAndTime.Day(ReportDate)
            ' Week 1 is the week containing January 1 and weeks start on the system's first day,
            ' so a date in the first days of January gives 1.
            week_id = DatePart(DateInterval.WeekOfYear, ReportDate, Microsoft.VisualBasic.FirstDayOfWeek.System, FirstWeekOfYear.Jan1)

            'get some site attributes
            Xsite_url = sInfo.site_url(site_id)

            ' These properties must be set before generalReport runs, since the call passes only
            ' the format and the date.
            report.Xtable_name = Xtable_name
            report.filter_mode = filter_mode
            report.thefilter = theFilter
            report.day = theday
            report.month = themonth
            report.year = theyear

            report.generalReport(date_format, ReportDate)

        End If

        ' The table list is filled on every request, before DataBind, whether or not a report was
        ' run.
        report.FillTableName(Me.XtableNameLst)
        Me.DataBind()

    End Sub

End Class


''' <summary>
''' Control-panel page that defaults the log connection string, can clear and compact the log
''' database, and fills the year, month, day and database lists with the request's choices
''' preselected.
''' </summary>
Public Class panel : Inherits iChangePage
    Public Xsite_url As String
    Public thedate As String
    Public older_date As String
    Public ReportDate As Date
    Public visualDate As String
    Public theFilter As String
    Public week_id As Object
    Public filter_mode As String
    Public report As New MJLOG.reporter
    Public IDE As New MJIDE.MJapp
    Public sInfo As New MJIDE.siteInfo
    Public requestedReports As String
    Public requestedReportsList As String
    Public DD As Object
    Public site_id, from_date, to_date As Object
    Public date_format As Object
    Public mailer As String
    Public panelMode As String = "inline"
    ''' <summary>
    ''' Numeric forms of the theyear, theday and themonth request values, used to preselect the
    ''' matching list items.
    ''' </summary>
    Public theyearVal, thedayVal, themonthVal As Integer
    Protected theyear As System.Web.UI.WebControls.DropDownList
    Protected themonth As System.Web.UI.WebControls.DropDownList
    Protected theday As System.Web.UI.WebControls.DropDownList
    Protected DBlistBox As System.Web.UI.WebControls.DropDownList

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        ' An empty or missing session value takes the application-wide connection string, so later
        ' requests keep any database chosen through changeConnectionStringLog.
        If Session("connectionStringLOG") = "" Then
            Session("connectionStringLOG") = Application("connectionStringLOG")
        End If

        If Request("reportDate") <> "" Then
            ReportDate = Convert.ToDateTime(Request("ReportDate"))
        Else
            ReportDate = DateTime.Now
        End If
        visualDate = ReportDate.ToShortDateString

        Response.Buffer = True
        Response.CacheControl = "Private"
        Response.Expires = -100000
        Server.ScriptTimeout = 99999

        filter_mode = Request("filter_mode")

        If filter_mode <> "" Then : panelMode = "hidden" : End If

        requestedReports = Request("requestedReports") & ","
        requestedReportsList = requestedReports
        If requestedReports <> "," Then
            Dim cookie00 As New System.Web.HttpCookie("requestedReports")
            cookie00.Value = requestedReports
            cookie00.Expires = System.DateTime.Now.AddMonths(3)
            Response.Cookies.Add(cookie00)
        Else
            If Request.Cookies("requestedReports") IsNot Nothing Then
                Dim myCookie As System.Web.HttpCookie
                myCookie = Request.Cookies("requestedReports")
                requestedReports = myCookie.Value
            End If

        End If

        Dim site_id As Object
        theFilter = Request("thefilter")
        mailer = Request("mailer")
        site_id = Request("site_id")
        If site_id <> "" Then
            site_id = CInt(site_id)
        Else
            site_id = Session("site_id")
        End If
        site_id = 1


        Dim Xtable_name As Object = Request("Xtable_name")
        If Xtable_name = "" Then
            Xtable_name = "drarario_counterx"
        End If


        date_format = Request("date_format")
        Dim from_day, from_week, from_month As Object
        from_day = Request("from_day")
        from_week = Request("from_week")
        from_month = Request("from_month")

        If date_format = "year" Then
            thedate = Year(ReportDate)
        Else
            thedate = ReportDate
        End If

        ' Clear mode empties the log data through the reporter and then compacts log.mde using the
        ' session's connection string.
        If Request("mode") = "clear" Then
            Dim reporter_ As New MJLOG.reporter
            reporter_.clearData()
            Dim DB_Tasks_ As New MJLOG.DBTasks
            DB_Tasks_.CompactAccessDB(Session("connectionStringLOG").ToString, "log.mde")
        End If


        ' Val returns 0 for missing or non-numeric text, and 0 is what selects today's value as
        ' the default below.
        theyearVal = Val(Request("theyear")) : thedayVal = Val(Request("theday")) : themonthVal = Val(Request("themonth"))
        theyear.Items.Clear()

        Dim listItem0 As New ListItem
        ' Only two years are offered, last year and this year.
        For counter As Integer = Year(System.DateTime.Now.AddYears(-1)) To Year(System.DateTime.Now)
            listItem0 = New ListItem
            listItem0.Value = counter
            listItem0.Text = counter

            theyear.Items.Add(listItem0)
        Next
        ' A year outside the list makes FindByValue return Nothing, so setting Selected throws and
        ' the empty Catch leaves the list with no explicit selection.
        If theyearVal <> 0 Then
            Try
                theyear.Items.FindByValue(theyearVal).Selected = True
            Catch
            End Try
        Else
            theyear.Items.FindByValue(Year(Now())).Selected = True
        End If

        theday.Items.Clear()

        ' Day choices run 1 to 31 for every month; a request value such as 45 is not found and is
        ' ignored through the same empty Catch.
        For counter As Integer = 1 To 31
            listItem0 = New ListItem
            listItem0.Value = counter
            listItem0.Text = counter

            theday.Items.Add(listItem0)
        Next
        If thedayVal <> 0 Then
            Try
                theday.Items.FindByValue(thedayVal).Selected = True
            Catch
            End Try
        Else
            theday.Items.FindByValue(Day(Now())).Selected = True
        End If

        themonth.Items.Clear()

        For counter As Integer = 1 To 12
            listItem0 = New ListItem
            listItem0.Value = counter
            listItem0.Text = counter

            themonth.Items.Add(listItem0)
        Next
        If themonthVal <> 0 Then
            Try
                themonth.Items.FindByValue(themonthVal).Selected = True
            Catch
            End Try
        Else
            themonth.Items.FindByValue(Month(Now())).Selected = True
        End If

        ' The database list is filled during Load, before postback event handlers run, so
        ' changeConnectionStringLog checks the posted value against this list.
        IDE.DBlist(Me.DBlistBox)
        Me.DataBind()

    End Sub

    ''' <summary>
    ''' Postback handler that points the session's log connection string at the database picked in
    ''' DBlistBox.
    ''' </summary>
    Sub changeConnectionStringLog(ByVal sender As Object, ByVal e As EventArgs)
        ' If no DBlistBox value was posted, ToString on Nothing throws.
        Dim selectedDB As String = Request("DBlistBox").ToString
        ' Only a name already offered in the list is accepted; any other value leaves the
        ' connection string unchanged.
        If Me.DBlistBox.Items.FindByValue(selectedDB) Is Nothing Then
            Return
        End If
        ' The connection string is the configured base plus the application data path plus the
        ' chosen database name, and it replaces the session value that Page_Load otherwise leaves
        ' in place.
        Session("connectionStringLOG") = ConfigurationSettings.AppSettings("connectionStringLOGbase").ToString & Application("application_data") & selectedDB
        IDE.DBlist(Me.DBlistBox)
    End Sub


End Class

''' <summary>
''' Report page that reads the same settings as _default2 but takes the site URL from application
''' state and the day, month and year for the report straight from the request.
''' </summary>
Public Class reports : Inherits iChangePage
    Public Xsite_url As String
    Public thedate As String
    Public older_date As String
    Public ReportDate As Date
    Public visualDate As String
    Public theFilter As String
    Public theyear, themonth, theday, week_id As Object
    Public filter_mode As String
    Public report As New MJLOG.reporter
    Public IDE As New MJIDE.MJapp
    Public sInfo As New MJIDE.siteInfo
    Public requestedReports As String
    Public requestedReportsList As String
    Public DD As Object
    Public site_id, from_date, to_date As Object
    Public date_format As Object
    Public mailer As String
    Public panelMode As String = "inline"

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        If Request("reportDate") <> "" Then
            ReportDate = Convert.ToDateTime(Request("ReportDate"))
        Else
            ReportDate = DateTime.Now
        End If
        visualDate = ReportDate.ToShortDateString

        Response.Buffer = True
        Response.CacheControl = "Private"
        Response.Expires = -100000
        Server.ScriptTimeout = 99999

        filter_mode = Request("filter_mode")

        If filter_mode <> "" Then : panelMode = "hidden" : End If

        requestedReports = Request("requestedReports") & ","
        requestedReportsList = requestedReports
        If requestedReports <> "," Then
            Dim cookie00 As New System.Web.HttpCookie("requestedReports")
            cookie00.Value = requestedReports
            cookie00.Expires = System.DateTime.Now.AddMonths(3)
            Response.Cookies.Add(cookie00)
        Else
            If Request.Cookies("requestedReports") IsNot Nothing Then
                Dim myCookie As System.Web.HttpCookie
                myCookie = Request.Cookies("requestedReports")
                requestedReports = myCookie.Value
            End If

        End If

        Dim site_id As Object
        theFilter = Request("thefilter")
        mailer = Request("mailer")
        site_id = Request("site_id")
        If site_id <> "" Then
            site_id = CInt(site_id)
        Else
            site_id = Session("site_id")
        End If
        site_id = 1


        Dim Xtable_name As Object = Request("Xtable_name")
        If Xtable_name = "" Then
            Xtable_name = "drarario_counterx"
        End If

        date_format = Request("date_format")
        Dim from_day, from_week, from_month As Object
        from_day = Request("from_day")
        from_week = Request("from_week")
        from_month = Request("from_month")


        If date_format = "year" Then
            thedate = Year(ReportDate)
        Else
            thedate = ReportDate
        End If

        ' With validate set, theyear, themonth and theday are still derived from ReportDate, but
        ' the report itself receives the raw request values below.
        If Request("validate") = "1" Then

            theyear = Year(ReportDate)
            themonth = Month(ReportDate)
            theday = Day(ReportDate)
            week_id = DatePart(DateInterval.WeekOfYear, ReportDate, Microsoft.VisualBasic.FirstDayOfWeek.System, FirstWeekOfYear.Jan1)

            'get some site attributes
            Xsite_url = Application("site_url")

            report.Xtable_name = Xtable_name
            report.filter_mode = filter_mode
            report.thefilter = theFilter

            ' These are the request strings from the panel's lists, so missing parameters leave
            ' the report properties as Nothing.
            report.day = Request("theday")
            report.month = Request("themonth")
            report.year = Request("theyear")

            report.generalReport(date_format, ReportDate)

        End If


        Me.DataBind()

    End Sub

End Class

''' <summary>
''' Frame page whose Load only runs Prerender and then binds, so its binding expressions see the
''' state Prerender leaves.
''' </summary>
Public Class reports_frame : Inherits iChangePage
    Private designerPlaceholderDeclaration As System.Object

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Me.DataBind()
    End Sub

End Class

''' <summary>
''' Returns chart data as XML, choosing the generator method from the report_name request value.
''' </summary>
Public Class reportXML : Inherits iChangePage
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Declared without a type, so it is an Object.
    ''' </summary>
    Public Xstring
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        Dim flash As New MJLOG.FusionCharts
        Dim reportName As String = Request("report_name")
        Dim formResult As String

        ' Under Option Compare Text the names match case-insensitively; an unknown or missing name
        ' leaves formResult as Nothing, and the response is then an empty body with the XML
        ' content type.
        Select Case reportName
            Case "trends"
                formResult = flash.getXMLData
            Case "browsers"
                formResult = flash.BrowsersGetXMLData
            Case "countries"
                formResult = flash.CountryGetXMLData
            Case "color_depth"
                formResult = flash.color_depthXMLData
            Case "screen"
                formResult = flash.screenXMLData

        End Select


        ' The content type is set after the chart call returns, just before its result is written.
        Response.ContentType = "text/xml"
        Response.Write(formResult)

    End Sub

End Class
