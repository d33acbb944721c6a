Option Compare Text

Imports System.IO
Imports System.Drawing.Printing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Web
Imports System.Web.HttpServerUtility

Public Class find_image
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
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        Dim rsn As torveVex.TaldaTo.Recordset
        Dim strSQL, strID As String
        strSQL = "select material_id from drarario_editor_materials where file_name='" & Replace(Request("filename"), "'", "''") & "'"
        rsn = New torveVex.TaldaTo.Recordset
        rsn.open(strSQL, False, False)
        If rsn.EOF = False Then
            strid = rsn("material_id")
        End If

        rsn.close()
        rsn = Nothing

        If strid <> "" Then
            Response.Redirect("photoShop.aspx?material_id=" & strid)
        Else
            Response.Redirect("NoImage.aspx")
        End If
    End Sub

End Class

Public Class history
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        If Request("move") = "-1" Then
            If Session("PhotoWorkStage") > 0 Then
                Session("PhotoWorkStage") -= 1
            End If
        Else
            'new change goes to history. Current history stage goes 1 up
            Session("PhotoWorkStage") += 1
        End If
        Response.Redirect("photo.aspx?material_id=" & Request("material_id"))
    End Sub

End Class

Public Class menu_array1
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

End Class

Public Class NoImage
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        DataBind()
    End Sub

End Class

Public Class Photo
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
    Public EditPhoto As New torveVex.MelvoLio.mediaClassEdit
    Private _material_id As Int32
    Dim _height, _width As Integer

    Public Property height() As Integer
        Get
            Return _height
        End Get
        Set(ByVal Value As Integer)
            _height = Value
        End Set
    End Property

    Public Property width() As Integer
        Get
            Return _width
        End Get
        Set(ByVal Value As Integer)
            _width = Value
        End Set
    End Property

    Public Property material_id() As Int32
        Get
            Return _material_id
        End Get
        Set(ByVal Value As Int32)
            _material_id = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        _material_id = Request("material_id")
        EditPhoto.EditMode = True
        EditPhoto.material_id = _material_id

        Dim mapFolder As String = Server.MapPath(Application("images_folder"))
        Dim filePath As String = Server.MapPath(EditPhoto.TempFileName())

        If System.IO.File.Exists(filePath) Then
            Dim img As System.Drawing.Image = System.Drawing.Image.FromFile(filePath)
            _width = img.Width
            _height = img.Height
            img.Dispose()
            Me.DataBind()
        End If
        EditPhoto = Nothing

    End Sub

End Class

Public Class PhotoActions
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
    End Sub

End Class

Public Class photoShop
    Inherits iChangePage
    Private _material_id As Int32

    Public Property material_id() As Int32
        Get
            Return _material_id
        End Get
        Set(ByVal Value As Int32)
            _material_id = Value
        End Set
    End Property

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        _material_id = Request("material_id")
        'set on 0 when photoShop loads so back/forward functionality keeps working
        Session("PhotoWorkStage") = 0
        DataBind()
    End Sub

End Class

Public Class Resize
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
    End Sub

End Class

Public Class resizePhoto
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim saveMode As String = Request("saveMode")
        Dim editPhoto As New torveVex.MelvoLio.mediaClassEdit(CInt(Request("material_id")))
        Dim s As String = Request("properties")
        Dim width, height As Object
        width = s.Split(";")(1)
        height = s.Split(";")(0)
        editPhoto.Resize(height, width)
        If saveMode = "true" Then
            Response.Redirect("SavePhoto.aspx?material_id=" & Request("material_id"))
        Else
            Response.Redirect("photo.aspx?material_id=" & Request("material_id"))
        End If

    End Sub

End Class

Public Class RotatePhoto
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim _material_id As Int32 = Request("material_id")
        Dim editPhoto As New torveVex.MelvoLio.mediaClassEdit(_material_id)
        Dim degrees As String = Request("Rotation")
        editPhoto.Rotate(degrees)
        Response.Redirect("photo.aspx?material_id=" & _material_id)
    End Sub

End Class

Public Class SavePhoto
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
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim editPhoto As New torveVex.MelvoLio.mediaClassEdit(CInt(Request("material_id")))
        If Request("Copy") <> "true" Then
            editPhoto.Save()
        Else
            editPhoto.SaveAs()
        End If
        Response.Redirect("photo.aspx?material_id=" & editPhoto.material_id)
    End Sub

End Class

Public Class texto
    Inherits iChangeControl

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents fontName As System.Web.UI.WebControls.DropDownList
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        fontName.Items.Clear()

        Dim myfont As New InstalledFontCollection
        For Each family As FontFamily In myfont.Families
            Dim li As New ListItem
            li.Value = family.Name
            li.Text = family.Name
            fontName.Items.Add(li)
        Next
        DataBind()

    End Sub

End Class

