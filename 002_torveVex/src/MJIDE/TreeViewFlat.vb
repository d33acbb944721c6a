' Renders a content-management folder tree as one HTML string. GetFolderTree reads the top-level
' info types for the session's site. For each one it calls GetTreeNode, which emits every info
' type sharing that branch_id as a collapsible folder row, followed by rows for that type's info
' pages. The counter field numbers page rows across all branches, which keeps element ids and
' script arguments distinct, and foldersCount reports the last index. openNodeTo separately walks
' parent links upward and emits JavaScript that fills TREEARR with the path to a folder. Option
' Compare Text makes string =/<> comparisons in this file case-insensitive.
Option Compare Text

Imports System.Web
Imports System.Text
Imports torveVex.TaldaTo

Namespace MJIDE
	Public Class TreeViewFlat

		''' <summary>
		''' A folder whose info_type matches this value is rendered open: FolderMinus icon, TBODY
		''' shown inline, and the menulinksinvert class on its name and on all its pages.
		''' </summary>
		Public selected_info_type As Integer

		Property list_id() As Integer
			Get
			End Get
			Set(ByVal Value As Integer)
			End Set
		End Property

		''' <summary>
		''' Running index of page rows that keeps growing across GetTreeNode calls and is not reset
		''' here. A second GetFolderTree call on the same instance continues the numbering and skips
		''' the root image.
		''' </summary>
		Public counter As Integer = 0
		''' <summary>
		''' Image subfolder under ../app_images, taken from HttpContext.Items("GuiDirection") at the
		''' start of GetFolderTree before any node is built.
		''' </summary>
		Public direction As String

		''' <summary>
		''' Apostrophes end up as &amp;#39;, so titles can sit inside the single-quoted value
		''' attribute of a page's edit box without ending it.
		''' </summary>
		Private Shared Function HtmlText(ByVal value As Object) As String
			Return HttpUtility.HtmlEncode(Convert.ToString(value)).Replace("'", "&#39;")
		End Function
		''' <summary>
		''' Emits all info types of one branch, ordered by level. Each type opens a table, a TBODY
		''' and an inner table of its pages; the closing tags are appended once after the loop.
		''' Folder elements use the current counter, which equals the index of that folder's first
		''' page row.
		''' </summary>
		Private Function GetTreeNode(ByVal branch_id, ByVal type_id, ByVal level, ByVal children, ByVal displayMode) As Object
			Dim objHttp As HttpContext = HttpContext.Current

			Dim s_info_type_name
			Dim sStr As String
			Dim sClickFunctionStr As String
			Dim sImgName As String

			Dim s_info_type As String
			Dim tempRs As Recordset

			Dim rs_info_types As Recordset
			Dim s_sqlStr As String
			Dim sort

			Dim Tree_Str As New StringBuilder

			rs_info_types = New Recordset
			tempRs = New Recordset

			s_sqlStr = "select sort,info_type_name,info_type,branch_id from drarario_info_type where branch_id=" & branch_id & " order by [level]"

			rs_info_types.open(s_sqlStr, False, False)

			While Not rs_info_types.eof
				s_info_type = rs_info_types("info_type")
				s_info_type_name = rs_info_types("info_type_name")
				sort = rs_info_types("sort")

				If objHttp.Session("publish_mode") <> 3 Then
					s_sqlStr = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type where parent_id=" & type_id & " order by drarario_info_type.sort"
				Else
					s_sqlStr = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type "
					s_sqlStr &= " inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
					s_sqlStr &= " where drarario_info_type_managers.manager_id='" & Replace(CStr(objHttp.Session("manager_id")), "'", "''") & "' and branch_id=" & branch_id & " order by level, drarario_info_type.sort"
				End If

				' show_item receives the info_type as a bare number.
				sClickFunctionStr = "onClick='show_item(" & s_info_type & ");'"

				sImgName = "FolderPlus"
				Dim initdisplay As String
				Dim itemClass As String
				If selected_info_type = s_info_type Then
					initdisplay = " inline"
					sImgName = "FolderMinus"
					itemClass = "menulinksinvert"
				Else
					initdisplay = " none"
					itemClass = "menulinks"
				End If

				' Template whose #...# placeholders are filled by the Replace chain below; the
				' expand icon's id is EXPbtn_ plus the info_type.
				sStr = "<table width=""100%"" cellpadding=""0"" cellspacing=""0""><tr>           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#info_type#"" src=""../app_images/" & direction & "/#IMG#.gif"" #functionSTR# border=""0"">" & vbTab & vbTab & vbTab & " </td>  <td width=""100%"">"

				' In sort mode each folder gets a three-character box named after the type_id
				' passed in, prefilled with the row's sort value.
				If displayMode = 1 Then
					sStr &= " <input name=""info_type_sort_#type_id#"" type=""text"" class=""SmallControlWithBorder"" value=""#Xsort"" size=""3""> "
				End If

				sStr = sStr & "<SPAN style=""cursor: hand;"" onDblclick=""EditName(#info_type#,#counter#);"" onMousedown=""menuClick(#info_type#,#counter#);"" class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"">#info_type_name#</SPAN>"
				sStr = sStr + "<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur=""updateName(#info_type#,#counter#);"" ID=""info_type_edit_#info_type#"" value=""#info_type_name#"">"
				sStr &= "</td></tr>"
				sStr &= "<TBODY style=""display: #Xdisplay# "" id=""item_#info_type#"" height=""0""><tr> "
				sStr &= "<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> "

				sStr = sStr.Replace("#functionSTR#", sClickFunctionStr)
				sStr = sStr.Replace("#info_type#", s_info_type)
				sStr = sStr.Replace("#type_id#", type_id)
				' Only the name is HTML-encoded; the other substituted values are ids, class names
				' and numbers.
				sStr = sStr.Replace("#info_type_name#", HtmlText(s_info_type_name))
				sStr = sStr.Replace("#IMG#", sImgName)
				sStr = sStr.Replace("#Xdisplay#", initdisplay)
				sStr = sStr.Replace("#Xclass#", itemClass)
				sStr = sStr.Replace("#counter#", counter)
				sStr = sStr.Replace("#Xsort", sort)

				Tree_Str.Append(sStr)

				Tree_Str.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0"">")

				s_sqlStr = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
				' Pages are limited to the session's site_id and this info_type, in their sort
				' order.
				s_sqlStr = s_sqlStr & " where drarario_info.site_id=" & objHttp.Session("site_id") & " and drarario_info.info_type=" & s_info_type
				s_sqlStr = s_sqlStr & " order by drarario_info.sort "
				Dim rs_info As New Recordset
				rs_info.open(s_sqlStr, False, False)

				Dim imageAction, functionStr

				While Not rs_info.eof

					' The icon name joins default_page and publish: default_page 0 with publish 1
					' gives infoIcon1.gif, while default_page 1 with publish 0 gives
					' infoIcon10.gif.
					If rs_info("default_page") = 0 Then
						imageAction = "<tr id='info_node_" & rs_info("info_id") & "'>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rs_info("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rs_info("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rs_info("language_id") & "/" & rs_info("info_type") & "/" & rs_info("info_id") & ".aspx'," & rs_info("info_id") & "," & counter & ");"" >"
					Else
						imageAction = "<tr id='info_node_" & rs_info("info_id") & "'>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rs_info("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rs_info("default_page") & rs_info("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rs_info("language_id") & "/" & rs_info("info_type") & "/" & rs_info("info_id") & ".aspx'," & rs_info("info_id") & "," & counter & ");"">"
					End If

					Tree_Str.Append(imageAction)
					Tree_Str.Append(" </td>  <td width=""100%"">")

					If displayMode = 1 Then
						Tree_Str.Append("<input name=""info_id_sort_" & rs_info("info_id") & """ type=""text"" class=""SmallControlWithBorder"" value=""" & rs_info("sort") & """ size=""3"">")

					End If
					Dim strAction, strClick
					Dim strEditName

					' Page URL as /language_id/info_type/info_id.aspx, for example /1/5/42.aspx.
					' It is shared by selectPage and fileClick.
					strAction = "/" & rs_info("language_id") & "/" & rs_info("info_type") & "/" & rs_info("info_id") & ".aspx"
					strClick = "fileClick('" & strAction & "' ," & rs_info("info_id") & "," & rs_info("info_type") & "," & counter & ");"

					functionStr = "selectPage('" & strAction & "' ," & rs_info("info_id") & "," & counter & ");  "

					strEditName = "EditInfoName(" & rs_info("info_id") & "," & counter & ");"

					Tree_Str.Append(" <SPAN style=""cursor: hand;"" onDblclick=""" & strEditName & """  onClick=""" & functionStr & """ onMousedown=""" & strClick & """ class=""" & itemClass & """ ID=""Mitem_" & CStr(counter) & """ INFOID=""" & rs_info("info_id") & """ INFOTYPE=""" & rs_info("info_type") & """ NAME=""Mitem_" & counter & """>" & HtmlText(rs_info("info_title")) & "</SPAN>")

					Tree_Str.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur='updateInfoName(" & rs_info("info_id") & "," & counter & ");' ID='info_title_edit_" & rs_info("info_id") & "' value='" & HtmlText(rs_info("info_title")) & "'>")

					Tree_Str.Append("</td></tr>")
					' Only page rows advance the counter, so a folder with no pages shares its
					' counter value with the next row emitted.
					counter += 1
					rs_info.movenext()
				End While

				rs_info.close()
				rs_info = Nothing

				rs_info_types.movenext()
			End While
			rs_info_types.close()
			Tree_Str.Append("</table></td></tr>")

			Tree_Str.Append("<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"">")

			Tree_Str.Append("</td></tr></TBODY></table>")
			Return Tree_Str.ToString

		End Function

		''' <summary>
		''' Entry point. It returns the whole tree plus hidden cur_info_type, cur_info_id and
		''' cur_counter fields for client script. When displayMode is 1, everything is wrapped in a
		''' form posting to folders.aspx with sort inputs and a submit button.
		''' </summary>
		Public Function GetFolderTree(ByVal displayMode As Integer) As String
			Dim objHttp As HttpContext = HttpContext.Current
			direction = objHttp.Items("GuiDirection")

			Dim s_sqlStr As String
			Dim rs As New Recordset

			' Publish mode 3 limits the top-level sections to those linked to the session's
			' manager_id in drarario_info_type_managers.
			If objHttp.Session("publish_mode") <> 3 Then
				' Top-level means parent_id is 0 or NULL.
				s_sqlStr = "select branch_id, info_type,type_id from drarario_info_type where (parent_id=0 or parent_id is null) and site_id=" & objHttp.Session("site_id") & "  order by drarario_info_type.sort"
			Else
				s_sqlStr = "select branch_id, level, drarario_info_type.info_type,type_id from drarario_info_type inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
				' Apostrophes in manager_id are doubled so the value stays inside the SQL string
				' literal.
				s_sqlStr = s_sqlStr & " where (drarario_info_type_managers.manager_id='" & Replace(CStr(objHttp.Session("manager_id")), "'", "''") & "' and (parent_id=0 or parent_id is null)) and drarario_info_type.site_id=" & objHttp.Session("site_id") & "   order by drarario_info_type.sort"
			End If

			rs.open(s_sqlStr, False, False)
			Dim htmlData As String

			If Not rs.eof Then

				' When displayMode isn't 1, htmlData starts as Nothing, which VB string
				' concatenation treats as empty.
				If displayMode = 1 Then
					htmlData = "<form action=""folders.aspx"" method=""post"">"
				End If

				htmlData += " <table cellpadding=""0"" cellspacing=""0"" width=""100%"">"
				' The root image is emitted only while no page rows have been numbered yet.
				If counter = 0 Then

					htmlData += "<tr height=""0""><td height=""2""></td><td height=""2""><img src=""../app_images/root.gif""></td>    </tr>"
				End If


				Dim display As String = "none"

				While Not rs.eof
					htmlData &= "<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">"

					htmlData = htmlData.Replace("#info_type#", rs("info_type"))
					htmlData = htmlData.Replace("#Xdisplay#", display)

					' Each top-level row nests its branch's HTML; the level and children arguments
					' are passed but not read by GetTreeNode.
					htmlData &= GetTreeNode(rs("branch_id"), rs("type_id"), 0, True, displayMode)

					htmlData &= " </td></tr>"


					rs.movenext()
				End While
				htmlData &= "</table>"


			End If
			rs.close()


			htmlData &= "<input type=""hidden"" name=""cur_info_type"" ID=""cur_info_type"">" & vbTab & vbTab & vbTab & vbTab & "<input type=""hidden"" name=""cur_info_id"" ID=""cur_info_id"">" & vbTab
			htmlData &= "<input type=""hidden"" name=""cur_counter"" ID=""cur_counter"">"

			' Index of the last page row: three page rows numbered from 0 give 2, and no pages
			' give -1.
			htmlData &= "<input type=""hidden"" name=""foldersCount"" ID=""foldersCount"" value=""" & counter - 1 & """>"

			If displayMode = "1" Then
				' The button label comes from the application-level resource object's SetOrder
				' string; the hidden sortAction=1 travels with the posted sort boxes.
				htmlData &= "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">      <tr>        <td align=""center""><br><br><input type=""hidden"" id=""sortAction"" value=""1"" name=""sortAction""><input type=""submit"" class=""BTNborder"" value=""" & objHttp.Application("rm").getString("SetOrder") & """></td>  </tr></table></form>"
			End If

			Return htmlData

		End Function

		''' <summary>
		''' Recursively appends one TREEARR push per level, starting at info_type and moving to its
		''' parent. Example: type 7 has parent_id 3, and the row with type_id 3 has info_type 2 and
		''' parent 0, giving "TREEARR[TREEARR.length]=7;TREEARR[TREEARR.length]=2;".
		''' </summary>
		Private Sub makeTreeString(ByVal info_type As Integer)
			Dim s_sqlstr As String
			Dim RS_type_id As Object
			s_sqlstr = "select parent_id,info_type from drarario_info_type "
			s_sqlstr = s_sqlstr & " where drarario_info_type.info_type=" & info_type

			RS_type_id = New Recordset
			Dim parent_id As Integer
			parent_id = RS_type_id.getresult(s_sqlstr)

			ITreeString = ITreeString & "TREEARR[TREEARR.length]=" & info_type & ";"
			RS_type_id.close()

			' A nonzero parent_id is resolved to that parent's info_type and recursed into; zero
			' ends the walk at a top-level folder.
			If parent_id Then
				s_sqlstr = "select info_type from drarario_info_type where type_id=" & parent_id
				makeTreeString(RS_type_id.getresult(s_sqlstr))
				RS_type_id.close()
			End If
			RS_type_id = Nothing
		End Sub

		''' <summary>
		''' Builds the path script from info_type and returns the accumulated ITreeString.
		''' </summary>
		Public Function openNodeTo(Optional ByVal info_id As Object = 0, Optional ByVal info_type As Object = 0) As String
			makeTreeString(info_type)
			Return ITreeString
		End Function

		''' <summary>
		''' JavaScript accumulated by makeTreeString; it is never cleared, so repeated openNodeTo
		''' calls on one instance append to earlier output.
		''' </summary>
		Public ITreeString As String

	End Class
End Namespace
