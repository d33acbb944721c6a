Option Compare Text

Imports torveVex.TaldaTo
Imports System.Web
Imports System.Drawing.Image
Imports System.Drawing
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports VB = Microsoft.VisualBasic

Namespace MelvoLio
''' <summary>
''' Describes one stored media file and turns it into HTML markup from per-extension templates kept
''' in Application state, where the key is the last three characters of the file name. The
''' constructor taking an id, or the material_id setter, reads file_name from the materials table,
''' sets the folder path and, where the file exists, can record its pixel size and byte size.
''' get_material_string, get_material_thumb and get_material_string_original then replace
''' ??placeholders in the template with the stored fields. thumb separately writes a reduced copy of
''' an image into the thumbs folder, using NewthumbSize for the size and IsInsideFolder to confine
''' both paths.
''' </summary>
Public Class mediaClass
	''' <summary>
	''' When "true", the value of Application("activeDomain") is put in front of the images folder
	''' wherever _filePath is filled, giving an absolute address.
	''' </summary>
	Public fullURL As String
  Dim _fileSize As String
  Dim _fileName As String
  Dim _width As String
  Dim _height As String
  Dim _align As String
  ''' <summary>
  ''' Margins default to "0", so the ??hspace and ??vspace placeholders get a number even when never
  ''' set.
  ''' </summary>
  Dim _hspace As String = "0"
  Dim _vspace As String = "0"
  Dim _idx As String
  Dim _class As String
  Dim _OnClick As String
  Dim _filePath As String
  Dim _material_id As Integer
  ''' <summary>
  ''' When set, get_material_string writes the path from TempFileName instead of _filePath &amp;
  ''' _fileName.
  ''' </summary>
  Dim _EditMode As Boolean = False
  Dim _alt As String

  ''' <summary>
  ''' Requires _fileName to contain a dot; with none, InStrRev gives 0 and Left receives -1, which
  ''' raises an exception. For "pic.jpg" at Session stage 2 the result is _filePath &amp;
  ''' "/temp/pic_2.jpg"; at stage 0 or unset it is _filePath &amp; "pic.jpg".
  ''' </summary>
  Private Function TempFileName()
    Dim context As HttpContext = HttpContext.Current
    Dim baseName As Object
    Dim parts As Object
    Dim ext As String
    Dim strName As String
    strName = _fileName
    parts = strName.Split(".")
    ' Cuts at the last dot, so "a.b.jpg" gives base "a.b" and extension "jpg".
    baseName = VB.Left(strName, InStrRev(strName, ".") - 1)
    ext = parts(UBound(parts))
    If context.Session("PhotoWorkStage") > 0 Then
      TempFileName = _filePath & "/temp/" & baseName & "_" & context.Session("PhotoWorkStage") & "." & ext
    Else
      TempFileName = _filePath & baseName & "." & ext
    End If
  End Function

  ''' <summary>
  ''' Scales both sides by one ratio so the longer side becomes 60 pixels: 300x200 gives ratio 0.2
  ''' and 60x40, and 100x400 gives 0.15 and 15x60. Smaller images are enlarged the same way, so
  ''' 30x20 becomes 60x40.
  ''' </summary>
  Public Function NewthumbSize(ByVal currentwidth, ByVal currentheight) As Size
    Dim newsize As New Size
    Dim thumbratio As Double
    If currentheight > currentwidth Then
      'Picture is portrait 
      thumbratio = 60 / currentheight
    Else
      'Picture is square or landscape
      thumbratio = 60 / currentwidth
    End If

    'Resize to maintain original proportions
    '=======================================
    newsize = New Size(CInt(currentwidth * thumbratio), CInt(currentheight * thumbratio))
    Return newsize
  End Function

  ''' <summary>
  ''' Both folder settings are mapped to physical paths, and strFileName is appended to each with no
  ''' separator inserted. The source image is read from the images folder, resized with
  ''' NewthumbSize, and saved under the same name in the thumbs folder.
  ''' </summary>
  Public Sub thumb(ByVal strFileName As String)
    Dim context As HttpContext = HttpContext.Current
    Dim oBitmap As Bitmap
    Dim oImage As System.Drawing.Image
    Dim myPhotoThumbnailPath As String
    Dim myPhotoPath As String
    Dim myThumbPath As String
    myThumbPath = context.Server.MapPath(context.Application("thumbs_folder"))

    myPhotoPath = context.Server.MapPath(context.Application("images_folder"))

    myPhotoThumbnailPath = myThumbPath + strFileName
    ' The check runs before any file is opened; a name such as "..\x.jpg" resolves outside either
    ' folder and raises ArgumentException.
    If Not IsInsideFolder(myThumbPath, myPhotoThumbnailPath) Or Not IsInsideFolder(myPhotoPath, myPhotoPath + strFileName) Then
      Throw New ArgumentException("Invalid file name.", "strFileName")
    End If
    myPhotoPath = myPhotoPath + strFileName

    oImage = System.Drawing.Image.FromFile(myPhotoPath)
    Dim myFormat As System.Drawing.Imaging.ImageFormat = oImage.RawFormat
    Dim newsize As New Size
    newsize = NewthumbSize(oImage.Width, oImage.Height)
    oBitmap = New Bitmap(oImage, newsize.Width, newsize.Height)
    oBitmap.Save(myPhotoThumbnailPath)
    ' Image.FromFile keeps the source file locked until the image is disposed.
    oImage.Dispose()
    oBitmap.Dispose()
  End Sub

  ''' <summary>
  ''' GetFullPath resolves "." and ".." segments in both paths before comparing them. The root gets
  ''' a trailing separator, so "C:\img" cannot prefix-match "C:\images\a.jpg". The target must also
  ''' be strictly longer, so the folder itself is rejected. The prefix comparison ignores case:
  ''' "C:\Site\Thumbs\" contains "c:\site\thumbs\a.jpg".
  ''' </summary>
  Private Function IsInsideFolder(ByVal baseFolder As String, ByVal fullPath As String) As Boolean
    Dim root As String = Path.GetFullPath(baseFolder)
    Dim target As String = Path.GetFullPath(fullPath)
    If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
      root = root & Path.DirectorySeparatorChar
    End If
    If target.Length <= root.Length Then
      Return False
    End If
    Return String.Compare(target, 0, root, 0, root.Length, True) = 0
  End Function


  ''' <summary>
  ''' Leaves every field empty; the caller is expected to set material_id or the other properties
  ''' afterwards.
  ''' </summary>
  Sub New()

  End Sub
  ''' <summary>
  ''' When no row matches, every field stays empty. Otherwise the path and name are set, and if the
  ''' file exists on disk, its byte size is stored, plus its pixel width and height for extensions
  ''' accepted by ThumbOK.
  ''' </summary>
  Sub New(ByVal material_id As Integer)
    Dim context As HttpContext = HttpContext.Current
    Dim rs As New Recordset
    Dim strSql
    strSql = "select file_name from drarario_editor_materials where material_id=" & material_id
    rs.open(strSql, False, False)
    If Not rs.eof Then

      If fullURL = "true" Then
        _filePath = context.Application("activeDomain") & context.Application("images_folder")
      Else
        _filePath = context.Application("images_folder")
      End If
      
      _fileName = rs("file_name")
      ' The extension is the text after the last dot; a name without a dot yields the whole name.
      Dim parts = Split(_fileName, ".")
      Dim ext = parts(UBound(parts))
      If System.IO.File.Exists(context.Server.MapPath(_filePath) & _fileName) Then
        'if thumb OK determine real size
        If ThumbOK(ext) Then
          Dim img1 As System.Drawing.Image
          img1 = System.Drawing.Image.FromFile(context.Server.MapPath(_filePath) & _fileName)
          _width = img1.Width
          _height = img1.Height
          img1.Dispose()
        End If

        Dim mysize As System.IO.FileInfo
        mysize = New IO.FileInfo(context.Server.MapPath(_filePath) & _fileName)
        ' The size is the length in bytes, stored as text; CalcFileSize turns such a count into a
        ' readable figure.
        _fileSize = mysize.Length
        mysize = Nothing
      End If
    End If
    rs.close()
  End Sub

  ''' <summary>
  ''' The setter converts Value to Integer, so non-numeric text raises InvalidCastException. It
  ''' repeats the constructor's lookup but always uses the images folder without the domain. It does
  ''' not record the file size. For extensions outside ThumbOK it stores a fixed 500x500.
  ''' </summary>
  Public Property material_id() As String
    Get
      material_id = _material_id
    End Get
    Set(ByVal Value As String)
      Dim context As HttpContext = HttpContext.Current
      _material_id = Value
      Dim rs As New Recordset
      Dim strSql
      strSql = "select file_name from drarario_editor_materials where material_id=" & _material_id
      rs.open(strSql, False, False)
      If Not rs.eof Then
        _filePath = context.Application("images_folder")
        _fileName = rs("file_name")
        Dim parts = Split(_fileName, ".")
        Dim ext = parts(UBound(parts))
        ' When the Application entry for the extension holds DBNull, the browser is sent straight
        ' to the file, and Redirect ends the current request.
        If Not IsDBNull(context.Application(ext)) Then
          If ThumbOK(ext) Then
            If System.IO.File.Exists(context.Server.MapPath(_filePath) & _fileName) Then
              Dim img1 As System.Drawing.Image
              img1 = System.Drawing.Image.FromFile(context.Server.MapPath(_filePath) & _fileName)
              _width = img1.Width
              _height = img1.Height
              img1.Dispose()
            End If
          Else
            _width = "500"
            _height = "500"
          End If
        Else
          context.Response.Redirect(_filePath & _fileName)
        End If

      End If
      rs.close()
    End Set
  End Property

  Public Property fileName() As String
    Get
      fileName = _fileName
    End Get
    Set(ByVal Value As String)
      _fileName = Value
    End Set
  End Property

  Public Property alt() As String
    Get
      alt = _alt
    End Get
    Set(ByVal Value As String)
      _alt = Value
    End Set
  End Property

  Public Property fileSize() As String
    Get
      fileSize = _fileSize
    End Get
    Set(ByVal Value As String)
      _fileSize = Value
    End Set
  End Property

  Public Property filePath() As String
    Get
      filePath = _filePath
    End Get
    Set(ByVal Value As String)
      _filePath = Value
    End Set
  End Property

  ''' <summary>
  ''' Backed by a Boolean, so text such as "True" or "False" converts, while other text raises
  ''' InvalidCastException.
  ''' </summary>
  Public Property EditMode() As String
    Get
      EditMode = _EditMode
    End Get
    Set(ByVal Value As String)
      _EditMode = Value
    End Set
  End Property

  Public Property id() As String
    Get
      id = _idx
    End Get
    Set(ByVal Value As String)
      _idx = Value
    End Set
  End Property

  Public Property width() As String
    Get
      Return _width
    End Get
    Set(ByVal Value As String)
      _width = Value
    End Set
  End Property

  Public Property height() As String
    Get
      Return _height
    End Get
    Set(ByVal Value As String)
      _height = Value
    End Set
  End Property

  Public Property align() As String
    Get
      align = _align
    End Get
    Set(ByVal Value As String)
      _align = Value
    End Set
  End Property

  Public Property vspace() As String
    Get
      vspace = _vspace
    End Get
    Set(ByVal Value As String)
      _vspace = Value
    End Set
  End Property

  Public Property hspace() As String
    Get
      hspace = _hspace
    End Get
    Set(ByVal Value As String)
      _hspace = Value
    End Set
  End Property


  Public Property className() As String
    Get
      Return _class
    End Get
    Set(ByVal Value As String)
      _class = Value
    End Set
  End Property

  Public Property OnClick() As String
    Get
      Return _OnClick
    End Get
    Set(ByVal Value As String)
      _OnClick = Value
    End Set
  End Property

  ''' <summary>
  ''' The fileName argument, or the stored name when it is empty, chooses the template. When both
  ''' are empty, no markup is built and Nothing is returned.
  ''' </summary>
  Public Function get_material_string(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal _id As String = "", Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
    Dim context As HttpContext = HttpContext.Current
    Dim strDIV As String
    Dim fileExt As String
    Dim imgsrc
    If fileName = "" Then
      fileName = _fileName
    End If

    If _id <> "" Then
      _idx = _id
    End If
    ' Stored dimensions override the arguments: if the constructor read 800x600, a call passing
    ' 100 for width still renders 800.
    If _width <> "" Then
      width = _width
    End If
    If _height <> "" Then
      height = _height
    End If

    If fileName <> "" Then
      ' The path is computed only when empty, so a value set through filePath is kept.
      If filePath = "" Then
          If fullURL = "true" Then
              _filePath = context.Application("activeDomain") & context.Application("images_folder")
          Else
              _filePath = context.Application("images_folder")
          End If

      End If
      ' Takes the last three characters, so "photo.jpeg" looks up "peg".
      fileExt = VB.Right(fileName, 3)
      imgsrc = context.Application(fileExt)

      imgsrc = VB.Replace(imgsrc, "??width", CStr(width))
      imgsrc = VB.Replace(imgsrc, "??height", CStr(height))
      imgsrc = VB.Replace(imgsrc, "??class", _class)
      ' Runs after ??width is replaced, so with width 0 the text "width='??width'" first becomes
      ' "width='0'" and is then removed entirely.
      If width = 0 Then
        imgsrc = VB.Replace(imgsrc, "width='0'", "")
      End If
      If height = 0 Then
        imgsrc = VB.Replace(imgsrc, "height='0'", "")
      End If
      If _EditMode Then
        imgsrc = VB.Replace(imgsrc, "??file_name", TempFileName())
      Else
        imgsrc = VB.Replace(imgsrc, "??file_name", _filePath & _fileName)
      End If

      imgsrc = VB.Replace(imgsrc, "??ID", _idx)
      imgsrc = VB.Replace(imgsrc, "??alt", _alt)
      If _align <> "" Then
        imgsrc = VB.Replace(imgsrc, "??align", _align)
      Else
        ' This removes the attribute only when the template spells it exactly as
        ' "align='??align'".
        imgsrc = VB.Replace(imgsrc, "align='??align'", "")
      End If
      imgsrc = VB.Replace(imgsrc, "??vspace", _vspace)
      imgsrc = VB.Replace(imgsrc, "??hspace", _hspace)
      strDIV = ""
      If _OnClick <> "" Then
        strDIV = " onClick=""" & _OnClick & """"
      End If

      ' The handler is added after every "<img" in the template; a template without that tag gets
      ' none.
      imgsrc = VB.Replace(imgsrc, "<img", "<img " & strDIV & " ")

      ' With no template for the extension, the replacements leave an empty result, and a generic
      ' icon named after the extension is used instead, sized with the chosen width and height.
      If imgsrc = "" Then
        imgsrc = "<img title='" & _fileName & "' src='../../app_images/file_images/" & fileExt & ".gif' width='" & width & "' height='" & height & "'>"
      End If
      Return imgsrc
    End If
  End Function

  ''' <summary>
  ''' Accepts only the four raster formats that the size-reading code opens through System.Drawing,
  ''' ignoring case.
  ''' </summary>
  Private Function ThumbOK(ByVal ext As String)
    If ext.ToUpper = "BMP" Or ext.ToUpper = "GIF" Or ext.ToUpper = "JPG" Or ext.ToUpper = "PNG" Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' A non-empty fileName replaces the stored name. The path is reset on every call: "swf" files
  ''' use the images folder, and every other extension uses the thumbs folder. Only the width,
  ''' height, file_name and ID placeholders are replaced.
  ''' </summary>
  Public Function get_material_thumb(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal ImageID As String = "", Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
    Dim context As HttpContext = HttpContext.Current
    If fileName = "" Then
      fileName = _fileName
    Else
      _fileName = fileName
    End If
    _filePath = context.Application("images_folder")
    Dim fileExt = VB.Right(fileName, 3)
    ' Option Compare Text makes this comparison case-insensitive, so "SWF" matches too.
    If fileExt = "swf" Then
      _filePath = context.Application("images_folder")
    Else
      _filePath = context.Application("thumbs_folder")
    End If
    Dim imgsrc
    imgsrc = context.Application(fileExt)
    imgsrc = VB.Replace(imgsrc, "??width", CStr(width))
    imgsrc = VB.Replace(imgsrc, "??height", CStr(height))
    If width = 0 Then
      imgsrc = VB.Replace(imgsrc, "width='0'", "")
    End If

    If height = 0 Then
      imgsrc = VB.Replace(imgsrc, "height='0'", "")
    End If
    imgsrc = VB.Replace(imgsrc, "??file_name", _filePath & _fileName)
    imgsrc = VB.Replace(imgsrc, "??ID", ImageID)
    ' Besides an empty template, any extension rejected by ThumbOK is shown as the unsized icon.
    If imgsrc = "" Or Not ThumbOK(fileExt) Then
      imgsrc = "<img title='" & _fileName & "' src='../../app_images/file_images/" & fileExt & ".gif'>"
    End If
    Return imgsrc
  End Function

  ''' <summary>
  ''' Always points at the full-size file in the images folder, and only the ??file_name placeholder
  ''' is replaced.
  ''' </summary>
  Public Function get_material_string_original(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
    Dim context As HttpContext = HttpContext.Current
    If fileName = "" Then
      fileName = _fileName
    Else
      _fileName = fileName
    End If
    _filePath = context.Application("images_folder")
    If width = 0 Then
      width = _width
    End If
    If height = 0 Then
      height = _height
    End If
    Dim fileExt = VB.Right(_fileName, 3)
    Dim imgsrc
    imgsrc = context.Application(fileExt)
    imgsrc = VB.Replace(imgsrc, "??file_name", _filePath & _fileName)
    If imgsrc = "" Then
      imgsrc = "<img title='" & _fileName & "' src='../../app_images/file_images/" & fileExt & ".gif'>"
    End If
    Return imgsrc
  End Function

  ''' <summary>
  ''' This wrapper and material_thumb below pass every argument through unchanged.
  ''' </summary>
  Public Function material_string(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal _id As String = "", Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
    Return get_material_string(fileName, width, height, _id, alt, align)
  End Function

  Public Function material_thumb(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal ImageID As String = "", Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
    Return get_material_thumb(fileName, width, height, ImageID, alt, align)
  End Function

  ''' <summary>
  ''' Sizes below 1048576 bytes are shown in kilobytes, and larger ones in megabytes, with one
  ''' decimal in the current culture's format: 1536 gives "1.5kb" and 3145728 gives "3.0mb".
  ''' </summary>
  Function CalcFileSize(ByVal size) As String
    If size < 1048576 Then 'less than one Megabyte
      CalcFileSize = FormatNumber(size / 1024, 1) & "kb"
    Else
      CalcFileSize = FormatNumber(size / 1024 / 1024, 1) & "mb"
    End If
  End Function

End Class
End Namespace
