Option Compare Text

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports torveVex.TaldaTo
Imports torveVex.MJsecurity
Imports torveVex.MJIDE
Imports torveVex.il.co.drarario.license


Public Class register
	Inherits iChangePage
	Protected email As TextBox
	Protected client_name As TextBox
	Protected password As TextBox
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
		If Application("Installation_id") <> "" then
			Response.Redirect("activate.aspx")
		End If
		'Put user code to initialize the page here
		If page.ispostback then
			Dim client_id
			Dim licenseClient as new MJlicense
			client_id = licenseClient.newClient(email.Text, client_name.Text, password.Text)

			Dim strSql As String
			strSql = "select manager_id, email,manager_name, password2 from drarario_manager where email='" & Replace(email.Text, "'", "''") & "'"
			Dim rs As New Recordset
			rs.PrimaryKey = "manager_id"
			rs.open(strSql,true,False)
			
			if rs.eof then
				rs.addnew()
			End if 
			
			rs("email")			=	email.Text
			Dim GK as new GateKeeper
			rs("password2")		=	GK.encriptMe(password.Text)
			rs("manager_name")	=	client_name.Text
			
			rs.update("")
			rs.close()
			application("activeDomain") = "http://" & Request.Url.Authority
			application("client_id") = client_id

			Dim ideApp as New MJapp
			ideApp.SaveVariables()

			Response.Redirect("start_trial.aspx")
		End If
	End Sub

End Class
