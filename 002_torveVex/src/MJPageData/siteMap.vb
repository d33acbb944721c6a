Option Compare Text
Imports System.Web
Imports System.Text

Namespace MJPageData
	''' <summary>
	''' Builds the site map as nested HTML tables, one collapsible block per info type, by walking
	''' the type tree from GetFolderTree through the recursive GetTreeNode; the public fields are
	''' state shared across that walk.
	''' </summary>
	Public Class siteMap

		''' <summary>
		''' Set by the caller before building; the node whose info_type equals it renders expanded
		''' (display inline, FolderMinus icon, menulinksinvert class), and every other node renders
		''' collapsed.
		''' </summary>
		Public selected_info_type As Integer
		''' <summary>
		''' Running number shared by every node of one build; it rises once for each published page
		''' row, default pages included, so Mitem_ IDs can skip values and Fitem_ takes whatever
		''' value the count has reached. GetFolderTree never resets it, so a second call on the same
		''' instance keeps counting.
		''' </summary>
		Public counter As Integer = 0
		''' <summary>
		''' Filled by GetFolderTree from the request items before any node is built; it names the
		''' image subfolder and the table dir attribute.
		''' </summary>
		Public direction As String

		''' <summary>
		''' Returns the HTML for one type_id: a header row with icon and link, then a TBODY holding
		''' its non-default pages followed by all child nodes, built by calling itself for each
		''' child.
		''' </summary>
		Private Function GetTreeNode(ByVal type_id, ByVal level, ByVal children)
			Dim objHttp As HttpContext = HttpContext.Current
			Dim strFunctInt, FolderMark As String
			Dim info_type_name, info_type As Object
			Dim rs As torveVex.TaldaTo.Recordset
			Dim strClass, strCursor As String

			Dim strOut1 As New System.Text.StringBuilder()

			Dim pageREcords As New torveVex.TaldaTo.Recordset()
			rs = New torveVex.TaldaTo.Recordset()
			' The LEFT JOIN keeps the type even when it has no default page; only the first row is
			' read, and when info_id reads as Nothing, strLink stays unassigned and the folder
			' link has no target.
			Dim myselect As String = "select info_id, drarario_info.language_id, drarario_info.sort,info_type_name,drarario_info_type.info_type from drarario_info_type LEFT JOIN drarario_info ON (drarario_info.info_type=drarario_info_type.info_type and drarario_info.default_page=1) "
			myselect &= " where(type_id = " & type_id & ") "
			pageREcords.open(myselect, False, False)
			Dim site_sort As Object
			Dim strLink As String

			If Not pageREcords.eof Then
				info_type = pageREcords("info_type")
				info_type_name = pageREcords("info_type_name")
				site_sort = pageREcords("sort")
				If Not IsNothing(pageREcords("info_id")) Then strLink = objHttp.Application("approot") & "/" & objHttp.Application("FolderSeperator") & "/" & pageREcords("language_id") & "/" & pageREcords("info_type") & "/" & pageREcords("info_id") & ".aspx"
			End If
			pageREcords.close()


			' The child query is opened here but read only at the end, after this node's own rows,
			' so rs stays open across the nested calls.
			myselect = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type where parent_id=" & type_id
			rs.open(myselect, False, False)
			Dim hasChildren As Boolean
			If Not rs.eof Then
				hasChildren = True
			Else
				hasChildren = False
			End If

			strFunctInt = "onClick='show_item(" & info_type & ");'"


			Dim display As String
			FolderMark = "FolderPlus"
			If selected_info_type = info_type Then
				display = " inline"
				FolderMark = "FolderMinus"
				strClass = "menulinksinvert"
			Else
				display = " none"
				strClass = "menulinks"
			End If
			' The template holds #...# placeholders filled in by the Replace calls below; those
			' run before page rows and child nodes are appended, so text from titles or nested
			' nodes is never touched by them.
			strOut1.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0""><tr>" & _
						"           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#info_type#"" src=""" & _
						objHttp.Application("approot") & "/app_images/" & direction & "/#IMG#.gif"" #functionSTR# border=""0"">" & _
						vbTab & vbTab & vbTab & " </td>  <td width=""100%"">")

			strOut1.Append("<SPAN style=""cursor: hand;"" class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"">" & _
				"<a href=""#Xlink#"">#info_type_name#</a></SPAN>")
			strOut1.Append("</td></tr>")

			strOut1.Append("<TBODY style=""display: #Xdisplay# "" id=""item_#info_type#"" height=""0""><tr> ")

			strOut1.Append("<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> ")

			strOut1 = strOut1.Replace("#functionSTR#", strFunctInt)
			strOut1 = strOut1.Replace("#info_type#", CStr(info_type))
			strOut1 = strOut1.Replace("#type_id#", CStr(type_id))
			strOut1 = strOut1.Replace("#info_type_name#", CStr(info_type_name))
			strOut1 = strOut1.Replace("#IMG#", FolderMark)
			strOut1 = strOut1.Replace("#Xdisplay#", display)
			strOut1 = strOut1.Replace("#Xclass#", strClass)
			strOut1 = strOut1.Replace("#counter#", CStr(counter))
			strOut1 = strOut1.Replace("#Xsort", CStr(site_sort))

			strOut1 = strOut1.Replace("#Xlink#", strLink)

			strOut1.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0"">")

			' Lists the published pages of this type for the session's site in sort order.
			myselect = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
			myselect &= " where publish=1 and drarario_info.site_id=" & objHttp.Session("site_id") & " and drarario_info.info_type=" & info_type

			myselect = myselect & " order by drarario_info.sort "

			'----------------------------
			Dim rsPages As New torveVex.TaldaTo.Recordset()
			rsPages.open(myselect, False, False)

			While Not rsPages.eof
				' The default page is skipped because it is already the folder link, but counter
				' still advances for it.
				If rsPages("default_page") = 0 Then
					strOut1.Append("<tr>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsPages("info_id") & """ src=""" & _
			objHttp.Application("approot") & "/app_images/" & direction & "/infoIcon" & rsPages("publish") & ".gif""  border=""0"">")
					strOut1.Append(" </td>  <td width=""100%"">")

					strLink = objHttp.Application("approot") & "/" & objHttp.Application("FolderSeperator") & "/" & rsPages("language_id") & "/" & rsPages("info_type") & "/" & rsPages("info_id") & ".aspx"
					strCursor = "selectPage('" & strLink & "' ," & rsPages("info_id") & "," & counter & ");  "
					strOut1.Append(" <SPAN style=""cursor: hand;""  class=""" & strClass & """ ID=""Mitem_" & counter & """  NAME=""Mitem_" & counter & """><a href=""" & strLink & """>" & rsPages("info_title") & "</a></SPAN>")
					strOut1.Append("</td></tr>")
				End If
				counter = counter + 1
				rsPages.movenext()
			End While
			rsPages.close()
			rsPages = Nothing

			strOut1.Append("</table></td></tr>")
			strOut1.Append("<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"">")
			' Each child's HTML sits inside this node's TBODY, so collapsing a node also hides all
			' of its descendants.
			If Not rs.eof Then
				Do While Not rs.eof
					strOut1.Append(GetTreeNode(rs("type_id"), level + 1, True))
					rs.movenext()
				Loop
			End If

			rs.close()

			strOut1.Append("</td></tr></TBODY></table>")	';end of folder items
			GetTreeNode = (strOut1.ToString)
		End Function


		''' <summary>
		''' Entry point: sets direction first because GetTreeNode reads it, then renders every
		''' top-level type (parent 0 or null) for the current language and site, in sort order.
		''' </summary>
		Public Function GetFolderTree() As String
			Dim objHttp As HttpContext = HttpContext.Current
			direction = objHttp.Items("GuiDirection")
			Dim top As Integer = 0
			Dim rs As New torveVex.TaldaTo.Recordset()
			rs.close()
			Dim rs1 As New torveVex.TaldaTo.Recordset()
			Dim strOut As String

			Dim myselect As String = "select info_type,type_id from drarario_info_type where (parent_id=" & top & " or parent_id is null) "
			myselect &= "and drarario_info_type.language_id=" & objHttp.Items("site_language_id") & " and site_id=" & objHttp.Session("site_id") & "  order by sort"
			rs1.open(myselect, False, False)
			If Not rs1.eof Then
				strOut &= " <table cellpadding=""0"" cellspacing=""0"" width=""100%"" dir=""" & direction & """>"
				Dim display As String = "none"
				Do While Not rs1.eof

					strOut = strOut & "<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">"
					strOut = strOut.Replace("#info_type#", rs1("info_type"))
					strOut = strOut.Replace("#Xdisplay#", display)

					strOut &= GetTreeNode(rs1("type_id"), 0, True)
					strOut &= " </td></tr>"
					rs1.movenext()
				Loop
				strOut &= "</table>"
			End If
			rs1.close()

			strOut += "<input type=""hidden"" name=""cur_info_type"" ID=""cur_info_type"">" & _
				vbTab & vbTab & vbTab & vbTab & "<input type=""hidden"" name=""cur_info_id"" ID=""cur_info_id"">" & vbTab
			strOut += "<input type=""hidden"" name=""cur_counter"" ID=""cur_counter"">"
			' Holds the highest index handed out: 5 page rows leave counter at 5, giving 4; with
			' no rows it is -1.
			strOut = strOut & "<input type=""hidden"" name=""foldersCount"" ID=""foldersCount"" value=""" & counter - 1 & """>"
			GetFolderTree = strOut
		End Function


	End Class

End Namespace
