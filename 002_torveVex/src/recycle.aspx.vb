Option Compare Text

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class recycle
	Inherits iChangePage 

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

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
		'Put user code to initialize the page here
		Prerender()
		Me.DataBind()
	End Sub

	
End Class
