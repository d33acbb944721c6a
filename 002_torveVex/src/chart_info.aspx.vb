Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math



''' <summary>
''' Lists info titles with visit counts for the session's site and year, read from a log table named
''' in the request and narrowed by the reporter's WHERE fragment. A first pass over the rows sets
''' total_pages to the row count and total_requests to the sum of visits. The recordset is then
''' rewound and bound to reportTable, and a final DataBind on the page evaluates its binding
''' expressions.
''' </summary>
Public Class chart_info
	Inherits iChangePage
	
	Protected WithEvents reportTable As System.Web.UI.WebControls.Repeater
	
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
		Response.Buffer = True
		Response.CacheControl = "Private"
		' Output is buffered, privately cached and already expired, so each visit fetches fresh
		' figures; the long timeout allows large log tables.
		Response.Expires = - 100000
		Server.ScriptTimeout = 99999
		
		Dim date_format
		date_format = Request("date_format")
		
		Dim site_id, xtable_name, week_id
		Dim theday, themonth, theyear
		Dim filter_mode, thefilter, mailer
		
		
		theday = Request("theday")
		themonth = Request("themonth")
		theyear = Request("theyear")
		
		week_id = Request("week_id")
		
		If week_id = "" Then week_id = "0"
		
		
		site_id = Session("site_id")
		xtable_name = Request("xtable_name")
		' Only letters, digits and underscores remain, since the name is also used in column
		' prefixes below.
		xtable_name = System.Text.RegularExpressions.Regex.Replace(CStr(xtable_name), "\W", "")
		
		
		filter_mode = Request("filter_mode")
		thefilter = Request("thefilter")
		
		mailer = Request("mailer")
		
		Dim sql
		Dim rs As TaldaTo.Recordset
		
		sql = "SELECT info_title, COUNT (" & xtable_name & ".serial) AS number_of_visits , info_id FROM " & xtable_name
		sql = sql & " WHERE (" & xtable_name & ".site_id = " & site_id & " ) AND "
		sql = sql & " theyear=" & Val(theyear)
		
		
		Dim objR As New MJLOG.reporter
		objR.date_format = date_format
		sql = sql & objR.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)
		
		sql = sql & " GROUP BY info_id, info_title ORDER BY COUNT (" & xtable_name & ".serial) DESC"
		
		
		rs = New TaldaTo.Recordset
		rs.ConnectionString = Session("connectionStringLOG")
		rs.open(sql, False, False)
		' The row count is converted to text because the field is a String.
		total_pages = rs.recordcount
		
		
		
		While Not rs.eof
			' Under late binding the String total and the count are added as numbers, so "12" plus
			' 5 stores "17"; the first row starts from Nothing.
			total_requests = total_requests + rs("number_of_visits")
			rs.movenext()
			
		End While
		
		
		' The summing loop leaves the cursor at the end; without the rewind the eof test would
		' skip binding.
		rs.movefirst()
		
		If Not rs.eof Then
			
			reportTable.DataSource = rs.data
			reportTable.DataBind()
			
		End If
		
		rs.close()
		rs = Nothing
		
		' Runs after the totals are set, so binding expressions on the page see their final
		' values.
		Me.DataBind()
		
	End Sub
	''' <summary>
	''' Public so the page markup can bind to them.
	''' </summary>
	Public total_pages As String
	Public total_requests As String
	
	
End Class
