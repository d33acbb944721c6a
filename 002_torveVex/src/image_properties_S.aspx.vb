Option Compare Text
Option Strict Off
Option Explicit On 
Public Class image_properties_S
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
    ''' Filled with the file name, path and dimensions in Page_Load before its thumbnail and
    ''' original-image strings are requested.
    ''' </summary>
    Public media As New MelvoLio.mediaClass
    ''' <summary>
    ''' In a VB Dim list with one trailing As, every name is String, so the numeric width and height
    ''' are stored as text.
    ''' </summary>
    Private _width, _height, _size, _Fname, _OFname, _IMGSTR, _IMGSTRTHUMB As String

    ''' <summary>
    ''' These public properties hold the values that Me.DataBind exposes to the page; Page_Load sets
    ''' them before binding.
    ''' </summary>
    Property IMGSTRTHUMB() As String
        Get
            Return _IMGSTRTHUMB
        End Get
        Set(ByVal Value As String)
            _IMGSTRTHUMB = Value
        End Set
    End Property

    Property IMGSTR() As String
        Get
            Return _IMGSTR
        End Get
        Set(ByVal Value As String)
            _IMGSTR = Value
        End Set
    End Property

    Property OFname() As String
        Get
            Return _OFname
        End Get
        Set(ByVal Value As String)
            _OFname = Value
        End Set
    End Property

    Property width() As String
        Get
            Return _width
        End Get
        Set(ByVal Value As String)
            _width = Value
        End Set
    End Property

    Property height() As String
        Get
            Return _height
        End Get
        Set(ByVal Value As String)
            _height = Value
        End Set
    End Property

    Property size() As String
        Get
            Return _size
        End Get
        Set(ByVal Value As String)
            _size = Value
        End Set
    End Property

    Property Fname() As String
        Get
            Return _Fname
        End Get
        Set(ByVal Value As String)
            _Fname = Value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Dim material_id, sql, UploadTo
        Dim rs As TaldaTo.Recordset
        Dim fname As String
        Dim tmpA() As String
        Dim img As System.Drawing.Image
        material_id = Request("material_id")
        If Not material_id = "" Then
            ' Val then CLng make the id numeric before it is put into the query, so text such as
            ' "abc" becomes 0.
            sql = "select * from drarario_editor_materials where material_id=" & CLng(Val(material_id))
            rs = New TaldaTo.Recordset
            rs.open(sql, False, False)
            ' When no row matches, _Fname stays Nothing and fname becomes just the upload
            ' directory path.
            If rs.eof = False Then
                _Fname = rs("file_name")
            End If
            rs.close()
            rs = Nothing
            UploadTo = Application("images_folder")
            Dim UploadDir As String
            UploadDir = Server.MapPath(UploadTo)
            fname = UploadDir & _Fname

            Dim ext As String
            ' The extension is whatever follows the last dot, so "a.b.JPG" gives "JPG", and Option
            ' Compare Text lets that match "jpg".
            tmpA = Split(fname, ".")
            ext = tmpA(tmpA.Length - 1)
            If ext = "gif" Or ext = "jpg" Or ext = "png" Or ext = "bmp" Then
                ' Only these four types are opened to read their pixel size; for any other file,
                ' width, height and the media dimensions stay unset.
                img = System.Drawing.Image.FromFile(fname)
                _width = img.Width
                _height = img.Height
                media.fileName = _Fname
                media.filePath = UploadTo
                media.width = _width
                media.height = _height
                ' Disposing releases the handle FromFile keeps on the file.
                img.Dispose()
            End If
            Dim fi As New IO.FileInfo(fname)
            IMGSTRTHUMB = media.get_material_thumb(_Fname, 0, 0, "", "", "Default")
            ' The path is cleared after the thumbnail call, so the original-image string is built
            ' with an empty filePath.
            media.filePath = ""
            IMGSTR = media.get_material_string_original(_Fname, 0, 0, "", "Default")
            ' FileInfo.Length throws if the file does not exist, which includes the no-row case
            ' above.
            size = media.CalcFileSize(fi.Length)
            Dim nameParts As Object = Split(_Fname, "@")
            If UBound(nameParts) > 0 Then
                _Fname = nameParts(1)
            End If
            ' Binding happens only when a material_id was supplied; otherwise the page renders
            ' unbound.
            Me.DataBind()
        End If
    End Sub

End Class
