Option Compare Text

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Win32
Imports torveVex.TaldaTo
Imports torveVex.MJsecurity
Imports torveVex.il.co.drarario.license

Public Class relogin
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

	Protected defaultPath as string
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim GK as new GateKeeper
		GK.LogOff()
		defaultPath = Application("approot") & "/IC/default.aspx"
	End Sub
End Class
