Option Compare Text
Option Explicit On

''' <summary>
''' Lists subscribers in pages and handles single and bulk deletes. Each delete is limited by a
''' subquery to lists owned by the session's site. With a keyword, the query searches emails
''' containing it across the site's subscriptions, optionally narrowed to one list. Without a
''' keyword it shows a single list, and the id becomes 0 when SiteList rejects it. Paging and
''' alternating className values follow the mailing list page, and the rows bind to RecList.
''' </summary>
Public Class reciepients
	Inherits iChangePage

	Protected WithEvents RecList As System.Web.UI.WebControls.Repeater

	Public list_by_list_id As Integer
	Public rst As New TaldaTo.Recordset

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

		Dim sql As String

		If Request.Item("mode") = "delete" Then
			sql = "delete from drarario_mail_subscriptions where subscription_id=" & Val(Request.Item("subscription_id"))
			' The subquery keeps the delete within lists of the session site, so a subscription_id
			' from another site matches no rows.
			MJmail.IDE.Run(sql & " and list_id in (select list_id from drarario_mailing_lists where site_id=?)", Session("site_id"))
		End If

		If Request.Item("mode") = "multi_action" Then
			' Bulk delete is triggered by multi_action_mode, not by action as on the mailing list
			' page.
			If Request.Item("multi_action_mode") = "delete" Then
				' deal holds comma-separated ids; each is converted with Val, so a non-numeric
				' entry becomes 0.
				Dim theDeletes() As String = Split(Request.Item("deal"), ",")
				Dim row As Integer
				For row = 0 To UBound(theDeletes)
					sql = "delete from drarario_mail_subscriptions where subscription_id=" & Val(theDeletes(row))
					MJmail.IDE.Run(sql & " and list_id in (select list_id from drarario_mailing_lists where site_id=?)", Session("site_id"))

				Next
			End If

		End If


		If Request.Item("list_id") <> "" And Request.Item("list_id") <> "%" Then
			' "%" or an empty list_id falls back to the list_by_list_id value carried over from
			' the previous request.
			list_by_list_id = CType(Request.Item("list_id"), Integer)
		Else
			list_by_list_id = CType(Request.Item("list_by_list_id"), Integer)
		End If

		If Request.Item("keyword") <> "" Then

			sql = "SELECT distinct active_date,list_name, drarario_mail_subscriptions.email, drarario_mail_subscriptions.list_id, name ,subscription_id"
			sql &= " FROM drarario_mail_subscriptions "
			sql &= " INNER JOIN drarario_mailing_lists on drarario_mail_subscriptions.list_id=drarario_mailing_lists.list_id "
			sql &= " where  drarario_mail_subscriptions.site_id=" & Session("site_id") & " and email like '%" & Replace(Trim(Request.Item("keyword")), "'", "''") & "%'"
			' A list id of 0 leaves the search across every list of the site.
			If list_by_list_id <> 0 Then
				sql &= " and drarario_mail_subscriptions.list_id=" & list_by_list_id
			End If

			sql &= " order by drarario_mail_subscriptions.list_id"

		Else
			' Only this branch checks SiteList; a rejected id becomes 0 and the query is filtered
			' on list 0.
			If Not MJmail.IDE.SiteList(list_by_list_id) Then list_by_list_id = 0
			sql = "SELECT distinct name, active_date, list_name,drarario_mail_subscriptions.email, drarario_mail_subscriptions.list_id, subscription_id"
			sql &= " FROM drarario_mail_subscriptions "
			sql &= " INNER JOIN drarario_mailing_lists on drarario_mail_subscriptions.list_id=drarario_mailing_lists.list_id "
			sql &= " where drarario_mail_subscriptions.list_id=" & list_by_list_id
			' Sorted by active_date ascending, then within equal dates by newest subscription_id
			' first.
			sql &= " order by active_date,subscription_id desc "

		End If
		' Page size defaults to 10 and page number to 1 when the request gives none.
		If Request.Item("page_size") <> "" Then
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
		' switch starts at 0, so the first row gets columnData2, the second columnData, and they
		' keep alternating.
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
		' Rewinds after tagging, so eof here is true only when the query returned no rows and the
		' repeater is left unbound.
		rst.movefirst()
		If Not rst.eof Then

			RecList.DataSource = rst.data
			RecList.DataBind()

		End If

		DataBind()
	End Sub


End Class
