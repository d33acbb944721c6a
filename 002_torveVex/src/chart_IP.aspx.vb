Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Web.UI.WebControls

Public Class chart_IP
    Inherits torveVex.iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents reportTable As Repeater
    Public total_pages, total_requests

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Response.Buffer = True
        Response.CacheControl = "Private"
        Response.Expires = -100000
        Server.ScriptTimeout = 99999

        Dim objRec As TaldaTo.Recordset
        Dim filter_mode, thefilter, mailer, sql, reporter, date_format
        Dim theday = Request("theday")
        Dim themonth = Request("themonth")
        Dim theyear = Request("theyear")
        Dim week_id = Request("week_id")
        Dim site_id As Integer
        Dim xtable_name As String
        If week_id = "" Then
            week_id = "0"
        End If
        site_id = Session("site_id")

        xtable_name = Request("xtable_name")
        If Not System.Text.RegularExpressions.Regex.IsMatch(xtable_name & "", "\A\w+\z") Then
            Exit Sub
        End If
        filter_mode = Request("filter_mode")
        thefilter = Request("thefilter")
        mailer = Request("mailer")
        date_format = Request("date_format")

        objRec = New TaldaTo.Recordset
        sql = "SELECT top 1000  countryLONG, country_code, COUNT (" & xtable_name & ".country_code) AS number_of_visits "
        sql = sql & " ," & xtable_name & ".ip_address  as IP FROM "
        sql = sql & xtable_name
        sql = sql & " LEFT OUTER JOIN drarario_country ON drarario_country.countrySHORT="
        sql = sql & xtable_name
        sql = sql & ".country_code "
        sql = sql & " WHERE  " & xtable_name & ".site_id = " & site_id
        sql = sql & " and theyear=" & Val(theyear)

        reporter = New MJLOG.reporter
        reporter.date_format = date_format
        sql = sql & reporter.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)
        sql = sql & "  GROUP BY  site_id, countryLONG,country_code, " & xtable_name & ".ip_address"
        sql = sql & " ORDER BY COUNT (" & xtable_name & ".serial)  DESC"
        objRec.connectionString = Session("connectionStringLOG")
        objRec.open(sql)
        total_pages = objRec.recordcount

        'get the total hits
        Do While Not objRec.eof()                     'Start the data loop
            total_requests = total_requests + objRec("number_of_visits")
            objRec.movenext()
        Loop

        objRec.movefirst()
        If Not objRec.eof Then
            total_pages = objRec.recordcount
            reportTable.DataSource = objRec.data
            reportTable.DataBind()
        End If

        objRec.close()
        objRec = Nothing
        DataBind()
    End Sub

End Class
