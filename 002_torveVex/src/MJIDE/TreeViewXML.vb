' Builds the HTML for a folder tree of info types and their pages, reading rows through Recordset
' and taking site, manager, publish mode and text direction from the current HTTP request.
' GetFolderTree queries the top-level folders of the session's site and appends one GetTreeNode
' call per folder. Each GetTreeNode call emits a folder header row, then a table of that folder's
' pages with click, select and edit handlers. The shared counter field numbers page items across
' all those calls and feeds the hidden foldersCount field, so one fresh instance should render one
' tree. openNodeTo walks a folder's parent chain into ITreeString, a JavaScript string that pushes
' each info_type onto TREEARR.
Option Compare Text
Option Strict Off
Option Explicit On 
Imports torveVex.TaldaTo
Imports System.Web

Namespace MJIDE
Public Class TreeViewXML
	''' <summary>
	''' A folder whose info_type equals this value is drawn expanded, with the minus icon and the
	''' menulinksinvert class, and its pages take that class too; it defaults to 0.
	''' </summary>
	Public selected_info_type As Integer
	''' <summary>
	''' Running index of page items over every GetTreeNode call on this instance, used in the Mitem_
	''' ids; only the constructor sets it to 0, so GetFolderTree's root image and foldersCount
	''' assume a fresh instance.
	''' </summary>
	Public counter As Integer
	''' <summary>
	''' Image subfolder name, reread from the request's GuiDirection item at the start of each
	''' GetTreeNode and GetFolderTree call.
	''' </summary>
	Public direction As String
	''' <summary>
	''' Filled by makeTreeString; nothing clears it, so successive openNodeTo calls keep appending.
	''' </summary>
	Public ITreeString As String
	Public Sub New()
		Counter = 0
	End Sub
	Public Property list_id() As Integer
		Get
		End Get
		Set(ByVal Value As Integer)
		End Set
	End Property
	''' <summary>
	''' Renders the folder with this type_id as an HTML table: a header row with icon and editable
	''' name, then a TBODY holding a table of the folder's pages. Child folders are only queried;
	''' the cell with id InsertionPoint_&lt;type_id&gt; is left empty.
	''' </summary>
	Public Function GetTreeNode(ByVal type_id, ByVal level, ByVal children, ByVal displayMode ) As Object
		Dim context As HttpContext
		context = HttpContext.Current
		direction = context.Items("GuiDirection") 'setting text direction
		Dim imgStr As String
		Dim StartFolder As Boolean
		
		Dim functionSTR As String
		
		Dim info_type
		Dim info_type_name
		Dim rsFolders As Recordset
		Dim strSQL As String
		
		Dim strXXFolder As String
		Dim XXsortClass As String
		Dim XsortField
		
		Dim sb As New System.Text.StringBuilder
		Dim rsFolder As New Recordset
		rsFolders = New Recordset
		
		
		' CLng makes a non-numeric type_id throw before any query runs; only the first row is
		' read, and with no row, info_type and the name stay empty, so the tokens below are filled
		' with empty text.
		strSQL = "select sort,info_type_name,info_type from drarario_info_type where type_id=" & CLng(type_id)
		rsFolder.open(strSQL,false,false)
			
		
		
		If not rsFolder.eof Then
				info_type = rsFolder("info_type")
				info_type_name = rsFolder("info_type_name")
				XsortField=rsFolder("sort")
				rsFolder.movenext()
		End If
		rsFolder.close()
		
		
		If context.Session("publish_mode") <> 3 Then
			' Children are matched on parent_id equal to this folder's type_id; in publish mode 3
			' they are further limited to rows linked to the session's manager_id, quoted with
			' embedded quotes doubled.
			strSQL = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type where parent_id=" & CLng(type_id) & " order by drarario_info_type.sort"
		Else
			strSQL = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type "
			strSQL &= " inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
			strSQL &= " where drarario_info_type_managers.manager_id='" & Replace(CStr(context.Session("manager_id")), "'", "''") &"' and parent_id=" & CLng(type_id) & " order by drarario_info_type.sort"
		End if
		
		
		rsFolders.open(strSQL,false,false)
		
		
		
		' startFolder only records whether any child folder row exists.
		If not rsFolders.eof() Then
			startFolder = true
		Else
			startFolder = false
		End If
		
		
		imgStr = "FolderPlus"
		
		functionSTR = "onClick='show_item(" & info_type & ");'"
		
		' The selected folder gets TBODY display inline and the FolderMinus icon; every other
		' folder starts collapsed with FolderPlus.
		If selected_info_type = info_type Then
			strXXFolder = " inline"
			imgStr = "FolderMinus"
			XXsortClass = "menulinksinvert"
		Else
			strXXFolder = " none"
			XXsortClass = "menulinks"
		End If
		
		' The header markup uses #token# placeholders that the Replace calls below fill; those
		' calls only see text appended so far, so everything appended after them is built by
		' direct concatenation.
		sb.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0"" id=""info_type_node_#info_type#""><tr>" & _
					"           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#info_type#"" src=""../app_images/" & direction & "/#IMG#.gif"" #functionSTR# border=""0"">" & _
					"			 </td>" & _
					"  <td width=""100%"">")
					
		' In sort mode a small text box named info_type_sort_<type_id> is prefilled with the
		' folder's sort value, so a posted form carries the new folder order.
		If displayMode = 1 Then

			sb.Append(" <input name=""info_type_sort_#type_id#"" type=""text"" class=""SmallControlWithBorder"" value=""#Xsort"" size=""3""> ")
		End If
		sb.Append("<SPAN style=""cursor: hand;"" onDblclick=""EditName(#info_type#,#counter#);"" onMousedown=""menuClick(#info_type#,#counter#);"" class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"">#info_type_name#</SPAN>")
		sb.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur=""updateName(#info_type#,#counter#);"" ID=""info_type_edit_#info_type#"" value=""#info_type_name#"">")
		sb.Append("</td></tr>")
		sb.Append("<TBODY style=""display: #Xdisplay# "" id=""item_#info_type#"" height=""0""><tr> ")
		sb.Append("<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> ")
		
		
		sb = sb.Replace("#functionSTR#",functionSTR)
		sb = sb.Replace("#info_type#",CStr(info_type))
		sb = sb.Replace("#type_id#",CStr(type_id))
		' Only the name is HTML-encoded; ids, classes and the icon name are inserted as they are.
		sb = sb.Replace("#info_type_name#",HttpUtility.HtmlEncode(CStr(info_type_name)))
		sb = sb.Replace("#IMG#",imgStr)
		sb = sb.Replace("#Xdisplay#", strXXFolder)
		sb = sb.Replace("#Xclass#",XXsortClass)
		sb = sb.Replace("#counter#",CStr(counter))
		' The template writes this token without a closing #, so it is matched exactly as written.
		sb = sb.Replace("#Xsort",CStr(XsortField))
		
		
		sb.Append("<table id='node_table_" & info_type & "' width=""100%"" cellpadding=""0"" cellspacing=""0"">")
		
		
		' Pages are filtered on the session's site_id and this folder's info_type, in sort order.
		strSQL = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
		strSQL &= " where drarario_info.site_id=" & context.Session("site_id") & " and drarario_info.info_type=" & info_type
		strSQL &= " order by drarario_info.sort "
		
		
		Dim rsFiles As New Recordset
		Dim ClickTXT As String
		Dim SelectTXT As String
		Dim EditTXT As String
		Dim infoPath As String
		rsFiles.open(strSQL,false,false)
		While not rsFiles.eof
			
			' The icon name joins default_page and publish: default_page 0 gives
			' infoIcon<publish>.gif, while default_page 1 with publish 0 gives infoIcon10.gif.
			if rsFiles("default_page") = 0 Then
				
				
				sb.Append("<tr id='info_node_" & rsFiles("info_id") & "' name='info_node_" & rsFiles("info_id") &  "'> " & _
						" <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsFiles("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsFiles("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsFiles("language_id") & "/" & rsFiles("info_type") & "/" & rsFiles("info_id") & ".aspx'," & rsFiles("info_id") & "," & counter & ");"" >")
				
			Else
				
				sb.Append("<tr id='info_node_" & rsFiles("info_id") & "' name='info_node_" & rsFiles("info_id") &  "'> " & _
						" <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsFiles("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsFiles("default_page") & rsFiles("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rsFiles("language_id") & "/" & rsFiles("info_type") & "/" & rsFiles("info_id") & ".aspx'," & rsFiles("info_id") & "," & counter & ");"">")
			End if
			
			sb.Append(" </td>" & _
				"  <td width=""100%"">" )
			
			
			If displayMode = 1 Then

				sb.Append("<input name=""info_id_sort_" & rsFiles("info_id") & """ type=""text"" class=""SmallControlWithBorder"" value=""" & rsFiles("sort") & """ size=""3"">")
			End if
			
			
			' Page URL as /language_id/info_type/info_id.aspx, e.g. 2, 7 and 15 give /2/7/15.aspx;
			' the select and click handlers both receive it.
			infoPath = "/" & rsFiles("language_id") & "/" & rsFiles("info_type") & "/" & rsFiles("info_id") & ".aspx"
			
			ClickTXT = "fileClick('" & infoPath & "' ," & rsFiles("info_id") & "," & rsFiles("info_type") & "," & counter & ");"""
			
			SelectTXT = "selectPage('" & infoPath & "' ," & rsFiles("info_id") & "," & counter & ");  "
			
			EditTXT = "EditInfoName(" & rsFiles("info_id") & "," & counter & ");"
			
			' Pages reuse the folder's class, so pages of the selected folder also show inverted;
			' the title is HTML-encoded in both the span and the hidden edit box.
			sb.Append(" <SPAN style=""cursor: hand;"" onDblclick=""" & EditTXT & """  onClick=""" & SelectTXT & """ onMousedown=""" & ClickTXT & """ class=""" & XXsortClass & """ ID=""Mitem_" & counter & """ INFOID=""" & rsFiles("info_id") & """ INFOTYPE=""" & rsFiles("info_type") & """ NAME=""Mitem_" & counter & """>" & HttpUtility.HtmlEncode("" & rsFiles("info_title")) & "</SPAN>")

			sb.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur='updateInfoName(" & rsFiles("info_id") & "," & counter & ");' ID='info_title_edit_" & rsFiles("info_id") & "' value=""" & HttpUtility.HtmlEncode("" & rsFiles("info_title")) & """>")

			sb.Append("</td></tr>")
			' The counter advances once per page, not per folder, so Mitem_ indices run from 0
			' upward across every page in the tree.
			counter = counter + 1
			rsFiles.movenext()
			
		end while
		rsFiles.close()
		rsFiles = Nothing
		
		
		sb.Append("</table></td></tr>")
		
		sb.Append("<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"" >")
		
		rsFolders.close()
		
		' Closes the TBODY and the outer table opened in the header markup.
		sb.Append("</td></tr><tr ><td class=""lineBG""></td><td id=""InsertionPoint_" & type_id & """ colspan=""2""></td></tr></TBODY></table>")
		Return sb.ToString
		
		
	End Function

	''' <summary>
	''' Lists the top-level folders (parent_id 0 or null) of the session's site and renders each
	''' through GetTreeNode, then appends hidden fields for the client's current type, id and
	''' counter. With displayMode 1, a form posting to folders.aspx is opened before the tree, and a
	''' submit button captioned by getString("SetOrder") on the application's "rm" object is
	''' appended with the closing form tag.
	''' </summary>
	Function GetFolderTree( displayMode As Integer) As String
		
		'If 1 in sort mode
		Dim context As HttpContext
        context = HttpContext.Current
        direction = context.Items("GuiDirection") 'setting text direction
		Dim strSQL As String
		Dim sb As New System.Text.StringBuilder
		Dim rsFolders As New Recordset

		'-start querey for tree
		If context.Session("publish_mode") <> 3 Then
			strSQL = "select info_type,type_id from drarario_info_type where (parent_id=0 or parent_id is null) and site_id=" & context.Session("site_id") & "  order by drarario_info_type.sort"
		Else
			strSQL = "select drarario_info_type.info_type,type_id from drarario_info_type inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
		    strSQL &= " where (drarario_info_type_managers.manager_id='" & Replace(CStr(context.Session("manager_id")), "'", "''") & "' and (parent_id=0 or parent_id is null)) and drarario_info_type.site_id=" & context.Session("site_id") & "   order by drarario_info_type.sort"
		End if


		rsFolders.open(strSQL,false,false)

		If not rsFolders.eof Then
			
            If displayMode = 1 Then
                sb.Append("<form action=""folders.aspx"" method=""post"">")
            End If
			
            sb.Append(" <table cellpadding=""0"" cellspacing=""0"" width=""100%"">")
            ' The root image is drawn only while no page has yet been counted on this instance.
            If counter = 0 Then
                sb.Append("<tr height=""0""><td height=""2""></td><td height=""2""><img src=""../app_images/root.gif""></td>    </tr>")
            End If
            Dim strXXFolder As String

			strXXFolder = "none"
			
            While not rsFolders.eof
				sb.Append("<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">")
				sb.Replace("#info_type#",CStr(rsFolders("info_type")))
				sb.Replace ("#Xdisplay#", strXXFolder)
				sb.Append (getTreeNode(rsFolders("type_id"),0,True, displayMode))
				sb.Append(" </td></tr>")
				rsFolders.movenext()
            End while
            sb.Append("<tr><td class=""lineBG""></td><td id=""InsertionPoint_0""></td></tr>")

            sb.Append("</table>")
        End if

		rsFolders.close()
        

        sb.Append("<input type=""hidden"" name=""cur_info_type"" ID=""cur_info_type"">" & _
				"				<input type=""hidden"" name=""cur_info_id"" ID=""cur_info_id"">" & _
				"	")
		sb.Append("<input type=""hidden"" name=""cur_counter"" ID=""cur_counter"">")
		' Holds the last page index: 5 pages leave counter at 5, giving 4; no pages give -1.
		sb.Append("<input type=""hidden"" name=""foldersCount"" ID=""foldersCount"" value=""" & counter -1 & """>")

        If (displayMode = "1") Then
            sb.Append("" & _
						"<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">" & _
						"      <tr>" & _
						"        <td align=""center""><br><br><input type=""hidden"" id=""sortAction"" value=""1"" name=""sortAction""><input type=""submit"" class=""BTNborder"" value=""" & context.Application("rm").getString("SetOrder") & """></td>" & _
						"  </tr></table></form>")

        End If
        Return sb.ToString
    End Function

	''' <summary>
	''' Appends a TREEARR push for info_type, takes getresult's value as the parent's type_id, and
	''' if it is nonzero looks up that parent's info_type and recurses; pushes run from the node up,
	''' e.g. node 9 under folder 4 under the root gives 9 then 4.
	''' </summary>
	Private Sub makeTreeString(ByVal info_type As Integer)
		Dim sSQL As String
		Dim nParent As Integer
		Dim t_rec
		sSQL = "select parent_id,info_type from drarario_info_type "
		sSQL = sSQL & " where drarario_info_type.info_type=" & info_type
		t_rec = New Recordset
		nParent = t_rec.getresult(sSQL)
		ITreeString = ITreeString & "TREEARR[TREEARR.length]=" & info_type & ";"
		t_rec.close()

		If nParent <> 0 Then
			sSQL = "select info_type from drarario_info_type where type_id=" & nParent
			makeTreeString(t_rec.getresult(sSQL))
			t_rec.close()
		End If

		t_rec = Nothing
	End Sub

	''' <summary>
	''' Returns ITreeString after appending the chain for info_type; text from earlier calls on the
	''' same instance stays in front of it.
	''' </summary>
	Public Function openNodeTo ( Optional info_id as Object=0, Optional info_type as Object =0) as String

		makeTreeString(info_type)
		Return ITreeString

	End Function
End Class

End Namespace
