Option Compare Text
Option Explicit On
''' <summary>
''' Imports subscribers into one mailing list from comma-separated text posted in importFile. The
''' first line names the columns, and each later non-blank line becomes a subscription row whose
''' fields fill the columns of the same name. Each row also gets list_id and the session's site_id.
''' A row whose email already exists on that list is skipped. Every outcome is appended to log as an
''' HTML line, and DataBind then renders it.
''' </summary>
Public Class import
	Inherits iChangePage
	Public thefile As String
	Public list_id As String
	Public log As String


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
		' Flushing here sends the prerendered output before a possibly long import loop starts.
		Response.Flush()
		list_id = Request.Item("list_id")
		thefile = Request.Item("importFile")


		If Request.Item("validate") = "1" And Request.Item("list_id") <> "" AndAlso MJmail.IDE.SiteList(Val(list_id)) Then
			Dim columnNames
			Dim lst_data() As String = Split(thefile, vbNewLine)
			Dim row
			Dim rst As New TaldaTo.Recordset
			Dim sql As String
			Dim emailColumn
			Dim col

			' Header names are trimmed and, under Option Compare Text, matched case-insensitively,
			' so " Email" is found as the email column.
			columnNames = Split(lst_data(0), ",")
			sql = "select site_id, "
			For col = 0 To UBound(columnNames)
				If Trim(columnNames(col)) = "email" Then
					emailColumn = col
				End If
			Next


			For row = 1 To UBound(lst_data)

				If Trim(lst_data(row)) <> "" Then


					Dim data() As String = Split(Trim(lst_data(row)), ",")
					ReDim Preserve data(UBound(columnNames))

					If Not IsDBNull(data) Then
						' Single quotes in the email are doubled so a value like o'neil stays
						' inside the SQL string literal.
						sql = "select *  from drarario_mail_subscriptions where email='" & Replace(data(emailColumn), "'", "''") & "' and list_id=" & Val(list_id)
						rst.open(sql, True, False)
						Dim msg As String

						If rst.eof Then
							rst.addnew()
							msg = ""
						Else
							log &= Trim(data(emailColumn)) & " allready exists<br>"
							msg = "duplicate"
						End If

						If msg = "" Then
							For col = 0 To UBound(columnNames)
								rst.item(Trim(columnNames(col))) = Trim(data(col))
							Next
							rst.item("list_id") = list_id
							rst.item("site_id") = Session("site_id")
							log &= Trim(data(emailColumn)) & " Imported ok.<br>"

							rst.update("")
						End If
						rst.close()
						msg = ""

					End If
				End If

			Next
			rst = Nothing

		End If
		DataBind()

	End Sub



End Class
