Option Compare Text
Option Strict Off
Option Explicit On 

Imports System.Web.Services
Imports System.IO
Imports System.Configuration
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports System.Data.SqlClient
Imports System.ComponentModel


'''<summary>
''' Summary description for upload.
'''</summary>
<WebService(Namespace:="http://services.example")> Public Class upload
	Inherits System.Web.Services.WebService
	
	#Region " Web Services Designer Generated Code "
	
	''' <summary>
	''' Serves a folder tree as nested XML and stores uploaded images for signed-in managers.
	''' foldersTree and NewFolder both return the same document, built by getFolderNode, which
	''' recurses from parent id 0. SaveImage checks the email and password, rejects names the server
	''' would run, and picks a free file name. It then writes the bytes, makes a thumbnail for gif
	''' and jpg files, and adds a materials row tied to the chosen folder and to the manager found
	''' by email. ServerRunsFile, AvailableFileName and NewthumbSize are its public helpers.
	''' </summary>
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Web Services Designer.
		InitializeComponent()
		
		'Add your own initialization code after the InitializeComponent() call
	End Sub
	
	'Required by the Web Services Designer
	Private components As System.ComponentModel.IContainer
	
	'NOTE: The following procedure is required by the Web Services Designer
	'It can be modified using the Web Services Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub
	
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		'CODEGEN: This procedure is required by the Web Services Designer
		'Do not modify it using the code editor.
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	#End Region
	
	<WebMethod()> Public Function foldersTree() As String
		
		Dim str As String
		str = "<root>"
		str = str & getFolderNode("0")
		str = str & "</root>"
		
		foldersTree = str
	End Function

	<WebMethod()> Public Function NewFolder() As String
		
		Dim str As String
		str = "<root>"
		str = str & getFolderNode("0")
		str = str & "</root>"
		
		NewFolder = str
	End Function
	
	
	''' <summary>
	''' Each row adds an opening folder tag, then its children through a recursive call with its own
	''' folder_id, then the closing tag, so nesting follows parent_id; each level opens its own
	''' recordset, and a folder with no children adds nothing between its tags.
	''' </summary>
	Private Function getFolderNode(ByVal parent_id As String) As String
		Dim str As String
		Dim rs As New TaldaTo.Recordset
		
		Dim sql As String
		sql = "select folder_name,folder_id from drarario_materials_folders where parent_id=" & parent_id
		
		rs.open(sql, False, False)
		
		Do While Not rs.eof
			' Concatenating with "" turns a null name into text before escaping, so quotes and
			' angle brackets in names cannot break the attribute.
			str = str & "<folder folder_id=""" & rs("folder_id") & """ name=""" & System.Security.SecurityElement.Escape(CStr(rs("folder_name") & "")) & """>"
			str = str & getFolderNode(rs("folder_id"))
			str = str & "</folder>"
			
			rs.movenext()
		Loop
		rs.close()
		
		getFolderNode = str
	End Function
	
	
	<WebMethod()> Public Function SaveImage(ByVal imgdata() As Byte, ByVal filename As String, ByVal email As String, ByVal password As String, ByVal folder_id As Integer) As String
		Dim gk As New MJsecurity.GateKeeper
		Dim auth As Object
		
		auth = gk.authenticate(email, password)
		
		If auth Then
			
			
			Dim imagesDir As String
			Dim thumbsDir As String
			Dim physicalName As String
			Dim thumbnailName As String
			
			imagesDir = Server.MapPath(ConfigurationSettings.AppSettings("images_folder"))
			thumbsDir = Server.MapPath(ConfigurationSettings.AppSettings("thumbs_folder"))
			
			Dim saveName As String
			
			
			' Only the last path segment of the client's name is kept, so any directory part sent
			' by the caller is dropped.
			saveName = Path.GetFileName(filename)
			' The type check runs on the client's name before any renaming and before anything is
			' written.
			If ServerRunsFile(saveName) Then Return "File type not allowed"
			saveName = AvailableFileName(imagesDir, saveName)
			If Not Directory.Exists(imagesDir) Then
				Directory.CreateDirectory(imagesDir)
			End If
			
			
			' The full image and its thumbnail share the saved name, in their two configured
			' folders.
			physicalName = imagesDir & saveName
			thumbnailName = thumbsDir & saveName
			
			' Both handlers rethrow, so a failed write reaches the caller before any thumbnail or
			' database row is made.
			Try
				
				Dim temp As FileStream
				temp = New FileStream(physicalName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
				
				Dim i As Integer
				For i = 0 To imgdata.Length - 1
					temp.WriteByte(imgdata(i))
				Next i
				
				temp.Close()
				
			Catch ex As System.Web.Services.Protocols.SoapException
				
				Throw
				
			Catch ex As Exception
				
				Throw
				
			End Try
			
			Dim img_extension_arr
			
			img_extension_arr = Split(saveName, ".")
			
			Dim extension As String
			' The extension is the text after the last dot; under Option Compare Text "JPG" also
			' matches below, while png or jpeg files get no thumbnail.
			extension = img_extension_arr(UBound(img_extension_arr))
			
			
			If extension = "gif" Or extension = "jpg" Then
				
				Dim ImgSource As Image = Image.FromFile(physicalName)
				Dim curFormat As Object = ImgSource.RawFormat
				
				Dim NewSize As System.Drawing.Size = Nothing
				' The thumbnail's longer side becomes 60 pixels; for example, 800x600 becomes
				' 60x45.
				NewSize = NewthumbSize(ImgSource.Width, ImgSource.Height)
				Dim newImg As New Bitmap(ImgSource, NewSize.Width, NewSize.Height)
				newImg.Save(thumbnailName)
				
				
				' Image.FromFile keeps the source file locked until it is disposed.
				ImgSource.Dispose()
				newImg.Dispose()
			End If
			
			
			Dim sql As String
			' This query only opens the table so addnew can append a row.
			sql = "SELECT *  FROM drarario_editor_materials WHERE (material_id=0)"
			Dim rs As TaldaTo.Recordset
			rs = New TaldaTo.Recordset
			rs.open(sql, False, False)
			
			rs.addnew()
			
			rs("site_id") = 1
			' The owner is the manager whose email matches the login; ExecuteScalar returns the
			' first column of the first row, or Nothing when no manager matches.
			Dim owner As New System.Data.OleDb.OleDbCommand("select manager_id from drarario_manager where email=?", New System.Data.OleDb.OleDbConnection(Application("connectionString")))
			owner.Parameters.Add(New System.Data.OleDb.OleDbParameter("?", email))
			owner.Connection.Open()
			rs("owner_id") = owner.ExecuteScalar()
			owner.Connection.Close()
			rs("file_name") = saveName
			rs("folder_id") = folder_id
			
			
			rs.update("")
			
			rs.close()
			rs = Nothing
			
		Else
			' Only the failure paths set a return value; a stored upload returns Nothing.
			SaveImage = "Invalid email or password"
		End If
		
		
		
	End Function
	
	'the server runs files of these types (and reads a folder's .config) from the web-served images folder
	Public Shared Function ServerRunsFile(ByVal fileName As String) As Boolean
		' Trailing dots and spaces are trimmed and the extension lowercased first, so "page.ASPX.
		' " counts as .aspx and "web.config" matches .config.
		Return Array.IndexOf(New String() {".aspx", ".asmx", ".ashx", ".rem", ".soap", ".svc", ".xoml", ".xamlx", ".asp", ".asa", ".config"}, LCase(Path.GetExtension(fileName.TrimEnd("."c, " "c)))) >= 0
	End Function
	
	''' <summary>
	''' If the name is taken, a bracketed counter starting at 1 goes before the extension until an
	''' unused name is found: "photo.jpg" becomes "photo[1].jpg", then "photo[2].jpg".
	''' </summary>
	Public Function AvailableFileName(ByVal pstrPath, ByVal pstrFileName) As String
		Dim fso As System.IO.File
		If Not System.IO.File.Exists(pstrPath & "\" & pstrFileName) Then
			fso = Nothing : AvailableFileName = pstrFileName
		Else
			Dim tmpFileName
			Dim tmpExt
			Dim x
			Dim lobjFile
			tmpFileName = pstrFileName : tmpExt = Mid(tmpFileName, InStrRev(tmpFileName, ".")) : tmpFileName = Replace(tmpFileName, tmpExt, "") : x = 0
			Do
				x = x + 1 : lobjFile = pstrPath & "\" & tmpFileName & "[" & x & "]" & tmpExt
			Loop Until Not System.IO.File.Exists(lobjFile)
			fso = Nothing : AvailableFileName = tmpFileName & "[" & x & "]" & tmpExt
		End If
	End Function
	
	
	''' <summary>
	''' The longer side is scaled to 60 and the other by the same rate, so small images are enlarged
	''' too: 30x20 gives rate 2 and 60x40; a square uses the width branch.
	''' </summary>
	Public Function NewthumbSize(ByVal currentwidth, ByVal currentheight)
		Dim thumbSize As System.Drawing.Size
		Dim Rate As Double
		
		If currentheight > currentwidth Then
			Rate = 60 / currentheight
		Else
			Rate = 60 / currentwidth
		End If
		
		thumbSize = New System.Drawing.Size(currentwidth * Rate, currentheight * Rate)
		
		NewthumbSize = thumbSize
	End Function
	
	
End Class
