Option Compare Text

Imports torveVex.il.co.drarario.license
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationSettings


Public Class activate
	Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents ErrorLBL As System.Web.UI.WebControls.Label

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim ClientGUID As String = Request.Form.Item("client_id")
		Dim ProductKey As String = Request.Form.Item("ProductKey")
		Dim InstallationGUID As String = Request.Form.Item("Installation_id")
		' LOCAL_ADDR is the server's own IP address as IIS reports it, so this value comes from
		' the server and never from the posted form.
		Dim MACString As String = Request.ServerVariables("LOCAL_ADDR")
		Dim ActivationCode As String = Request.Form.Item("Activation_code")
		Dim result As Object
		' Activation runs only on a postback, so the first GET just renders the form.
		If Page.IsPostBack Then
			Dim License As New MJlicense()
			result = License.ActivateLicense(ClientGUID, ProductKey, InstallationGUID, MACString, ActivationCode)
			' result is an Object, so this is a late-bound string comparison; Option Compare Text
			' makes it case-insensitive, so "true" also counts as success.
			If result = "True" Then
				' Application state is shared by every session, so these values hold the last
				' successful activation for the whole site.
				Application("client_id") = ClientGUID
				Application("ProductKey") = ProductKey
				Application("Installation_id") = InstallationGUID

				Dim ProductInstance As New MJIDE.MJapp
				ProductInstance.SaveVariables()

				Response.Redirect("activation_complete.aspx")
			Else
				' Any result other than "True" is shown to the user as the error text.
				ErrorLBL.Text = result & ", please check your data and try again."

			End If

		End If

	End Sub

End Class
