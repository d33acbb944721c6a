Option Compare Text
Option Explicit On

''' <summary>
''' Creates or edits one subscriber and fills the list dropdown list_idOBJ. A posted subscription_id
''' that does not join to a list of the session's site is first reset to "0". On validate=1 with a
''' list accepted by SiteList, the row is found and updated, or added, and a new row's id comes from
''' returnValue. Afterwards a zero id only fills the dropdown with list_id preselected. Any other id
''' reloads the row into rst, preselects its list and binds the page.
''' </summary>
Public Class recipient_information_inside
	Inherits iChangePage


	Protected WithEvents list_idOBJ As System.Web.UI.WebControls.DropDownList

	Public rst As New TaldaTo.Recordset
	Public JavaScriptLine As String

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

		Dim list_id As Integer = CInt(Request.Item("list_id"))
		Dim email As String
		Dim strSQL As String
		Dim subscription_id As String = Request.Item("subscription_id")
		' Ownership check: the count joins the subscription to its list and requires the list's
		' site to be the session site; a zero count downgrades the id to "0".
		If Val(subscription_id) <> 0 AndAlso MJmail.IDE.Run("select count(*) from drarario_mail_subscriptions inner join drarario_mailing_lists on drarario_mail_subscriptions.list_id=drarario_mailing_lists.list_id where subscription_id=? and drarario_mailing_lists.site_id=?", Val(subscription_id), Session("site_id")) = 0 Then subscription_id = "0"

		Dim create As Boolean

		If Request.Item("validate") = "1" AndAlso MJmail.IDE.SiteList(Val(Request.Item("list_idOBJ"))) Then
			email = Request.Item("email")

			' The list chosen in the dropdown replaces the list_id from the query string for both
			' the save and the redisplay.
			list_id = CInt(Request.Item("list_idOBJ"))
			If IsDBNull(subscription_id) Then
				subscription_id = 0
			End If

			' subscription_id is Nothing only when the request carried none; the lookup is then by
			' email and list, so posting the same email to the same list again updates that row.
			If Not subscription_id Is Nothing Then
				strSQL = "select email, list_id, name,site_id,subscription_id  from drarario_mail_subscriptions where subscription_id=" & Val(subscription_id)
			Else
				strSQL = "select email, list_id, name,site_id,subscription_id  from drarario_mail_subscriptions where email='" & Replace(email, "'", "''") & "' and list_id=" & list_id
			End If
			' Set before open so the generated subscription_id can be read after update when a row
			' is added.
			rst.returnValue = "subscription_id"
			rst.open(strSQL, True, False)
			If rst.eof Then
				rst.addnew()
				create = True
			End If
			rst.Item("email") = email
			rst.Item("list_id") = list_id
			rst.Item("name") = Request.Item("name")
			rst.Item("site_id") = Session("site_id")
			rst.update(True)
			If create Then
				subscription_id = rst.returnValue
			End If
			rst.close()


		End If

		Dim mailer As New torveVex.MJMail.IDE
		' An id of 0 means nothing to show; the dropdown is filled with list_id preselected and
		' the page is not data-bound.
		If IsDBNull(subscription_id) = True Or CType(subscription_id, Double) = 0 Then
			mailer.mailingLists(list_idOBJ, list_id)
		Else
			strSQL = "select date_entered, email, list_id, name,site_id,subscription_id   from drarario_mail_subscriptions where subscription_id=" & subscription_id

			rst.open(strSQL, False, False)
			If Not rst.eof Then
				' Preselects the list the stored subscription belongs to, not the list_id from the
				' request.
				mailer.mailingLists(list_idOBJ, rst.Item("list_id"))
				DataBind()
			End If
			rst.close()
			rst = Nothing
		End If

	End Sub

End Class
