Option Compare Text
Imports System.Text
Imports System.Web
Namespace MJIDE
''' <summary>
''' Builds the HTML for a folder and page tree out of the drarario_info_type (folders) and
''' drarario_info (pages) tables. The counter field is kept on the instance, so one object numbers
''' every page row it renders, across all recursive calls.
''' </summary>
Public Class TreeView
	''' <summary>
	''' GetTreeNode compares this with each folder's info_type. The matching folder is drawn
	''' expanded, with the minus icon and the menulinksinvert class, and its page spans take that
	''' class too.
	''' </summary>
	Public selected_info_type As Integer
	''' <summary>
	''' Running index used in the Fitem_/Mitem_ ids and passed as the last argument of the
	''' client-side handlers. It goes up by one per page row, never per folder. GetFolderTree draws
	''' the root image only while it is 0, and GetSingleNode and GetPageNode overwrite it from the
	''' request.
	''' </summary>
	Public counter As Integer = 0
	''' <summary>
	''' Each rendering method reloads this from HttpContext.Items("GuiDirection"), and it becomes
	''' the folder segment of every image path, e.g. ../app_images/&lt;direction&gt;/FolderPlus.gif.
	''' </summary>
	Public direction As String 'direction of file icons (rtl/ltr)
	''' <summary>
	''' makeTreeString only appends to this, so repeated openNodeTo calls on the same instance
	''' return the accumulated statements of all earlier calls.
	''' </summary>
	Public ITreeString As String
	Public Property list_id() As Integer
		Get
		End Get
		Set(ByVal Value As Integer)
		End Set
	End Property
	''' <summary>
	''' Renders one folder (looked up by type_id), then its pages, then each child folder by calling
	''' itself, so the nesting of the HTML follows the depth of the folder hierarchy.
	''' </summary>
	Function GetTreeNode(ByVal type_id, ByVal level, ByVal children, ByVal displayMode)
		Dim CurrContext As HttpContext = HttpContext.Current
		direction = CStr(CurrContext.Items("GuiDirection"))

		Dim functionSTR As String
		Dim haschildren As Boolean
		Dim imgStr As String
		Dim info_type, info_type_name As Object
		Dim sort As Object
		Dim rsInfo As TaldaTo.Recordset
		Dim strSQL As String
		Dim oldFileClick, EditInfo As String
		Dim [class] As String
		Dim display As String
		Dim result As New StringBuilder
		Dim rstemp As New TaldaTo.Recordset			'get the type_id from a specific info type
		Dim rsInfoTypes As New TaldaTo.Recordset

		' Only the first matching row is read. If type_id matches nothing, info_type,
		' info_type_name and sort stay Nothing and are substituted as empty text.
		strSQL = "select sort,info_type_name,info_type from drarario_info_type where type_id=" & type_id

		rstemp.open(strSQL)

		If Not rstemp.eof Then
			info_type = rstemp("info_type")
			info_type_name = rstemp("info_type_name")
			sort = rstemp("sort")

			rstemp.movenext()
		End If
		rstemp.close()

		' In publish mode 3, child folders are limited to those linked to the session's manager_id
		' in drarario_info_type_managers. Single quotes in the id are doubled so it stays inside
		' the SQL string literal.
		If CurrContext.Session("publish_mode") <> 3 Then
			strSQL = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type where parent_id=" & type_id & " order by drarario_info_type.sort"
		Else
			strSQL = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type "
			strSQL &= " inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
			strSQL &= " where drarario_info_type_managers.manager_id='" & Replace(CStr(CurrContext.Session("manager_id")), "'", "''") & "' and parent_id=" & type_id & " order by drarario_info_type.sort"
		End If

		' This recordset stays open while the pages are written, and it is read again in the child
		' loop further down, so it must not be closed before that loop.
		rsInfoTypes.open(strSQL)
		If Not rsInfoTypes.eof Then
			haschildren = True
		Else
			haschildren = False
		End If

		' Click handler of the expand icon; show_item receives this folder's info_type.
		functionSTR = "onClick='show_item(" & info_type & ");'"

		imgStr = "FolderPlus"
		'if this is the selected folder then expand it and scroll the treeview window to it
		If selected_info_type = info_type Then
			display = " inline"
			imgStr = "FolderMinus"
			[class] = "menulinksinvert"
		Else
			display = " none"
			[class] = "menulinks"
		End If

		' Everything appended from here up to the Replace block uses #token# placeholders that are
		' filled in once, below. Markup appended after that block must concatenate its values
		' directly, because no later substitution runs.
		result.Append("<table width=""100%"" border=""0"" cellpadding=""0"" cellspacing=""0"" id=""info_type_node_#info_type#"">")

		result.Append("<tr>")

		result.Append("           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#info_type#"" src=""../app_images/" & direction & "/#IMG#.gif"" #functionSTR# border=""0"">" & vbTab & vbTab & vbTab & " </td>")

		result.Append("  <td width=""100%"">")

		' Display mode 1 adds a sort box named info_type_sort_<type_id>, posted through the form
		' that GetFolderTree opens in the same mode.
		If displayMode = 1 Then
			result.Append(" <input name=""info_type_sort_#type_id#"" type=""text"" class=""SmallControlWithBorder"" value=""#Xsort"" size=""3""> ")
		End If


		'Type Name
		result.Append("<SPAN style=""cursor: hand;"" onDblclick=""EditName(#info_type#,#counter#);"" onMousedown=""menuClick(#info_type#,#counter#);"" class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"">#info_type_name#</SPAN>")
		'Edit Box
		result.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur=""updateName(#info_type#,#counter#);"" ID=""info_type_edit_#info_type#"" value=""#info_type_name#"">")

		result.Append("</td></tr>")

		' This TBODY (id item_<info_type>) wraps the folder's pages and child folders, so its
		' display style decides whether the folder shows as open or closed.
		result.Append("<TBODY style=""display: #Xdisplay# "" id=""item_#info_type#"" height=""0""><tr> ")
		result.Append("<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> ")


		' Each Replace scans the whole builder. "#info_type#" does not match inside
		' "#info_type_name#", because "_" follows where "#" would be needed, so the two tokens do
		' not collide.
		result = result.Replace("#functionSTR#", functionSTR)
		result = result.Replace("#info_type#", CStr(info_type))
		result = result.Replace("#type_id#", CStr(type_id))
		' The name is encoded by HtmlText because it lands both in the span text and in a
		' double-quoted value attribute.
		result = result.Replace("#info_type_name#", HtmlText(info_type_name))
		result = result.Replace("#IMG#", imgStr)
		result = result.Replace("#Xdisplay#", display)
		result = result.Replace("#Xclass#", [class])
		result = result.Replace("#counter#", CStr(counter))
		' The token has no closing "#", so value="#Xsort" becomes value="<sort>" directly.
		result = result.Replace("#Xsort", CStr(sort))

		' Inner table holding one row per page of this folder; its id node_table_<info_type> keys
		' it to the folder.
		result.Append("<table id='node_table_" & info_type & "' width=""100%"" cellpadding=""0"" cellspacing=""0"">")

		'get the FILES to show under the folders
		'show files
		strSQL = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
		' Pages are limited to the session's site_id and to this folder's info_type, in ascending
		' sort order.
		strSQL &= " where drarario_info.site_id=" & CurrContext.Session("site_id") & " and drarario_info.info_type=" & info_type
		strSQL &= " order by drarario_info.sort "
		rsInfo = New TaldaTo.Recordset
		rsInfo.open(strSQL)

		While Not rsInfo.eof
			' The icon file name is built from the row. Example: default_page 0 with publish 1
			' gives infoIcon1.gif, while default_page 1 with publish 0 gives infoIcon10.gif.
			If rsInfo("default_page") = 0 Then
				result.Append("<tr id='info_node_" & rsInfo("info_id") & "' name='info_node_" & rsInfo("info_id") & "'>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"" >")
			Else
				result.Append("<tr id='info_node_" & rsInfo("info_id") & "' name='info_node_" & rsInfo("info_id") & "'>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("default_page") & rsInfo("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"">")
			End If
			result.Append(" </td>  <td width=""100%"">")
			If displayMode = 1 Then
				result.Append("<input name=""info_id_sort_" & rsInfo("info_id") & """ type=""text"" class=""SmallControlWithBorder"" value=""" & rsInfo("sort") & """ size=""3"">")
			End If
			' Example: language_id 2, info_type 7 and info_id 31 give the path /2/7/31.aspx, which
			' selectPage and fileClick receive along with the ids and the counter.
			Dim link_file As String = "/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx"
			oldFileClick = "fileClick('" & link_file & "' ," & rsInfo("info_id") & "," & rsInfo("info_type") & "," & counter & ");"""
			functionSTR = "selectPage('" & link_file & "' ," & rsInfo("info_id") & "," & counter & ");  "
			EditInfo = "EditInfoName(" & rsInfo("info_id") & "," & counter & ");"
			result.Append(" <SPAN style=""cursor: hand;"" onDblclick=""" & EditInfo & """  onClick=""" & functionSTR & """ onMousedown=""" & oldFileClick & """ class=""" & [class] & """ ID=""Mitem_" & counter & """ INFOID=""" & rsInfo("info_id") & """ INFOTYPE=""" & rsInfo("info_type") & """ NAME=""Mitem_" & counter & """>" & HtmlText(rsInfo("info_title")) & "</SPAN>")

			'open edit run the updateinfoname() function this writes info title to databse and updates tree node with new name
			result.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur='updateInfoName(" & rsInfo("info_id") & "," & counter & ");' ID='info_title_edit_" & rsInfo("info_id") & "' value='" & HtmlText(rsInfo("info_title")) & "'>")

			result.Append("</td></tr>")
			' Incremented per page only, so the Mitem_ ids stay distinct across the whole tree
			' rendered by this instance, including the recursive calls.
			counter = counter + 1
			rsInfo.movenext()
		End While
		rsInfo.close()
		rsInfo = Nothing

		' Closes node_table_<info_type> and its row, then opens the cell that will contain the
		' child folders.
		result.Append("</table></td></tr>")
		result.Append("<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"" >")
		Dim parent_id As String


		'get the levels below these folders recursively
		If Not rsInfoTypes.eof Then
			parent_id = rsInfoTypes("parent_id")
			While Not rsInfoTypes.eof
				result.Append(GetTreeNode(rsInfoTypes("type_id"), level + 1, True, displayMode))
				rsInfoTypes.movenext()
			End While
		End If
		rsInfoTypes.close()

		' Leaves an empty InsertionPoint_<type_id> cell for content added later in the page, then
		' closes the TBODY and the table opened at the start.
		result.Append("</td></tr><tr ><td class=""lineBG""></td><td id=""InsertionPoint_" & type_id & """ colspan=""2""></td></tr></TBODY></table>")
		Return result.ToString
	End Function
	''' <summary>
	''' Entry point for the whole tree. It selects the top-level folders of the session site
	''' (parent_id 0 or null) and renders each one through GetTreeNode at level 0, inside one outer
	''' table.
	''' </summary>
	Function GetFolderTree(ByVal displayMode As Integer) As String
		Dim CurrContext As HttpContext = HttpContext.Current
		direction = CStr(CurrContext.Items("GuiDirection"))
		Dim strSQL As String
		Dim Result As New StringBuilder			'get folder having the parent as 0
		Dim rstemp As New TaldaTo.Recordset

		' Same manager-based restriction as in GetTreeNode, here applied to top-level folders
		' only.
		If CurrContext.Session("publish_mode") <> 3 Then
			strSQL = "select info_type,type_id from drarario_info_type where (parent_id=0 or parent_id is null) and site_id=" & CurrContext.Session("site_id") & "  order by drarario_info_type.sort"
		Else
			strSQL = "select drarario_info_type.info_type,type_id from drarario_info_type inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
			strSQL &= " where (drarario_info_type_managers.manager_id='" & Replace(CStr(CurrContext.Session("manager_id")), "'", "''") & "' and (parent_id=0 or parent_id is null)) and drarario_info_type.site_id=" & CurrContext.Session("site_id") & "   order by drarario_info_type.sort"
		End If

		rstemp.open(strSQL)

		' With no top-level folders, no table or root image is written; only the hidden fields
		' below are returned.
		If Not rstemp.eof Then
			If displayMode = 1 Then
				' order_form_IF
				Result.Append("<form action=""folders.aspx"" method=""post"">")
			End If
			' Table_folder_start
			Result.Append(" <table cellpadding=""0"" cellspacing=""0"" width=""100%"" border=""0"">")
			' The root image appears only on the first tree built by a fresh instance, because any
			' page already rendered has moved the counter past 0.
			If counter = 0 Then

				Result.Append("<tr height=""0""><td height=""2""></td><td height=""2""><img src=""../app_images/root.gif""></td>    </tr>")
			End If
			Dim display As String = "none"
			While Not rstemp.eof
				Result.Append("<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">")
				Result.Replace("#info_type#", CStr(rstemp("info_type")))
				Result.Replace("#Xdisplay#", display)
				Result.Append(GetTreeNode(rstemp("type_id"), 0, True, displayMode))
				Result.Append(" </td></tr>")
				rstemp.movenext()
			End While
			' Empty insertion cell for new top-level content, matching the
			' InsertionPoint_<type_id> cells written for each folder.
			Result.Append("<tr><td class=""lineBG""></td><td id=""InsertionPoint_0""></td></tr>")
			Result.Append("</table>")
		End If
		rstemp.close()

		' Empty hidden fields cur_info_type, cur_info_id and cur_counter, for client code to fill
		' in.
		Result.Append("<input type=""hidden"" name=""cur_info_type"" ID=""cur_info_type"">" & vbTab & vbTab & vbTab & vbTab & "<input type=""hidden"" name=""cur_info_id"" ID=""cur_info_id"">" & vbTab)
		Result.Append("<input type=""hidden"" name=""cur_counter"" ID=""cur_counter"">")

		' Holds counter − 1, the highest Mitem_ index written. Example: 12 page rows numbered 0–11
		' give 11, and an empty tree gives −1.
		Result.Append("<input type=""hidden"" name=""foldersCount"" ID=""foldersCount"" value=""" & CStr(counter - 1) & """>")
		' displayMode is compared with the string "1" here, which late binding converts. The
		' button label is looked up under the key SetOrder, and the trailing </form> closes the
		' form opened for mode 1.
		If displayMode = "1" Then
			Result.Append("<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">      <tr>        <td align=""center""><br><br><input type=""hidden"" id=""sortAction"" value=""1"" name=""sortAction""><input type=""submit"" class=""BTNborder"" value=""" & CurrContext.Application("rm").getString("SetOrder") & """></td>  </tr></table></form>")
		End If

		Return Result.ToString
	End Function
	''' <summary>
	''' Walks from a folder up toward the root, appending one TREEARR push per level. Example:
	''' info_type 9 has parent type 4, and type 4 is info_type 3 with parent 0; this produces
	''' TREEARR[TREEARR.length]=9; then TREEARR[TREEARR.length]=3;, with the starting folder first
	''' and the root last.
	''' </summary>
	Private Sub makeTreeString(ByVal info_type As Integer)
		Dim rstemp As Object
		Dim sSQL As String
		Dim parent_id As Integer
		sSQL = "select parent_id,info_type from drarario_info_type "
		sSQL = sSQL & " where drarario_info_type.info_type=" & info_type

		rstemp = New TaldaTo.Recordset

		' The value getresult returns for this query is taken as the parent's type_id.
		parent_id = rstemp.getresult(sSQL)
		ITreeString = ITreeString & "TREEARR[TREEARR.length]=" & info_type & ";"
		rstemp.close()
		' A parent_id of 0 is False, so the walk stops at a top-level folder. A non-zero parent is
		' turned into its info_type and passed to the next call.
		If parent_id Then
			sSQL = "select info_type from drarario_info_type where type_id=" & parent_id
			makeTreeString(rstemp.getresult(sSQL))
			rstemp.close()
		End If
		rstemp = Nothing
	End Sub
	''' <summary>
	''' Returns the push statements made by makeTreeString for info_type; they rely on TREEARR being
	''' defined by the page's script.
	''' </summary>
	Function openNodeTo(Optional ByVal info_id As Object = 0, Optional ByVal info_type As Object = 0) As String
		makeTreeString(info_type)
		Return ITreeString
	End Function
	''' <summary>
	''' Renders the row for one page (info_id), numbered so that it continues the index the client
	''' already uses. Unlike GetTreeNode, it writes no sort box.
	''' </summary>
	Function GetSingleNode(ByVal info_id As Integer)
		Dim result As New StringBuilder
		Dim rsInfo As TaldaTo.Recordset
		Dim strSQL As String
		Dim CurrContext As HttpContext = HttpContext.Current
		direction = CStr(CurrContext.Items("GuiDirection"))
		Dim functionSTR, daClick, EditInfo, link_file As String
		' The request's counter string is converted to Integer and raised by one, e.g. "11" gives
		' 12. A missing counter value makes ToString throw, and a non-numeric one fails the
		' conversion.
		counter = CurrContext.Request("counter").ToString()
		counter = counter + 1
		'show FILES
		strSQL = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
		strSQL &= " where drarario_info.site_id=" & CurrContext.Session("site_id") & " and drarario_info.info_id=" & info_id
		strSQL &= " order by drarario_info.sort "
		rsInfo = New TaldaTo.Recordset
		rsInfo.open(strSQL)
		Dim [class] As String
		While Not rsInfo.eof
			If rsInfo("default_page") = 0 Then
				result.Append("<tr id='info_node_" & rsInfo("info_id") & "' name='info_node_" & rsInfo("info_id") & "'>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"" >")
			Else
				result.Append("<tr id='info_node_" & rsInfo("info_id") & "' name='info_node_" & rsInfo("info_id") & "'>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("default_page") & rsInfo("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"">")
			End If
			result.Append(" </td>  <td width=""100%"">")
			link_file = "/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx"
			daClick = "fileClick('" & link_file & "' ," & rsInfo("info_id") & "," & rsInfo("info_type") & "," & counter & ");"""
			functionSTR = "selectPage('" & link_file & "' ," & rsInfo("info_id") & "," & counter & ");  "
			EditInfo = "EditInfoName(" & rsInfo("info_id") & "," & counter & ");"
			result.Append(" <SPAN style=""cursor: hand;"" onDblclick=""" & EditInfo & """  onClick=""" & functionSTR & """ onMousedown=""" & daClick & """ class=""" & [class] & """ ID=""Mitem_" & counter & """ INFOID=""" & rsInfo("info_id") & """ INFOTYPE=""" & rsInfo("info_type") & """ NAME=""Mitem_" & counter & """>" & HtmlText(rsInfo("info_title")) & "</SPAN>")

			'open edit run the updateinfoname() function this writes info title to databse and updates tree node with new name
			result.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur='updateInfoName(" & rsInfo("info_id") & "," & counter & ");' ID='info_title_edit_" & rsInfo("info_id") & "' value='" & HtmlText(rsInfo("info_title")) & "'>")

			result.Append("</td></tr>")
			counter = counter + 1
			rsInfo.movenext()
		End While
		rsInfo.close()
		rsInfo = Nothing
		Return result.ToString
	End Function
	''' <summary>
	''' Renders one page in pieces without tr/td wrappers: the icon image, then a "^", then the
	''' optional sort box, the title span and the hidden edit box, so that the two parts can be
	''' split apart.
	''' </summary>
	Function GetPageNode(ByVal info_id, ByVal displayMode)
		Dim CurrContext As HttpContext = HttpContext.Current
		direction = CStr(CurrContext.Items("GuiDirection"))
		counter = CurrContext.Request("counter").ToString()
		' Same numbering rule as in GetSingleNode: the client's counter value plus one.
		counter = counter + 1
		Dim functionSTR As String
		Dim imgStr As String
		Dim info_type As Object
		Dim sort As Object
		Dim rsInfo As TaldaTo.Recordset
		Dim strSQL As String
		Dim oldFileClick, EditInfo, link_file As String
		Dim [class] As String
		Dim display As String
		Dim result As New StringBuilder
		Dim rstemp As New TaldaTo.Recordset
		Dim rsInfoTypes As New TaldaTo.Recordset


		functionSTR = "onClick='show_item(" & info_type & ");'"

		imgStr = "FolderPlus"
		[class] = "menulinks"

		result = result.Replace("#functionSTR#", functionSTR)
		result = result.Replace("#info_type#", CStr(info_type))
		result = result.Replace("#IMG#", imgStr)
		result = result.Replace("#Xdisplay#", display)
		result = result.Replace("#Xclass#", [class])
		result = result.Replace("#counter#", CStr(counter))
		result = result.Replace("#Xsort", CStr(sort))

		'get the FILES to show under the folders
		'show files
		strSQL = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
		' Filtered by info_id and the session site_id, so at most the rows for that one page are
		' written.
		strSQL &= " where drarario_info.site_id=" & CurrContext.Session("site_id") & " and drarario_info.info_id=" & info_id
		strSQL &= " order by drarario_info.sort "
		rsInfo = New TaldaTo.Recordset
		rsInfo.open(strSQL)

		While Not rsInfo.eof
			If rsInfo("default_page") = 0 Then
				result.Append("<img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"" >")
			Else
				result.Append("<img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("default_page") & rsInfo("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"">")
			End If

			' Separator between the icon markup and the rest of the page markup.
			result.Append("^")
			If displayMode = 1 Then
				result.Append("<input name=""info_id_sort_" & rsInfo("info_id") & """ type=""text"" class=""SmallControlWithBorder"" value=""" & rsInfo("sort") & """ size=""3"">")
			End If
			link_file = "/" & rsInfo("language_id") & "/" & rsInfo("info_type") & "/" & rsInfo("info_id") & ".aspx"
			oldFileClick = "fileClick('" & link_file & "' ," & rsInfo("info_id") & "," & rsInfo("info_type") & "," & counter & ");"""
			functionSTR = "selectPage('" & link_file & "' ," & rsInfo("info_id") & "," & counter & ");  "
			EditInfo = "EditInfoName(" & rsInfo("info_id") & "," & counter & ");"
			result.Append("<SPAN style=""cursor: hand;"" onDblclick=""" & EditInfo & """  onClick=""" & functionSTR & """ onMousedown=""" & oldFileClick & """ class=""" & [class] & """ ID=""Mitem_" & counter & """ INFOID=""" & rsInfo("info_id") & """ INFOTYPE=""" & rsInfo("info_type") & """ NAME=""Mitem_" & counter & """>" & HtmlText(rsInfo("info_title")) & "</SPAN>")

			'open edit run the updateinfoname() function this writes info title to databse and updates tree node with new name
			result.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur='updateInfoName(" & rsInfo("info_id") & "," & counter & ");' ID='info_title_edit_" & rsInfo("info_id") & "' value='" & HtmlText(rsInfo("info_title")) & "'>")

			result.Append("")
			' Advanced per row in the same way as the tree methods, though the id normally matches
			' a single row.
			counter = counter + 1
			rsInfo.movenext()
		End While
		rsInfo.close()
		rsInfo = Nothing

		Return result.ToString
	End Function
	''' <summary>
	''' Encodes with HttpUtility.HtmlEncode and then turns single quotes into &amp;#39;, since
	''' titles are also written into single-quoted value attributes. Convert.ToString turns Nothing
	''' or DBNull into an empty string before encoding.
	''' </summary>
	Private Shared Function HtmlText(ByVal value As Object) As String
		Return HttpUtility.HtmlEncode(Convert.ToString(value)).Replace("'", "&#39;")
	End Function
End Class
End Namespace
