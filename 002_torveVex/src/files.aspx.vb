Option Compare Text
Public Class files
    Inherits iChangePage
    Public folder_id As Object
    Protected BinList As System.Web.UI.WebControls.Repeater
#Region " Web Form Designer Generated Code "


    Public upload_id As Object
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
        Dim Sql As String
        folder_id = Request("folder_id")
        If folder_id = "" Then
            folder_id = 0
        End If

        Dim table As New TaldaTo.Recordset
        Dim filesStr, filename
        If Request("mode") = "delete" Then
            Sql = "select file_name from drarario_upload_manager where upload_id=" & CLng(Val(Request("upload_id"))) & " and site_id=" & Session("site_id")
            table.PrimaryKey = "upload_id"
            table.open(Sql, True, False)
            If Not table.eof Then
                filename = table("file_name")
                table.delete()
            End If
            table.close()
            If System.IO.File.Exists(Server.MapPath(Application("images_folder")) & "\" & filename) Then
                System.IO.File.Delete(Server.MapPath(Application("images_folder")) & "\" & filename)
            End If
        End If

        Sql = "select file_title,file_name,upload_id,folder_id from drarario_upload_manager where folder_id=" & CLng(Val(folder_id)) & " and site_id=" & Session("site_id")
        table.open(Sql, False, False)

        While Not table.eof
            filesStr = Split(table("file_name"), "@")
            If UBound(filesStr) > 0 Then
                table.Rows("file_name").value = filesStr(1)
            End If
            table.movenext()
        End While
        table.movefirst()
        BinList.DataSource = table.data
        DataBind()
        table.close()
        table = Nothing
    End Sub
End Class
