Option Compare Text
Imports System.Data.SqlClient
Imports System.WEb.UI.WebControls

Public Class cropPhoto
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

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
        ' Put user code to initialize the page here
        Prerender()
        Dim OEpage As New MelvoLio.mediaClassEdit(Request("material_id"))
        Dim properties As String = Request("properties")
        properties = Replace(properties, "px", "")
        Dim width As Object
        Dim top As Object
        Dim height As Object
        Dim left As Object
        Dim arrProp As Object
        arrProp = properties.Split(";"c)

        width = arrProp(3)
        top = arrProp(2)
        height = arrProp(1)
        left = arrProp(0)
        OEpage.Crop(width, height, top, left)
        Response.Redirect("photo.aspx?material_id=" & Request("material_id"))
    End Sub

End Class
