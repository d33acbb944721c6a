Option Compare Text
Public Class all_items
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    Private _folder_id As Int32
    Public Property folder_id() As Int32
        Get
            Return _folder_id
        End Get
        Set(ByVal Value As Int32)
            _folder_id = Value
        End Set
    End Property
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
        DataBind()

    End Sub

End Class
