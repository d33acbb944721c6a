Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Security.Principal
Imports System.Web.UI.WebControls
Public Class color_chart
    Inherits torveVex.iChangePage

#Region " Web Form Designer Generated Code "

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Public Xstring As String
    Public XMLdata As String
    Public ChartFile As String = ""
    Public XMLurl As String = ""

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        XMLurl = "reportXML.aspx?" & Request.ServerVariables("Query_String") & "&report_name=color_depth"
        XMLurl = Server.UrlEncode(XMLurl)
        ChartFile = Request("chart")
        If ChartFile = "" Then ChartFile = Application("DefualtPieChartFile")

        DataBind()
    End Sub

End Class
