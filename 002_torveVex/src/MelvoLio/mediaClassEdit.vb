' Loads a media record's file name from the drarario_editor_materials table, renders it as HTML
' from per-extension templates held in Application state, and edits images through numbered
' working copies. The Session value PhotoWorkStage is shared state: TempFileName maps it to the
' current working file. Crop, Resize, Rotate, applyText and applyMask each read that file, raise
' the counter and write the next stage. Save and SaveAs copy the latest stage into place, make a
' thumbnail and reset the counter to 0. Option Compare Text makes the = and Select Case string
' tests here case-insensitive, so "GIF" or "90cw" match.
Option Compare Text
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO

Namespace MelvoLio
Public Class mediaClassEdit

	''' <summary>
	''' Sizes are kept as text: the constructor stores byte length and pixel dimensions as strings,
	''' and the render methods splice them into HTML.
	''' </summary>
	Private _fileSize As String
	Private _fileName As String
	Private _width As String
	Private _height As String
	Private _align As String
	''' <summary>
	''' These start at "0" so the ??hspace and ??vspace placeholders get 0 unless set.
	''' </summary>
	Private _hspace As String = "0"
	Private _vspace As String = "0"
	Private _idx As String
	Private _class As String
	Private _OnClick As String
	''' <summary>
	''' Application-relative folder prefix; file names are concatenated straight onto it.
	''' </summary>
	Private _filePath As String
	Private _material_id As Integer
	''' <summary>
	''' Chooses the src that get_material_string emits: the current working copy when True, the
	''' saved file otherwise.
	''' </summary>
	Private _EditMode As Boolean = False
	Private _alt As String

	''' <summary>
	''' Scales so the longer side becomes 60 pixels, keeping the aspect ratio; equal sides take the
	''' width branch. For 300x200 the ratio is 0.2, giving 60x40; for 200x300 it gives 40x60. The
	''' Double products are narrowed to Integer by the Size constructor.
	''' </summary>
	Public Function NewthumbSize(ByVal currentwidth, ByVal currentheight) As Size
		Dim ratio As Double
		If currentheight > currentwidth Then
			ratio = 60 / currentheight
		Else
			ratio = 60 / currentwidth
		End If
		Dim NewSize As New Size((currentwidth * ratio), currentheight * ratio)
		Return NewSize
	End Function

	''' <summary>
	''' Reads the named file from the images folder and writes a thumbnail of the same name into the
	''' thumbs folder, sized by NewthumbSize. Any failure, from a missing file to a save error, is
	''' caught and only reported as text in the response, so callers such as Save and SaveAs carry
	''' on.
	''' </summary>
	Public Sub thumb(ByVal strFileName As String)
		Dim context As HttpContext = HttpContext.Current
		Dim thb_path As String = context.Server.MapPath(context.Application("thumbs_folder"))
		Dim img_path As String = context.Server.MapPath(context.Application("images_folder"))

		Dim myThumbName As String = thb_path & strFileName
		Dim myImageName As String = img_path & strFileName
		Try
			Dim myImage As Image = Image.FromFile(myImageName)
			Dim myFormat = myImage.RawFormat

			Dim newSize As New Size
			newSize = NewthumbSize(myImage.Width, myImage.Height)

			' This Bitmap constructor stretches the image into exactly the computed size.
			Dim myThumbLayer As New Bitmap(myImage, newSize.Width, newSize.Height)

			myThumbLayer.Save(myThumbName)

			myImage.Dispose()
			myThumbLayer.Dispose()
		Catch

			context.Response.Write("Invalid file name")
		End Try
	End Sub

	Public Sub New()

	End Sub

	''' <summary>
	''' Loads the file name for the id and points the instance at the images folder. Width, height
	''' and byte length are filled in only for gif or jpg files that exist on disk; otherwise they
	''' stay unset, which get_material_string treats as no override.
	''' </summary>
	Public Sub New(ByVal material_id As Integer)
		_material_id = material_id
		Dim context As HttpContext = HttpContext.Current
		Dim rs As New TaldaTo.Recordset
		rs.open("select file_name from drarario_editor_materials where material_id=" & material_id, False, False)
		If Not rs.eof Then
			_filePath = context.Application("images_folder")
			_fileName = rs.item("file_name")
			Dim tempPth As Object = context.Server.MapPath(_filePath) & _fileName
			' The extension is the text after the last dot; a name without a dot yields the whole
			' name.
			Dim fileType As String = Mid(_fileName, InStrRev(_fileName, ".") + 1)
			If fileType = "gif" Or fileType = "jpg" Then
				If System.IO.File.Exists(tempPth) Then
					Dim picp As System.Drawing.Image = System.Drawing.Image.FromFile(tempPth)
					_width = picp.Width
					_height = picp.Height
					Dim fI As New System.IO.FileInfo(tempPth)
					_fileSize = fI.Length
					fI = Nothing
					' Disposing releases the file handle that Image.FromFile keeps open.
					picp.Dispose()
				End If

			End If

		End If
		rs.close()
	End Sub

	''' <summary>
	''' The getter returns the Integer id as text. The setter repeats the constructor's lookup of
	''' file name and folder but does not measure the image.
	''' </summary>
	Public Property material_id() As String
		Get
			Return _material_id
		End Get
		Set(ByVal Value As String)
			Dim context As HttpContext = HttpContext.Current
			_material_id = Value
			Dim rs As New TaldaTo.Recordset
			rs.open("select file_name from drarario_editor_materials where material_id=" & _material_id, False, False)
			If Not rs.eof Then
				_filePath = context.Application("images_folder")
				_fileName = rs.item("file_name")
				Dim fileType As String = Split(_fileName, ".")(1)
				If fileType = "gif" Or fileType = "jpg" Or fileType = "swf" Then
				End If
			End If
			rs.close()
		End Set
	End Property

	Public Property fileName() As String
		Get
			Return _fileName
		End Get
		Set(ByVal Value As String)
			_fileName = Value
		End Set
	End Property

	Public Property alt() As String
		Get
			Return _alt
		End Get
		Set(ByVal Value As String)
			_alt = Value
		End Set
	End Property

	Public Property fileSize() As String
		Get
			Return _fileSize
		End Get
		Set(ByVal Value As String)
			_fileSize = Value
		End Set
	End Property

	Public Property filePath() As String
		Get
			Return _filePath
		End Get
		Set(ByVal Value As String)
			_filePath = Value
		End Set
	End Property

	''' <summary>
	''' Stored as Boolean but exposed as text: the setter converts strings such as "True" or "False"
	''' with CType, which throws on text it cannot convert.
	''' </summary>
	Public Property EditMode() As String
		Get
			Return _EditMode
		End Get
		Set(ByVal Value As String)
			_EditMode = CType(Value, Boolean)
		End Set
	End Property

	Public Property id() As String
		Get
			Return _idx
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
			Return _align
		End Get
		Set(ByVal Value As String)
			_align = Value
		End Set
	End Property

	Public Property vspace() As String
		Get
			Return _vspace
		End Get
		Set(ByVal Value As String)
			_vspace = Value
		End Set
	End Property

	Public Property hspace() As String
		Get
			Return _hspace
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
	''' Builds an application-relative path for a name in the current folder; applyMask resolves
	''' mask names through it.
	''' </summary>
	Function GetFileName(ByVal m_filename As String)
		Return _filePath & m_filename
	End Function

	''' <summary>
	''' Returns the application-relative path of the current working copy. With PhotoWorkStage at 0
	''' or unset it is the saved file itself; at stage n it is name_n.ext under a temp subfolder, so
	''' cat.jpg at stage 2 becomes cat_2.jpg there. The base is everything before the last dot and
	''' the extension everything after it.
	''' </summary>
	Friend Function TempFileName()
		Dim context As HttpContext = HttpContext.Current
		Dim arr As Object = _fileName.Split(".")
		Dim strfn As Object = Left(_fileName, InStrRev(_fileName, ".") - 1)
		Dim strExt As String = arr(UBound(arr))
		If context.Session("PhotoWorkStage") > 0 Then
			Return _filePath & "/temp/" & strfn & "_" & context.Session("PhotoWorkStage") & "." & strExt
		Else
			Return _filePath & strfn & "." & strExt
		End If

	End Function

	''' <summary>
	''' Fills the HTML template stored in Application state under the file name's last three
	''' characters, such as jpg, replacing its ?? placeholders. Non-empty width and height fields
	''' override the arguments. The src comes from the instance fields; the fileName argument only
	''' selects the template. Returns Nothing when neither the argument nor the field gives a file
	''' name.
	''' </summary>
	Function get_material_string(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal _id As String = "", Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
		Dim context As HttpContext = HttpContext.Current
		If fileName = "" Then fileName = _fileName
		If _id <> "" Then _idx = _id
		If _width <> "" Then width = _width
		If _height <> "" Then height = _height
		Dim OnClickSTR As String
		If fileName <> "" Then
			' The images folder is used only when no folder is set, so one set earlier, for
			' example by get_material_thumb, is kept.
			If filePath = "" Then filePath = context.Application("images_folder")
			Dim strExt As Object = Right(fileName, 3)
			Dim tmpSTR = context.Application(strExt)
			tmpSTR = Replace(tmpSTR, "??width", width)
			tmpSTR = Replace(tmpSTR, "??height", height)
			tmpSTR = Replace(tmpSTR, "??class", _class)
			' Zero sizes drop the attribute instead of emitting width='0'. This matches
			' single-quoted attributes only and must follow the ??width replacement.
			If width = 0 Then
				tmpSTR = Replace(tmpSTR, "width='0'", "")
			End If
			If height = 0 Then
				tmpSTR = Replace(tmpSTR, "height='0'", "")
			End If
			If _EditMode = True Then
				tmpSTR = Replace(tmpSTR, "??file_name", TempFileName)
			Else
				tmpSTR = Replace(tmpSTR, "??file_name", _filePath & _fileName)
			End If
			tmpSTR = Replace(tmpSTR, "??ID", _idx)
			tmpSTR = Replace(tmpSTR, "??alt", _alt)
			If _align <> "" Then
				tmpSTR = Replace(tmpSTR, "??align", _align)
			Else
				' With no alignment set, the whole align attribute is removed, not just the
				' placeholder.
				tmpSTR = Replace(tmpSTR, "align='??align'", "")
			End If

			tmpSTR = Replace(tmpSTR, "??vspace", _vspace)
			tmpSTR = Replace(tmpSTR, "??hspace", _hspace)

			If _OnClick <> "" Then
				OnClickSTR = " onClick=""" & _OnClick & """"
			End If

			' The onClick attribute, when set, goes right after the opening <img; a template
			' without <img gets none.
			tmpSTR = Replace(tmpSTR, "<img", "<img " & OnClickSTR & " ")

			' A missing template stays empty through the replacements, so this fallback shows a
			' generic icon named after the extension.
			If tmpSTR = "" Then tmpSTR = "<img title='" & _fileName & "' src='../app_images/file_images/" & strExt & ".gif' width='" & width & "' height='" & height & "'>"
			Return tmpSTR
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Renders the thumbnail with the same template lookup but fills only size, file name and ID.
	''' It sets filePath to the thumbs folder and leaves it there, so later TempFileName, Save or
	''' rendering calls on this instance work against the thumbs folder.
	''' </summary>
	Function get_material_thumb(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal ImageID As String = "", Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
		Dim context As HttpContext = HttpContext.Current


		If fileName = "" Then fileName = _fileName
		filePath = context.Application("thumbs_folder")
		Dim strExt As Object = Right(fileName, 3)
		Dim tmpSTR = context.Application(strExt)
		tmpSTR = Replace(tmpSTR, "??width", width)
		tmpSTR = Replace(tmpSTR, "??height", height)
		If width = 0 Then
			tmpSTR = Replace(tmpSTR, "width='0'", "")
		End If
		If height = 0 Then
			tmpSTR = Replace(tmpSTR, "height='0'", "")
		End If
		tmpSTR = Replace(tmpSTR, "??file_name", _filePath & _fileName)
		tmpSTR = Replace(tmpSTR, "??ID", ImageID)
		If tmpSTR = "" Then tmpSTR = "<img title='" & _fileName & "' src='../app_images/file_images/" & strExt & ".gif'>"
		Return tmpSTR
	End Function

	''' <summary>
	''' Renders from the images folder, falling back to the width and height fields when the
	''' arguments are 0, the reverse precedence of get_material_string. Its zero-size cleanup
	''' matches double-quoted attributes such as width="0".
	''' </summary>
	Function get_material_string_original(Optional ByVal fileName As String = "", Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0, Optional ByVal alt As String = "", Optional ByVal align As String = "Default")
		Dim context As HttpContext = HttpContext.Current

		If fileName = "" Then fileName = _fileName
		filePath = context.Application("images_folder")
		If width = 0 Then width = _width
		If height = 0 Then height = _height
		Dim strExt As Object = Right(fileName, 3)
		Dim tmpSTR = context.Application(strExt)
		tmpSTR = Replace(tmpSTR, "??width", width)
		tmpSTR = Replace(tmpSTR, "??height", height)
		If width = 0 Then
			tmpSTR = Replace(tmpSTR, "width=""0""", "")
		End If
		If height = 0 Then
			tmpSTR = Replace(tmpSTR, "height=""0""", "")
		End If

		tmpSTR = Replace(tmpSTR, "??file_name", _filePath & _fileName)
		If tmpSTR = "" Then tmpSTR = "<img title='" & _fileName & "' src='../app_images/file_images/" & strExt & ".gif'>"
		Return tmpSTR
	End Function

	''' <summary>
	''' Copies a width by height block whose top-left corner is at (left, top) in the working copy
	''' into a new 24-bit image, then saves it as the next stage. For Crop(100, 50, 10, 20) the kept
	''' pixels are x 20 to 119 and y 10 to 59; top comes before left in the argument list.
	''' </summary>
	Function Crop(ByVal width As Integer, ByVal height As Integer, ByVal top As Integer, ByVal left As Integer)
		Dim context As HttpContext = HttpContext.Current
		Dim OrgImage As Image = Image.FromFile(context.Server.MapPath(TempFileName()))

		Dim grphObj As Graphics
		Dim newBitMap As New Bitmap(width, height, PixelFormat.Format24bppRgb)
		grphObj = Graphics.FromImage(newBitMap)
		grphObj.DrawImage(OrgImage, New Rectangle(0, 0, width, height), New Rectangle(left, top, width, height), GraphicsUnit.Pixel)
		OrgImage.Dispose()
		grphObj.Dispose()

		' The counter rises only after the source is read and before saving, so the result lands
		' in a new stage file instead of the one just loaded.
		context.Session("PhotoWorkStage") = context.Session("PhotoWorkStage") + 1
		newBitMap.Save(context.Server.MapPath(TempFileName()))

		newBitMap.Dispose()
	End Function

	''' <summary>
	''' Stretches the working copy to exactly the given size with no aspect ratio kept; the untyped
	''' arguments go through CInt, which rounds halves to even.
	''' </summary>
	Function Resize(ByVal width, ByVal height)
		Dim context As HttpContext = HttpContext.Current
		Dim OrgImage As Image = Image.FromFile(context.Server.MapPath(TempFileName()))

		Dim newBitMap As New Bitmap(OrgImage, CInt(width), CInt(height))
		OrgImage.Dispose()

		context.Session("PhotoWorkStage") = context.Session("PhotoWorkStage") + 1
		newBitMap.Save(context.Server.MapPath(TempFileName()))
		newBitMap.Dispose()
	End Function

	''' <summary>
	''' An unrecognised rotation name still advances the stage and saves an unchanged copy.
	''' </summary>
	Function Rotate(ByVal Rotation)
		Dim context As HttpContext = HttpContext.Current
		Dim OrgImage As Image = Image.FromFile(context.Server.MapPath(TempFileName()))

		' Copying into a new Bitmap lets the source be disposed at once, releasing the file
		' Image.FromFile holds.
		Dim newBitMap As New Bitmap(OrgImage)
		OrgImage.Dispose()
		Select Case Rotation
			Case "90CW"
				newBitMap.RotateFlip(RotateFlipType.Rotate90FlipNone)
			Case "90CCW"
				newBitMap.RotateFlip(RotateFlipType.Rotate270FlipNone)
			Case "180"
				newBitMap.RotateFlip(RotateFlipType.Rotate180FlipNone)
			Case "FlipH"
				newBitMap.RotateFlip(RotateFlipType.RotateNoneFlipX)
			Case "FlipV"
				newBitMap.RotateFlip(RotateFlipType.RotateNoneFlipY)
		End Select

		context.Session("PhotoWorkStage") = context.Session("PhotoWorkStage") + 1
		newBitMap.Save(context.Server.MapPath(TempFileName()))
		newBitMap.Dispose()
	End Function

	''' <summary>
	''' Copies the current working copy over the saved file and regenerates its thumbnail. It then
	''' resets the stage to 0, so TempFileName names the saved file again. At stage 0 nothing
	''' happens, and earlier stage files are left in the temp folder.
	''' </summary>
	Function Save()
		Dim context As HttpContext = HttpContext.Current
		If context.Session("PhotoWorkStage") > 0 Then
			Dim oldName = context.Server.MapPath(TempFileName())
			Dim newName = context.Server.MapPath(_filePath & _fileName)
			System.IO.File.Copy(oldName, newName, True)
			Me.thumb(_fileName)
			context.Session("PhotoWorkStage") = 0

		End If

	End Function

	''' <summary>
	''' Returns a file name, not a path, that does not yet exist in the given disk folder. If the
	''' name is taken it tries name[1].ext, name[2].ext and so on; with cat.jpg and cat[1].jpg
	''' present the result is cat[2].jpg.
	''' </summary>
	Public Function AvailableFileName(ByVal pstrPath, ByVal pstrFileName) As String
		'-- Create a .NET File IO object
		Dim objFSO As System.IO.File
		If System.IO.File.Exists(pstrPath & "\" & pstrFileName) = False Then
			objFSO = Nothing
			'-- Return the original name; it is available
			AvailableFileName = pstrFileName
		Else
			Dim intCounter
			Dim strFileNext
			Dim strExtension
			Dim strFileBase

			strFileBase = pstrFileName
			strExtension = Mid(strFileBase, InStrRev(strFileBase, "."))
			strFileBase = Replace(strFileBase, strExtension, "")

			intCounter = 0
			Do
				intCounter = intCounter + 1
				strFileNext = pstrPath & "\" & strFileBase & "[" & intCounter & "]" & strExtension
			Loop While System.IO.File.Exists(strFileNext)

			objFSO = Nothing
			Return strFileBase & "[" & intCounter & "]" & strExtension
		End If
	End Function

	''' <summary>
	''' This adds a new row in the same folder as the current item, then points this instance at the
	''' new material_id and file name. folder_id stays 0 when the current row is not found.
	''' </summary>
	Function SaveAs()
		' The source path is taken before _fileName is repointed, because TempFileName builds it
		' from _fileName and would otherwise look for a working copy of the new name.
		Dim context As HttpContext = HttpContext.Current
		Dim folder_id As Integer
		Dim oldName = context.Server.MapPath(TempFileName)
		Dim newfileName As String = AvailableFileName(context.Server.MapPath(_filePath), _fileName)
		Dim newName = context.Server.MapPath(_filePath & newfileName)
		Dim SQL = "SELECT *  FROM drarario_editor_materials WHERE (material_id=" & _material_id & ")"
		Dim rs As New TaldaTo.Recordset
		rs.open(SQL, True, True)
		If Not rs.eof Then
			folder_id = rs("folder_id")
		End If
		' Site and owner come from the session; the generated material_id is read back through
		' returnValue and becomes this instance's id.
		rs.addnew()
		rs("site_id") = context.Session("site_id")
		rs("owner_id") = context.Session("manager_id")
		rs("file_name") = newfileName
		rs("folder_id") = folder_id
		rs.returnValue = "material_id"
		rs.update(True)
		_material_id = rs.returnValue()
		_fileName = newfileName
		rs.close()
		rs = Nothing
		' The row is added even when the working file is missing; in that case no file copy,
		' thumbnail or stage reset follows.
		If System.IO.File.Exists(oldName) Then
			System.IO.File.Copy(oldName, newName, True)
			Me.thumb(newfileName)
			context.Session("PhotoWorkStage") = 0
		End If

	End Function

	Function applyFilter(ByVal FilterName As String)
		Dim context As HttpContext = HttpContext.Current
		Dim Filter As New Filter
		' The filter saves over the file it is given: hand it a copy at the next stage.
		Dim source As String = context.Server.MapPath(TempFileName())
		' The source path is mapped before the counter rises, so it still names the current stage.
		context.Session("PhotoWorkStage") += 1
		System.IO.File.Copy(source, context.Server.MapPath(TempFileName()), True)
		Filter.apply(FilterName, TempFileName())
		context.Session("PhotoWorkStage") -= 1
	End Function

	''' <summary>
	''' Draws a filled background box and then the text at (left, top) on the working copy, and
	''' saves it as the next stage. Colours are hex digits without the #, which is added before
	''' ColorTranslator.FromHtml; the font size is in pixels.
	''' </summary>
	Function applyText(ByVal Text As String, ByVal left As Integer, ByVal top As Integer, ByVal fontSize As Single, ByVal fontName As String, ByVal fontColor As String, ByVal fontBGColor As String)
		Dim context As HttpContext = HttpContext.Current
		Dim OrgImage As Image = Image.FromFile(context.Server.MapPath(TempFileName))
		Dim newBitMap As New Bitmap(OrgImage)
		OrgImage.Dispose()
		Dim myTempLayer As Graphics = Graphics.FromImage(newBitMap)
		myTempLayer.SmoothingMode = SmoothingMode.AntiAlias

		Dim length As Integer = 0

		Dim lines As Object = Text.Split(vbNewLine)
		Dim i As Integer = 0
		' The box height is fontSize + 20 for each line plus one extra line's worth: two lines at
		' size 30 give 150.
		Dim rectHeight As Integer = fontSize + 20
		Dim strlength As Integer = 0

		Dim strIndex As Integer = 0
		strIndex = Text.IndexOf(vbNewLine, strIndex)

		' Finds the longest line's length, which sets the box width below.
		For i = 0 To lines.length - 1
			strlength = lines(i).length
			If strlength > length Then
				length = strlength
			End If
			rectHeight = rectHeight + fontSize + 20
		Next

		' The width is two thirds of fontSize per character of the longest line. "Hello" at size 30
		' gives 150 - 50 = 100.
		Dim rectWidth As Integer = (fontSize * length) - ((length * fontSize) / 3)
		Dim rect As New RectangleF(left, top, rectWidth, rectHeight)

		Dim rectFill As RectangleF = rect

		Dim SolidBrush As SolidBrush
		Dim newColor As Color = ColorTranslator.FromHtml("#" + fontBGColor)
		SolidBrush = New SolidBrush(newColor)

		myTempLayer.FillRectangle(SolidBrush, rectFill)
		myTempLayer.Save()

		Dim myNewColor As Color = ColorTranslator.FromHtml("#" + fontColor)


		Dim fontObj As New Font(fontName, fontSize, FontStyle.Regular, GraphicsUnit.Pixel)
		Dim brush As New SolidBrush(myNewColor)
		myTempLayer.DrawString(Text, fontObj, brush, left, top)


		context.Session("PhotoWorkStage") = context.Session("PhotoWorkStage") + 1
		myTempLayer.Save()
		newBitMap.Save(context.Server.MapPath(TempFileName()))
		newBitMap.Dispose()
	End Function

	''' <summary>
	''' Overlays a mask image at its own pixel size onto the working copy at (left, top) and saves
	''' the next stage. The mask name is resolved inside the current folder, and any name that
	''' normalises to a path outside it is rejected before a file is opened.
	''' </summary>
	Function applyMask(ByVal MaskFile As String, ByVal top As Integer, ByVal left As Integer)
		Dim context As HttpContext = HttpContext.Current
		Dim maskPath As String = context.Server.MapPath(GetFileName(MaskFile))
		If Not IsInsideFolder(context.Server.MapPath(_filePath), maskPath) Then
			Throw New ArgumentException("Invalid mask file name", "MaskFile")
		End If
		Dim OrgImage As Image = Image.FromFile(context.Server.MapPath(TempFileName()))
		Dim MaskImage As Image = Image.FromFile(maskPath)
		Dim newBitMap As New Bitmap(OrgImage)
		OrgImage.Dispose()
		Dim myTempLayer As Graphics = Graphics.FromImage(newBitMap)
		myTempLayer.SmoothingMode = SmoothingMode.AntiAlias
		myTempLayer.DrawImageUnscaled(newBitMap, 0, 0)
		myTempLayer.DrawImageUnscaled(MaskImage, left, top)
		myTempLayer.Save()

		context.Session("PhotoWorkStage") = context.Session("PhotoWorkStage") + 1
		newBitMap.Save(context.Server.MapPath(TempFileName()))
		newBitMap.Dispose()
	End Function

	''' <summary>
	''' Both paths are normalised with Path.GetFullPath, so .. segments are resolved before
	''' comparing. The root gets a trailing separator so C:\img does not accept C:\img2\a.gif. The
	''' target must be longer than the root, so the folder itself fails, and the prefix test ignores
	''' case.
	''' </summary>
	Private Function IsInsideFolder(ByVal basePath As String, ByVal fullPath As String) As Boolean
		Dim root As String = Path.GetFullPath(basePath)
		If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then root = root & Path.DirectorySeparatorChar
		Dim target As String = Path.GetFullPath(fullPath)
		Return target.Length > root.Length AndAlso String.Compare(target, 0, root, 0, root.Length, True) = 0
	End Function

End Class
End Namespace
