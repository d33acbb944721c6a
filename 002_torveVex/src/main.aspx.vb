Option Compare Text

Public Class main
	Inherits iChangePage

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Public lstSites As System.Web.UI.WebControls.DropDownList

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Function changeLanguage(ByVal site_id)
		Dim MainApp As New MJIDE.MJapp
	End Function
	Function changeSite(ByVal site_id)
		Prerender()
		Dim MainApp As New MJIDE.MJapp
		MainApp.ChangeSite(site_id)

	End Function
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Prerender()
		Me.DataBind()
	End Sub

End Class
