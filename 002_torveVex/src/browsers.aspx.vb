Option Compare Text
Option Strict Off
Option Explicit On


''' <summary>
''' Writes XML chart data counting visits per browser version for the session's site, read from a
''' log table whose name comes from the request. Request values for year, day, month, week, filter
''' and mailer narrow the query, partly through a WHERE fragment from MJLOG.reporter. The rows are
''' grouped by version and ordered from most to least visits. Each row becomes a set element with a
''' cycling color, and the first row is marked as sliced.
''' </summary>
Public Class browsers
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
		Prerender()
		'Put user code to initialize the page here
		
		Dim chartColors(100)
		
		' Only indexes 0 to 20 are filled, and the colors repeat every eight entries; the Mod 21
		' below keeps the index among the filled ones, so row 23 uses index 2.
		chartColors(0) = "33FF66"
		chartColors(1) = "FF6600"
		chartColors(2) = "3399FF"
		chartColors(3) = "009966"
		chartColors(4) = "CC3399"
		chartColors(5) = "FFCC33"
		chartColors(6) = "6699CC"
		chartColors(7) = "CC3366"
		chartColors(8) = "33FF66"
		chartColors(9) = "FF6600"
		chartColors(10) = "3399FF"
		chartColors(11) = "009966"
		chartColors(12) = "CC3399"
		chartColors(13) = "FFCC33"
		chartColors(14) = "6699CC"
		chartColors(15) = "CC3366"
		chartColors(16) = "33FF66"
		chartColors(17) = "FF6600"
		chartColors(18) = "3399FF"
		chartColors(19) = "009966"
		chartColors(20) = "CC3399"
		
		Dim site_id, xtable_name, week_id
		Dim theday, themonth, theyear
		Dim filter_mode, thefilter, mailer, date_format
		
		theday = Request("theday")
		themonth = Request("themonth")
		theyear = Request("theyear")
		
		week_id = Request("week_id")
		
		' An empty week id is sent on to the reporter as "0".
		If week_id = "" Then week_id = "0"
		
		
		site_id = Session("site_id")
		xtable_name = Request("xtable_name")
		' Every non-word character is removed, so "log_x; y" becomes "log_xy" before it is used as
		' a table name.
		xtable_name = System.Text.RegularExpressions.Regex.Replace(CStr(xtable_name), "\W", "")
		
		
		filter_mode = Request("filter_mode")
		thefilter = Request("thefilter")
		
		mailer = Request("mailer")
		
		date_format = Request("date_format")
		
		Dim rowsCounter
		Dim sql
		Dim rs As TaldaTo.Recordset
		
		Dim objR As MJLOG.reporter
		
		Response.Write("<graph caption='User Browsers'" & _
		" subCaption=''" & _
		" yaxisname='Number of visits'" & _
		" xaxisname='Browser Split'" & _
		" numdivlines='2'" & _
		" zeroPlaneColor='333333'" & _
		" zeroPlaneAlpha='40'  canvasbgcolor='FFC700' gridbgcolor='FFECAA' hovercapbg='FFECAA' hovercapborder='F47E00' divlinecolor='F47E00'>")
		
		sql = "select COUNT (Browser_version) as number_of_visits ,Browser_version from " & xtable_name & " WHERE "
		' Val yields 0 for text that is not numeric, so a missing year filters on theyear=0.
		sql = sql & " theyear=" & Val(theyear)
		sql = sql & " and site_id=" & Val(site_id)
		
		objR = New MJLOG.reporter
		objR.date_format = date_format
		' The reporter's fragment follows the site_id test and comes before GROUP BY.
		sql = sql & objR.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)
		
		sql = sql & " GROUP BY Browser_version "
		' The descending order puts the most visited version first, and that is the row marked
		' isSliced.
		sql = sql & " order by COUNT (Browser_version) desc"
		
		rs = New TaldaTo.Recordset
		
		rs.ConnectionString = Session("connectionStringLOG")
		rs.open(sql, False, False)
		
		rowsCounter = 0
		Do While Not rs.eof
			Response.Write("<set ")
			If rowsCounter = 0 Then
				Response.Write("isSliced='1' ")
			End If
			' Browser names are escaped for the single-quoted attribute, and the count is written
			' as an integer.
			Response.Write("name='" & System.Security.SecurityElement.Escape(rs("Browser_version")) & "' value='" & CInt(rs("number_of_visits")) & "' color='" & chartColors(rowsCounter Mod 21) & "'/> ")
			
			
			rowsCounter = rowsCounter + 1
			rs.movenext()
		Loop
		
		rs.close()
		rs = Nothing
		
		Response.Write(" </graph>")
		
	End Sub
	
	
	
End Class
