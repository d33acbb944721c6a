Option Compare Text
Option Explicit On

''' <summary>
''' Lists the current site's mailing lists in pages and handles deleting one or several lists.
''' Deletes run before the query, so the listing already reflects them. A list's subscriptions are
''' removed only when the site-restricted delete of the list row returns more than zero. The query
''' is opened with page size and number taken from the request. Each row gets an alternating
''' className before the recordset is bound to RecList.
''' </summary>
Public Class mailing_lists
	Inherits iChangePage

	Protected WithEvents RecList As System.Web.UI.WebControls.Repeater

	Public list_by_list_id As Integer
	Public rst As New TaldaTo.Recordset
	Public JSCRIPT As String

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Prerender()

		If Request.Item("mode") = "updated" Then
			' After a save, the emitted script reloads the parent frame named folders so it shows
			' the changed lists.
			JSCRIPT = "<script> parent.folders.location.reload();</script>"
		End If

		Dim sql As String


		If Request.Item("mode") = "delete" Then
			sql = "delete from drarario_mailing_lists where list_id=" & Val(Request.Item("list_id"))
			' The session site is passed as a parameter, so an id belonging to another site
			' returns zero and its subscriptions are left alone.
			If MJmail.IDE.Run(sql & " and site_id=?", Session("site_id")) > 0 Then
				sql = "delete from drarario_mail_subscriptions where list_id=" & Val(Request.Item("list_id"))
				rst.execute(sql)
			End If
		End If

		If Request.Item("mode") = "multi_action" Then
			If Request.Item("action") = "delete" Then
				' deal holds comma-separated ids; Val turns a non-numeric entry into 0, so "3,x,7"
				' processes ids 3, 0 and 7.
				Dim theDeletes() As String = Split(Request.Item("deal"), ",")
				Dim row As Integer
				For row = 0 To UBound(theDeletes)
					sql = "delete from drarario_mailing_lists where list_id=" & Val(theDeletes(row))
					If MJmail.IDE.Run(sql & " and site_id=?", Session("site_id")) > 0 Then
						sql = "delete from drarario_mail_subscriptions where list_id=" & Val(theDeletes(row))
						rst.execute(sql)
					End If

				Next
			End If

		End If

		' "%" counts as no list; list_by_list_id is kept for the page markup and does not affect
		' the query below.
		If Request.Item("list_id") <> "" And Request.Item("list_id") <> "%" Then
			list_by_list_id = CType(Request.Item("list_id"), Integer)
		Else
			list_by_list_id = CType(Request.Item("list_by_list_id"), Integer)
		End If


		sql = "SELECT drarario_mailing_lists.date_entered, drarario_mailing_lists.list_id, list_name "
		sql &= " FROM drarario_mailing_lists  "
		sql &= " where site_id=" & Session("site_id")
		sql &= " order by list_name"

		If Request.Item("page_size") <> "" Then
			' Without request values the page shows 10 rows starting at page 1.
			rst.PageSize = CInt(Request.Item("page_size"))
		Else
			rst.PageSize = 10
		End If

		If Request.Item("page_number") <> "" Then
			rst.CurrentPage = CInt(Request.Item("page_number"))
		Else
			rst.CurrentPage = 1
		End If


		Dim className As String
		Dim switch As Integer
		rst.open(sql, False, False)
		' switch starts at 0, so rows alternate starting with columnData2: row 1 columnData2
		' (switch 1), row 2 columnData (switch 2), row 3 columnData2 (switch 1).
		While Not rst.eof
			If switch = 1 Then
				className = "columnData"
				switch += 1
			Else
				className = "columnData2"
				switch = 1
			End If
			rst.Item("className") = className
			rst.movenext()


		End While
		' Rewinds after tagging the rows, so the eof test below is true only when the query
		' returned no rows.
		rst.movefirst()
		If Not rst.eof Then

			RecList.DataSource = rst.data
			RecList.DataBind()

		End If

		DataBind()
	End Sub

End Class
