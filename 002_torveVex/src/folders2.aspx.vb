Option Compare Text
Option Explicit On
Public Class folders2
	Inherits iChangePage

	Protected WithEvents lblTree As System.Web.UI.WebControls.Label
	Protected direction As String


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
		direction = CType(Context.Items("GuiDirection"), String)
		Prerender()
		Dim mailIDE As New torveVex.MJmail.IDE
		lblTree.Text = mailIDE.GetFolderTree
		DataBind()

	End Sub

End Class
