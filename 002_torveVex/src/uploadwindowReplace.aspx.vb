Option Compare Text
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.WEb.UI.WebControls

''' <summary>
''' Replaces the file of an existing material, keeping the name stored in the database so existing
''' references still point to it.
''' </summary>
Public Class uploadwindowReplace
    Inherits iChangePage
    ''' <summary>
    ''' Used only to build the thumbnail markup in Page_Load.
    ''' </summary>
    Public media As New MelvoLio.mediaClass

    Protected WithEvents oFile As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btnUpload As System.Web.UI.WebControls.Button
    Protected WithEvents lblUploadResult As System.Web.UI.WebControls.Label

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
    ''' <summary>
    ''' Filled in Page_Load from the material's row. The click handler reads its extension, because
    ''' Page_Load runs first on a postback.
    ''' </summary>
    Public Property file_name As String
    Public Property material_id As Integer
    ''' <summary>
    ''' Holds the markup returned by media.get_material_thumb. Page_Load sets it through the backing
    ''' field _IMGSTRTHUMB.
    ''' </summary>
    Public Property IMGSTRTHUMB As String

    ''' <summary>
    ''' Works the same as in the multi-file upload page: the longer side becomes 60 pixels and each
    ''' side is at least 1.
    ''' </summary>
    Function NewthumbSize(ByVal currentwidth, ByVal currentheight)
        'calculate the right size on thumbnail
        Dim ratio As Double
        If currentheight > currentwidth Then
            ratio = 60 / currentheight
        Else
            ratio = 60 / currentwidth
        End If
        Dim siz As System.Drawing.Size = New System.Drawing.Size(currentwidth * ratio, currentheight * ratio)
        If siz.Height < 1 Then
            siz.Height = 1
        End If
        If siz.Width < 1 Then
            siz.Width = 1
        End If

        Return siz
    End Function
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here

        Prerender()
        Dim id = Request("material_id")
        ' CLng(Val(id)) lets only a number reach the SQL text. Val("12abc") gives 12, and "abc"
        ' gives 0.
        Dim sql = "select * from drarario_editor_materials where material_id=" & CLng(Val(id))
        Dim rs As New TaldaTo.Recordset
        rs.open(sql, False, False)
        ' If no row matches, file_name is left unset.
        If rs.eof = False Then
            file_name = rs("file_name")
        End If
        rs.close()
        rs = Nothing
        Dim imagessourcefolder = Application("images_folder")
        Dim thumbssourcefolder = Application("thumbs_folder")
        Dim path As String = Server.MapPath(imagessourcefolder)
        Dim ImageFileStr As String = path & file_name
        _IMGSTRTHUMB = media.get_material_thumb(file_name, 0, 0, "", "", "Default")
        Me.DataBind()
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        ' The same material_id is read again, so this lookup finds the same row as Page_Load.
        Dim id = Request("material_id")
        Dim sql = "SELECT *  FROM drarario_editor_materials WHERE material_id=" & CLng(Val(id))
        Dim rs As New TaldaTo.Recordset
        rs.open(sql, False, False)
        Dim fname_From_db As String
        If rs.eof = False Then
            ' If no row matches, fname_From_db stays Nothing.
            fname_From_db = rs("file_name")
        End If
        rs.close()
        rs = Nothing

        Dim imagessourcefolder
        Dim thumbssourcefolder
        Dim images_path As String
        imagessourcefolder = Application("images_folder")
        images_path = MapPath(imagessourcefolder)
        'upload the files and get the right info. 

        Dim fileName As String
        Dim imgPath, imgPassPath As String
        ' The client's file name is read but not used for saving.
        fileName = oFile.PostedFile.FileName
        fileName = Path.GetFileName(fileName)
        ' The upload is saved under the name stored in the database, overwriting the current file
        ' in place.
        imgPath = images_path & fname_From_db
        oFile.PostedFile.SaveAs(imgPath)

        thumbssourcefolder = Application("thumbs_folder")
        Dim thumbs_path As String
        thumbs_path = MapPath(thumbssourcefolder)
        ' The thumbnail is written under the same stored name, replacing the old one.
        imgPassPath = thumbs_path & fname_From_db
        Dim arr = Split(file_name, ".")
        Dim filextn As String
        ' The extension comes from file_name as loaded in Page_Load, not from the uploaded file's
        ' name. Option Compare Text makes the match case-insensitive.
        filextn = Right(file_name, 3)
        If filextn = "gif" Or filextn = "jpg" Or filextn = "png" Or filextn = "bmp" Then
            Dim newImage As System.Drawing.Image = System.Drawing.Image.FromFile(imgPath)
            Dim newBitmap As Bitmap
            Dim tmpTmbMaxSize As Size
            tmpTmbMaxSize = New Size
            tmpTmbMaxSize = NewthumbSize(newImage.Width, newImage.Height)
            newBitmap = New Bitmap(newImage, tmpTmbMaxSize.Width, tmpTmbMaxSize.Height)
            newBitmap.Save(imgPassPath)
            ' Disposing the image releases the lock Image.FromFile holds on the saved file.
            newImage.Dispose()
            newBitmap.Dispose()
        End If

        ' Reloads the image panel in the parent frame, then sends this frame to the properties
        ' page for the same numeric id.
        lblUploadResult.Text = " <script language=javaScript>parent.Image_bank.imagesPanel.document.location.href=parent.Image_bank.imagesPanel.document.location.href;document.location.href=""image_properties_S.aspx?material_id=" & CLng(Val(id)) & """;</script>"

    End Sub


End Class
