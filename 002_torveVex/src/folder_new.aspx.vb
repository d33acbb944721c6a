Option Compare Text
Option Strict Off
Option Explicit On 
Public Class folder_new
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Stays empty unless the request carries validate=1; otherwise it holds the script text built
    ''' after a folder-creation attempt.
    ''' </summary>
    Public func As String
    Public folder_id
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim sql
        Dim rs As TaldaTo.Recordset
        Dim snap As Integer
        Dim folder_name As Object
        ' The posted folder_id is the parent under which the new folder is created; an empty value
        ' is turned into 0 below.
        folder_id = Request("folder_id")
        If Request("validate") = "1" Then
            folder_name = Request("folder_name")
            If folder_id = "" Then
                folder_id = 0
            End If
            If Not folder_name = "" Then
                ' The filter on folder_id=0 only opens the folders table for addnew; the new row's
                ' key comes back through returnValue.
                sql = "select * from drarario_materials_folders where folder_id=0"
                rs = New TaldaTo.Recordset
                rs.open(sql, False, False)
                rs.addnew()
                rs("folder_name") = folder_name
                rs("parent_id") = folder_id
                rs("site_id") = Session("site_id")
                ' update(True) fills returnValue from the named column, so folder_id switches from
                ' the parent id to the new folder's id.
                rs.returnValue = "folder_id"
                rs.update(True)
                folder_id = rs.returnValue
                snap = folder_id
                rs.close()
                rs = Nothing
            End If
            ' With an empty folder_name, snap stays 0 and folder_id keeps the parent id; for
            ' example, an empty parent and an empty name give snap=0&folder_id=0.
            func = "parent.Image_bank.folders.location.href='image_bank_folders.aspx?snap=" & snap & "&folder_id=" & folder_id & _
                 "';parent.images_frame.rows = '100%, 0%';"
        End If
        Me.DataBind()
    End Sub

End Class
