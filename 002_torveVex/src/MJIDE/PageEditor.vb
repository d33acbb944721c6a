' Turns a stored page template into editor-ready HTML: getPageForEditor finds the template's file
' by id, reads it via GetFileContents, makes the body editable and wraps each PC tag in a
' non-editable Component element. The constructor captures the current HTTP context, which
' supplies path mapping and the template folder.
Option Compare Text

Namespace MJIDE
Public Class PageEditor
	
	Dim _context As System.Web.HttpContext
	
	Public Sub New()
		_context = System.Web.HttpContext.Current
	End Sub
	
	
	Function saveTemplate(ByVal template_id As Integer, ByVal template_text As String) As Object
	End Function
	
	Function getPageForEditor(ByVal template_id) As String
		Dim cmd As New TaldaTo.Recordset
		Dim sql As Object, template_data, html As String
		' Appending "" turns Nothing into text, and Val keeps only a leading number, so "12abc"
		' gives 12 and non-numeric input gives 0.
		sql = "select file_name from drarario_asp_templates where template_id=" & Val(template_id & "")
		cmd.open(sql)
		If Not cmd.eof Then
			Dim ErrInfo As String
			template_data = GetFileContents(_context.Server.MapPath("/" & _context.Application("TplFolder") & "") & "\" & cmd("file_name"), ErrInfo)
		End If
		cmd.close()
		cmd = Nothing
		
		
		html = template_data
        
		' Count -1 replaces every "<body", matched case-insensitively.
		html = Replace(html, "<body", "<body contentEditable=true", 1, -1, vbTextCompare)
        	
		Dim tag_start_pos As Object, tag_end_pos As Integer
		Dim component, comp_body As String
		tag_start_pos = 1
		
		
		Do While tag_start_pos <> 0
			tag_start_pos = InStr(tag_start_pos, html, "<PC:", vbTextCompare)
			If tag_start_pos > 0 Then
				tag_end_pos = InStr(tag_start_pos, html, "/>", vbTextCompare)
				' A tag at 10 whose "/>" starts at 20 spans 20 - 10 + 2 = 12 characters, through
				' the closing "/>".
				component = Mid(html, tag_start_pos, tag_end_pos - tag_start_pos + 2)
				comp_body = "<Component contenteditable=false>Text Object" & component & "</Component>"
				' Wraps this copy alone; the scan goes on right after its wrapper.
				html = Left(html, tag_start_pos - 1) & comp_body & Mid(html, tag_end_pos + 2)
				tag_start_pos = tag_start_pos + comp_body.Length
			End If
		Loop
		html = "<div id=""EditTemplate"">" & html & "</div>"
		Return html
	End Function
	
	''' <summary>
	''' On failure, sets ErrInfo to the exception message and returns Nothing.
	''' </summary>
	Private Function GetFileContents(ByVal FullPath As String, Optional ByRef ErrInfo As String = "") As String
		
		Dim strContents As String
		Dim objReader As System.IO.StreamReader
		
		Try
			
			objReader = New System.IO.StreamReader(FullPath)
			strContents = objReader.ReadToEnd()
			objReader.Close()
			Return strContents
		Catch Ex As Exception
			ErrInfo = Ex.Message
		End Try
		
	End Function
	
	''' <summary>
	''' Returns True only if writing and closing finished without an exception.
	''' </summary>
	Private Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String, Optional ByVal ErrInfo As String = "") As Boolean
		Dim bAns As Boolean = False
		Dim objWriter As System.IO.StreamWriter
		Try
			objWriter = New System.IO.StreamWriter(FullPath)
			objWriter.Write(strData)
			objWriter.Close()
			bAns = True
		Catch Ex As Exception
			ErrInfo = Ex.Message
		End Try
		Return bAns
	End Function
	
End Class
End Namespace