Public Class hyperlink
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
    Public email, href, link_type, mytarget As String
    Public counter As Object

    Protected WithEvents prefix As System.Web.UI.WebControls.DropDownList

    Protected WithEvents target As System.Web.UI.WebControls.DropDownList

    Protected WithEvents sitemap As System.Web.UI.WebControls.Label
    Public url As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim si As New torveVex.MJIDE.siteInfo

        url = Replace(Application("activeDomain"), "http://", "")
        If Not IsDBNull(Application("approot")) Then url = url & Application("approot")

        Dim txt As Object = Request("txt")
        Dim counter As Int32 = InStr(1, txt, "://")
        Dim s1, s2 As Int32
        If counter > 0 Then
            s1 = InStr(counter + 3, txt, Chr(34))
            s2 = InStr(counter + 3, txt, " ")

            If s2 > 0 And (s2 < s1 Or s1 = 0) Then s1 = s2
            If s1 > 0 Then
                href = Mid(txt, counter + 3, s1 - counter - 3)
            Else
                href = Mid(txt, counter + 3, Len(txt))
            End If

        Else
            counter = InStr(1, txt, ":")
            s1 = InStr(counter + 1, txt, Chr(34))
            s2 = InStr(counter + 1, txt, " ")
            If s2 > 0 And (s2 < s1 Or s1 = 0) Then s1 = s2
            If s1 > 0 Then href = Mid(txt, counter + 1, s1 - counter - 1)
            email = href
        End If

        counter = InStr(1, txt, "target=")
        If counter > 0 Then
            s1 = InStr(counter + 7, txt, " ")
            If s1 = 0 Then s1 = Len(txt) + 1
            mytarget = Mid(txt, counter + 7, s1 - (counter + 7))

        End If
        If Not IsDBNull(txt) Then
            If InStr(txt, "http://") > 0 Then link_type = "http://"
            If InStr(txt, "mailto:") > 0 Then link_type = "mailto:"
            If InStr(txt, "https://") > 0 Then link_type = "https://"
            If InStr(txt, "ftp://") > 0 Then link_type = "ftp://"
            If InStr(txt, "phoneto:") > 0 Then link_type = "phoneto:"
        End If

        Dim linkTree As New torveVex.MJIDE.HyperlinkTreeView
        linkTree.prefixList(prefix, link_type)
        linkTree.targetList(target, mytarget)
        sitemap.Text = linkTree.GetFolderTree()
        DataBind()
    End Sub

End Class

Public Class info_editor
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        DataBind()

    End Sub

End Class

Public Class instable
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

End Class

Public Class select_color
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        DataBind()

    End Sub

End Class

Public Class select_color_inside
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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        Dim colorsHtml
        Dim rs As New torveVex.TaldaTo.Recordset
        Dim cont, i As Integer
        Dim strsql As String

        If Request("mode") = "delete" Then
            Dim del As New System.Data.OleDb.OleDbCommand("delete from  drarario_colors_picker where color_id=? and site_id=?", New System.Data.OleDb.OleDbConnection(Application("connectionString")))
            del.Parameters.Add(New System.Data.OleDb.OleDbParameter("?", CLng(Val(Request("color_id")))))
            del.Parameters.Add(New System.Data.OleDb.OleDbParameter("?", Session("site_id")))
            del.Connection.Open()
            del.ExecuteNonQuery()
            del.Connection.Close()
        End If


        If Request("color") <> "" Then
            strsql = "select top 1 color_id,sort,color_hex,site_id  from drarario_colors_picker"
            rs.open(strsql, False, False)
            If rs.eof = True Then
                cont = 0
            Else
                cont = rs("sort") + 1
            End If
            rs.addnew()
            rs("color_hex") = Trim(Request("color"))
            rs("sort") = cont
            rs("site_id") = Session("site_id")
            rs.update()
            rs.close()
        End If

        strsql = "select color_hex,color_id from drarario_colors_picker where site_id=" & Session("site_id") & " order by sort"
        rs.open(strsql, False, False)
        While rs.eof = False

            colorsHtml = colorsHtml & "<td  valign=""top"" width=""10""><table border=0 cellspacing=0 cellpadding=0 bgcolor=#000000 style=""cursor: hand;""><tr><td height=""1"" bgcolor=""#000000""></td>"
            colorsHtml = colorsHtml & "</tr>"
            For I = 1 To 12
                If rs.eof = False Then
                    colorsHtml = colorsHtml & "<tr><td bgcolor=""#" & Server.HtmlEncode(Convert.ToString(rs("color_hex"))) & """ onMousedown=""if(event.button==2) deleteColor('" & ScriptAttr(rs("color_id")) & "');"" onClick=""View('" & ScriptAttr(rs("color_hex")) & "')"" onDBLClick=""Set('" & ScriptAttr(rs("color_hex")) & "')"" height=10 width=10></td>"
                    colorsHtml = colorsHtml & "</tr><tr><td height=""1"" bgcolor=""#000000""></td></tr>"

                    rs.movenext()
                End If
            Next
            colorsHtml = colorsHtml & "</table></td>"
        End While
        rs.close()
        rs = Nothing

        dbColors.Text = colorsHtml
        DataBind()
    End Sub

    Private Function ScriptAttr(ByVal value As Object) As String
        Dim s As String = Convert.ToString(value)
        s = s.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n")
        Return Server.HtmlEncode(s)
    End Function

    Protected WithEvents dbColors As System.Web.UI.WebControls.Label

End Class
