Option Compare Text

Public Class upload_preview
	Inherits iChangePage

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
		Dim FileName As String
		Dim rsUp As TaldaTo.Recordset
		Dim upload_id As String = Request.Item("upload_id")
		Dim strSQL As String = "select file_name from drarario_upload_manager where upload_id=" & CLng(upload_id)
		rsUp = New TaldaTo.Recordset
		rsUp.open(strSQL, False, False)
		If Not rsUp.eof Then
			FileName = rsUp.item("file_name")
		End If
		rsUp.close()
		rsUp = Nothing
		If InStr(1, FileName, ".jpg", CompareMethod.Text) > 0 Or InStr(1, FileName, ".jpeg", CompareMethod.Text) > 0 Or InStr(1, FileName, ".gif", CompareMethod.Text) > 0 Or InStr(1, FileName, ".bmp", CompareMethod.Text) > 0 Then
			Response.Write("<img src=""" & Application("images_folder") & "/" & FileName & """>")
		Else
			Response.Redirect(Application("images_folder") & "/" & FileName)

		End If
	End Sub

End Class
