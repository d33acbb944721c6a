Option Compare Text
Public Class image_bank_folders
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected lblTree As System.Web.UI.WebControls.Label

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim bank As New MelvoLio.ImageBank
        If Request("mode") = "delete_folder" Then
            bank.deleteFolder(CInt(Request("folder_id")))
        End If
        If Request("mode") = "move_folder" Then
            ' send id of folder to be moved, and new parent folder id
            bank.MoveFolder(Request("folder_id"), Request("new_folder_id"))
        End If
        lblTree.Text = bank.GetFolderTree
        Me.DataBind()
    End Sub

End Class
