Option Compare Text
Option Explicit On

Public Class send_frame
	Inherits iChangePage
	Public attachments
	Public list_id
	Public email_id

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

	Public Function get_list_size(ByVal list_id) As String
		Dim sql, list_size
		Dim rst As TaldaTo.Recordset
		sql = "select count(subscription_id) as list_size from drarario_mail_subscriptions where list_id=" & Val(list_id)


		rst = New TaldaTo.Recordset
		rst.open(CType(sql, String), False, False)
		If Not rst.eof Then
			list_size = rst("list_size")
		End If
		rst.close()
		rst = Nothing
		get_list_size = CType(list_size, String)

	End Function

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Prerender()
		attachments = Request.Item("attachments")
		list_id = Request.Item("list_id")
		email_id = Request.Item("email_id")

		DataBind()
	End Sub

End Class
