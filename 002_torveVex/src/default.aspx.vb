Option Compare Text

Imports System.io
Public Class _default1
	Inherits iChangePage

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents email As System.Web.UI.WebControls.TextBox
	Protected WithEvents password As System.Web.UI.WebControls.TextBox
	Protected WithEvents remember As System.Web.UI.WebControls.CheckBox
	Protected WithEvents alert As System.Web.UI.WebControls.Label
	Public ERRMSG As String
	Protected WithEvents lstSites As System.Web.UI.WebControls.DropDownList
	Protected WithEvents sitesTBL As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents loginTBL As System.Web.UI.HtmlControls.HtmlTable
	Protected WithEvents splashTBL As System.Web.UI.HtmlControls.HtmlTable
	Private _bodystr As String
	Private last_username As String
	Private dbl_manager As String
	Protected WithEvents LNGlist As System.Web.UI.WebControls.DropDownList

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Runs on every request, postbacks included, before the page state is rebuilt.
		Dim gkeeper As New MJsecurity.GateKeeper
		gkeeper.availability()
		PageState()

	End Sub
	''' <summary>
	''' No expiry is set, so the chosen language lives in a browser-session cookie only.
	''' </summary>
	Protected Sub LNGlist_Change(ByVal sender As Object, ByVal e As EventArgs)
		Dim lngName As String = LNGlist.SelectedItem.Value
		Response.Cookies("managerCulture").Value = lngName
	End Sub
	Sub LGBTN_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
		' The email is read from the raw posted field rather than from email.Text, while the
		' password comes from the server control.
		process(Request.Form.Item("email"), password.Text)
		PageState()
	End Sub
	Sub SITEBTN_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
		PageState()
		_bodystr = "onLoad='open_panel();'"
	End Sub
	''' <summary>
	''' Parameters are untyped, so they arrive as Object; ERRMSG is copied only when gkeeper.process
	''' returns False.
	''' </summary>
	Sub process(ByVal emailStr, ByVal passwordStr)
		Dim processError As Boolean
		Dim gkeeper As New MJsecurity.GateKeeper
		processError = gkeeper.process(emailStr, passwordStr, remember.Checked)
		If Not processError Then
			ERRMSG = gkeeper.ERRMSG
		End If
	End Sub

	Sub PageState()
		' A missing ManagerEmail cookie makes .Value throw; the empty Catch swallows that and
		' leaves the fields blank.
		Try
			last_username = Server.HtmlEncode(Request.Cookies("ManagerEmail").Value)
			' Pre-filling only on the first load keeps a posted email from being overwritten.
			If Not IsPostBack Then
				email.Text = last_username
				remember.Checked = True
			End If
		Catch
		End Try
		' Request("mode") looks in the query string, form, cookies and server variables, in that
		' order.
		If Request("mode") = "wrong" Then
			alert.Text = "Access denied,<BR>Invalid login<BR>"

		ElseIf Request("mode") = "nodata" Then
			alert.Text = "Access denied,<BR>Missing login information"

		ElseIf Request("mode") = "dbl_manager" Then
			' manager_id is URL-encoded for the link and then HTML-encoded so it stays inside the
			' href attribute.
			alert.Text = "Access denied,<BR>manager already logged in <a href=""logout.asp?manager_id=" & Server.HtmlEncode(Server.UrlEncode(Request("manager_id"))) & """;>would like to take his place?</a>"

		End If
		Dim MainApp As New MJIDE.MJapp
		sitesTBL.Visible = False
		' VB's = Nothing also matches an empty string or zero, so those values count as not logged
		' in.
		If Session("manager_id") = Nothing Then
			loginTBL.Visible = True
			splashTBL.Visible = False
		Else
			loginTBL.Visible = False

		End If
		' When a manager is set but no site is, splashTBL keeps its markup visibility.
		If Not Session("manager_id") = Nothing And Not Session("site_id") = Nothing Then
			splashTBL.Visible = True
			_bodystr = "onLoad='open_panel();'"
		End If
		' Binding runs last, so expressions that read bodystr see the value set just above.
		Page.DataBind()
	End Sub

	Public Property bodystr() As String
		Get
			Return _bodystr
		End Get
		Set(ByVal Value As String)
			_bodystr = Value
		End Set
	End Property
End Class
