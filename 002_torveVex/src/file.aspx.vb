Option Compare Text
''' <summary>
''' Page for creating or editing one row of drarario_upload_manager. When the post carries
''' validate=1 it saves the form values. Whenever an upload_id is known, it reloads that row for
''' display.
''' </summary>
Public Class file
    Inherits iChangePage
    ''' <summary>
    ''' Client script set only after a save. It makes the parent frame's FilePanel reload files.aspx
    ''' for the saved folder.
    ''' </summary>
    Public ScriptAction As String
    Public folder_id As Integer
#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' These are filled from the request first. They are then overwritten with the stored values
    ''' when an upload_id is known, so the rendered page shows what the database holds.
    ''' </summary>
    Public file_title, file_name, password, owner_id, upload_id, date_entered As Object
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents folder_id_list As System.Web.UI.WebControls.DropDownList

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
        upload_id = ""
        ' The folder comes from the posted dropdown. When the dropdown is absent, folder 0 is
        ' used.
        If Request("folder_id_list") <> Nothing Then
            folder_id = Request("folder_id_list")
        Else
            folder_id = 0
        End If

        Dim validateFlag As Object
        validateFlag = Trim(Request("validate"))
        file_name = Trim(Request("file_name"))
        owner_id = Trim(Request("owner_id"))
        file_title = Request("file_title")
        password = Request("password")
        date_entered = Request("date_entered")
        upload_id = Request("upload_id")
        If validateFlag = "1" Then
            Dim table As New TaldaTo.Recordset
            ' With no upload_id the query asks for upload_id=0. When that yields no row, the eof
            ' check below adds a new record, so the save becomes an insert.
            If upload_id = "" Then
                Sql = "select file_name, upload_id,site_id,file_title,passwordSTR, folder_id ,owner_id from drarario_upload_manager where upload_id=0"
            Else
                ' CLng(Val()) reduces the posted id to a number. For example, "12abc" gives 12.
                ' The site_id condition limits the match to the session's site.
                Sql = "select file_name, upload_id,site_id,file_title,passwordSTR, folder_id ,owner_id from drarario_upload_manager where upload_id=" & CLng(Val(upload_id)) & " and site_id=" & Session("site_id")
            End If

            table.open(Sql, True, True)

            ' No matching row, whether a new file or an id from another site, means a new record
            ' is added instead of an existing one being updated.
            If table.eof Then
                table.addnew()
            End If
            table("file_name") = file_name
            table("file_title") = file_title
            table("owner_id") = Session("manager_id")
            table("site_id") = Session("site_id")
            table("passwordSTR") = password
            table("folder_id") = folder_id
            ' Set to the key column name before update. After update it is read back as the row's
            ' upload_id, which is how a fresh insert learns its new id.
            table.returnValue = "upload_id"
            table.update(True)

            upload_id = table.returnValue
            table.close()
            table = Nothing
            ScriptAction = "parent.all_items.FilePanel.document.location.href='files.aspx?folder_id=" & folder_id & "&hyperlink='+top.hyperlink;"
            '***********************************************************************************
        End If
        ' Runs after a save, using the id just returned, or when an id was passed in. This is the
        ' only place date_entered is taken from the database.
        If Not IsDBNull(upload_id) And Not upload_id = "" Then

            Sql = "select * from drarario_upload_manager where upload_id=" & CLng(Val(upload_id)) & " and site_id=" & Session("site_id")
            Dim readTable As New TaldaTo.Recordset
            readTable.open(Sql, False, False)
            file_name = Trim(readTable("file_name"))
            file_title = readTable("file_title")
            date_entered = readTable("date_entered")
            password = readTable("passwordSTR")
            folder_id = readTable("folder_id")
            readTable.close()
            readTable = Nothing
        End If

        Dim MainApp As New MJIDE.MJapp
        ' Fills the folder dropdown, passing the current folder_id. DataBind must follow so the
        ' page's binding expressions pick up the reloaded fields.
        MainApp.uploadManagerFolderList(folder_id_list, folder_id)
        DataBind()
    End Sub
End Class
