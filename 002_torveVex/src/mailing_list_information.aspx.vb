Option Compare Text
Option Explicit On

''' <summary>
''' Creates or edits one mailing list and displays it. On a post with validate=1, the list is looked
''' up by list_id. If no row comes back a new one is added; either way name, description and the
''' session's site are written. The browser is then redirected to mailing_lists.aspx with
''' mode=updated. Without validate, the list row is opened into the public rst for the page's data
''' binding.
''' </summary>
Public Class mailing_list_information
	Inherits iChangePage

	Public rst As TaldaTo.Recordset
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

		Dim list_id As Integer
		If Request.Item("list_id") <> "" Then
			list_id = Request.Item("list_id")
		Else
			list_id = 0
		End If
		Dim strSQL As String
		Dim create As Boolean

		If Request.Item("validate") = "1" Then

			Dim rst As New TaldaTo.Recordset

			strSQL = "select date_entered, site_id,list_description,list_name,list_id from drarario_mailing_lists where list_id=" & list_id

			rst.open(strSQL, True, False)
			If rst.eof Then
				rst.addnew()
				create = True
			End If
			rst.Item("list_name") = Request.Form.Item("list_name")
			rst.Item("list_description") = Request.Form.Item("list_description")
			rst.Item("site_id") = Session("site_id")
			' Naming list_id as the return value before update lets a newly added row's id be read
			' back afterwards.
			rst.returnValue = "list_id"
			rst.update(True)

			If create Then
				list_id = rst.returnValue
			End If
			rst.close()
			rst = Nothing

			' The redirect ends the response, so the display code below never runs after a save.
			Response.Redirect("mailing_lists.aspx?mode=updated")

		End If


		' Assigns the page field rst used by binding; the rst declared inside the save block was a
		' separate local.
		rst = New TaldaTo.Recordset

		If IsDBNull(list_id) = False Then
			strSQL = "select list_id , date_entered , list_name,site_id, list_description   from drarario_mailing_lists where list_id=" & list_id

			rst.open(strSQL, False, False)
			If Not rst.eof Then
				DataBind()
			End If
			rst.close()
			rst = Nothing
		End If

	End Sub




End Class
