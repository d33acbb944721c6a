''' <summary>
''' Frame page that previews one image chosen by material_id.
''' </summary>
Public Class IMGpreview_frame
    Inherits torveVex.iChangePage
    Public media As New torveVex.MelvoLio.mediaClass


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
        'Put user code to initialize the page here
        Prerender()

        ' Set before DataBind below, so page expressions on media use the requested image.
        media.material_id = Request("material_id")


        Me.DataBind()

    End Sub

End Class
