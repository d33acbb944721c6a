Option Compare Text
Public Class FileManagerDialog
    Inherits iChangePage
    Private _hyperlink As String
    Public Property hyperlink() As String
        Get
            Return _hyperlink
        End Get
        Set(ByVal Value As String)
            _hyperlink = Value
        End Set
    End Property

#Region " Web Form Designer Generated Code "


    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '    'CODEGEN: This method call is required by the Web Form Designer
        '    'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        '        Put user code to initialize the page here
        _hyperlink = Request("hyperlink")

        DataBind()
    End Sub

End Class
