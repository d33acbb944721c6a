Option Compare Text
Option Strict Off
Option Explicit On


Public Class browser_chart
	Inherits iChangePage
	
	Public Xstring As String
	Public XMLdata As String
	Public ChartFile As String = ""
	Public XMLurl As String = ""
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
#Region " Web Form Designer Generated Code "
	
	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		
	End Sub
	
	
	
#End Region
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Prerender()
		'Put user code to initialize the page here
		
		XMLurl = "reportXML.aspx?" & Request.ServerVariables("Query_String") & "&report_name=browsers"
		XMLurl = Server.UrlEncode(XMLurl)
		
		ChartFile = Request("chart")
		
		If ChartFile = "" Then
			ChartFile = CType(Application("DefualtPieChartFile"), String)
		End If
		
		Me.DataBind()
		
	End Sub
	
End Class
