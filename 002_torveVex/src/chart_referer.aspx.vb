Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Web.UI.WebControls

Public Class chart_referer
    Inherits torveVex.iChangePage


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Repeater that receives the grouped referer rows; it is bound only when the query returns at
    ''' least one row, so it stays empty otherwise.
    ''' </summary>
    Protected WithEvents reportTable As Repeater
    ''' <summary>
    ''' Untyped page fields: total_pages holds the row count and total_requests the sum of
    ''' number_of_visits, and both are set before the page-level DataBind() at the end of Page_Load
    ''' evaluates the page's binding expressions.
    ''' </summary>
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
        ' Expires is in minutes, so a large negative value marks the response as already expired,
        ' and the private cache setting keeps it to the requesting browser.
        Server.ScriptTimeout = 99999

        Dim date_format = Request("date_format")
        Dim objRec As TaldaTo.Recordset
        Dim filter_mode, thefilter, mailer, sql, reporter
        Dim theday = Request("theday")
        Dim themonth = Request("themonth")
        Dim theyear = Request("theyear")
        Dim week_id = Request("week_id")
        Dim site_id As Integer

        ' An absent or empty week_id is passed on to generateWhere as "0".
        If week_id = "" Then
            week_id = "0"
        End If

        site_id = Session("site_id")

        Dim xtable_name As String

        xtable_name = Request("xtable_name")
        ' The table name is concatenated straight into the SQL, so it must be one or more letters,
        ' digits or underscores; anything else, including a missing value, leaves the sub before
        ' any query runs and the repeater stays unbound.
        If Not System.Text.RegularExpressions.Regex.IsMatch(xtable_name & "", "\A\w+\z") Then
            Exit Sub
        End If

        filter_mode = Request("filter_mode")
        thefilter = Request("thefilter")
        mailer = Request("mailer")

        sql = "SELECT COUNT (referer) AS number_of_visits, referer as ref FROM " & xtable_name
        sql = sql & " WHERE (site_id = " & site_id & " ) AND "

        ' Val turns a missing or non-numeric year into 0 and keeps a leading number, so "2x"
        ' becomes theyear=2.
        sql = sql & " theyear=" & Val(theyear)
        ' exclude internal links
        sql = sql & " and referer not like '%" & Replace(Replace(Request.ServerVariables("SERVER_NAME"), "www.", ""), "'", "''") & "%'"

        reporter = New MJLOG.reporter
        reporter.date_format = date_format
        sql = sql & reporter.generateWhere(filter_mode, xtable_name, theday, themonth, week_id, thefilter, mailer)

        ' Grouping by referer gives one row per distinct referer, with the most frequent first.
        sql = sql & " GROUP BY referer ORDER BY COUNT (referer) DESC"
        objRec = New TaldaTo.Recordset
        objRec.connectionString = Session("connectionStringLOG")
        objRec.open(sql)
        total_pages = objRec.recordcount

        'get the total hits
        Do While Not objRec.eof()                     'Start the data loop
            ' Adds each row's visit count; the variable starts empty, and the first addition turns
            ' it into a number.
            total_requests = total_requests + objRec("number_of_visits")
            objRec.movenext()
        Loop

        ' Rewinds after the summing pass so the repeater sees every row from the start.
        objRec.movefirst()
        If Not objRec.eof Then
            reportTable.DataSource = objRec.data
            reportTable.DataBind()
        End If

        objRec.close()
        objRec = Nothing
        DataBind()
    End Sub

    ''' <summary>
    ''' Plus signs become spaces, and each % followed by two hex digits becomes that character,
    ''' while any other % is kept; for "a+b%41c" the split gives "a b" and "41c", producing "a bAc".
    ''' A DBNull input returns an empty string.
    ''' </summary>
    Function URLDecode(ByVal sConvert)
        Dim aSplit, sOutput, I, sTmp
        If IsDBNull(sConvert) Then
            URLDecode = ""
            Exit Function
        End If
        sOutput = Replace(sConvert, "+", " ")
        aSplit = Split(sOutput, "%")

        If IsArray(aSplit) Then
            sOutput = aSplit(0)
            For I = 0 To UBound(aSplit) - 1
                ' Only the first two characters after the % are tested, so "%4" or "%zz" fall
                ' through to the branch that puts the literal % back.
                If System.Text.RegularExpressions.Regex.IsMatch(aSplit(I + 1), "\A[0-9A-Fa-f]{2}") Then
                    sOutput = sOutput & _
                              Chr(CInt("&H" & Left(aSplit(I + 1), 2))) & _
                      Right(aSplit(I + 1), Len(aSplit(I + 1)) - 2)
                Else
                    sOutput = sOutput & "%" & aSplit(I + 1)
                End If
            Next
        End If

        URLDecode = sOutput
    End Function
End Class
