' Renders a site's folder tree as nested HTML tables for an editing page, and builds a JavaScript
' list of a folder's ancestors. GetFolderTree picks the top-level folders from drarario_info_type.
' GetTreeNode then renders each folder's own pages from drarario_info and recurses into its child
' folders, so the output nests depth-first. Instance fields carry state across these calls:
' direction picks the image folder, selected_info_type marks the expanded folder, and counter
' numbers every page row across the whole tree. openNodeTo walks from a folder up to the root
' through makeTreeString, appending to ITreeString.
Option Compare Text
Option Explicit On

Imports System
Imports System.Web
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Security.Principal

Namespace MJIDE

    Public Class FolderTreeView

        ''' <summary>
        ''' The folder whose info_type equals this value is rendered open, with the inline display,
        ''' minus icon and inverted style class.
        ''' </summary>
        Public selected_info_type As Integer
        ''' <summary>
        ''' Running index over every page row rendered by this instance, used in the Mitem_n element
        ''' IDs and passed to the client click handlers. Only page rows advance it, and it is never
        ''' reset here.
        ''' </summary>
        Public counter As Integer = 0
        ''' <summary>
        ''' Image subfolder under app_images. GetFolderTree sets it from
        ''' Context.Items("GuiDirection") before any node is rendered.
        ''' </summary>
        Public direction As String
        ''' <summary>
        ''' Accumulates TREEARR push statements. Nothing here clears it, so repeated calls on one
        ''' instance keep appending.
        ''' </summary>
        Public ITreeString As String

        ''' <summary>
        ''' Reads always return 0 and assignments are discarded.
        ''' </summary>
        Public Property list_id As Integer
            Get
                Return 0
            End Get
            Set(ByVal Value As Integer)
            End Set
        End Property

        ''' <summary>
        ''' Returns the markup for one folder (looked up by type_id): its header row, then a
        ''' collapsible TBODY holding its page rows and, nested after them, the markup of each child
        ''' folder from a recursive call.
        ''' </summary>
        Private Function GetTreeNode(ByVal type_id, ByVal level, ByVal children, ByVal displayMode)
            Dim Context As HttpContext = HttpContext.Current
            Dim bHasChildren As Boolean
            Dim strFunction As String
            Dim strIMG As String
            Dim strClass As String
            Dim strDISPLAY As String
            Dim info_type, info_type_name, sort
            Dim RS, RS2 As TaldaTo.Recordset
            Dim strFileClick, strSelectPage, strEditName, strLink As String
            Dim sb As New System.Text.StringBuilder
            Dim RS0 As TaldaTo.Recordset
            Dim SQL As String

            rs0 = New TaldaTo.Recordset
            rs2 = New TaldaTo.Recordset

            ' If no row matches, info_type, info_type_name and sort stay unset and the header is
            ' rendered with empty values.
            SQL = "select sort,info_type_name,info_type from drarario_info_type where type_id=" & type_id
            rs0.open(SQL, False, False)
            If Not (rs0.eof) Then
                info_type = rs0.item("info_type")
                info_type_name = rs0.item("info_type_name")
                sort = rs0.item("sort")
                rs0.movenext()
            End If
            rs0.close()

            ' Child folders follow the same publish-mode rule as the top level: in mode 3 only
            ' children linked to the session's manager are listed, with quotes in the manager id
            ' doubled.
            If Context.Session("publish_mode") <> 3 Then
                SQL = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type where parent_id=" & type_id & " order by drarario_info_type.sort"
            Else
                SQL = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type "
                SQL = SQL & " inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
                SQL = SQL & " where drarario_info_type_managers.manager_id='" & Replace(CStr(Context.Session("manager_id")), "'", "''") & "' and parent_id=" & type_id & " order by drarario_info_type.sort"
            End If

            ' rs2 stays open while pages are rendered and is only walked and closed at the end.
            ' Each recursion level has its own local rs2.
            rs2.open(SQL, False, False)

            If Not rs2.eof Then
                bHasChildren = True
            Else
                bHasChildren = False
            End If

            strFunction = "onClick='show_item(" & info_type & ");'"
            strIMG = "FolderPlus"

            ' strClass is also reused for the page titles below, so pages inside the selected
            ' folder are styled inverted as well.
            If (selected_info_type = info_type) Then 'is open
                strDISPLAY = " inline"
                strIMG = "FolderMinus"
                strClass = "menulinksinvert"
            Else
                strDISPLAY = " none"
                strClass = "menulinks"
            End If

            ' The header markup uses #...# placeholders that are filled once by the Replace calls
            ' that follow. Markup appended after those calls is built by plain concatenation, so a
            ' new placeholder added there would stay unreplaced.
            sb.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0""><tr>" & _
                      "           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#info_type#"" src=""../app_images/" & direction & "/#IMG#.gif"" #functionSTR# border=""0"">" & _
                      vbTab & vbTab & vbTab & " </td>  <td width=""100%"">")

            If displayMode = 1 Then
                sb.Append(" <input name=""info_type_sort_#type_id#"" type=""text"" class=""SmallControlWithBorder"" value=""#Xsort"" size=""3""> ")
            End If
            sb.Append("<SPAN style=""cursor: hand;"" onDblclick=""EditName(#info_type#,#counter#);"" onMousedown=""menuClick(#info_type#,#counter#);"" class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"">#info_type_name#</SPAN>")
            sb.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur=""updateName(#info_type#,#counter#);"" ID=""info_type_edit_#info_type#"" value=""#info_type_name#"">")
            sb.Append("</td></tr>")
            ' This TBODY wraps both the page table and the child folders, so hiding
            ' item_<info_type> collapses the whole subtree. It is closed by the final Append.
            sb.Append("<TBODY style=""display: #Xdisplay# "" id=""item_#info_type#"" height=""0""><tr> ")
            sb.Append("<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> ")

            sb = sb.Replace("#functionSTR#", strFunction)
            sb = sb.Replace("#info_type#", CStr(info_type))
            sb = sb.Replace("#type_id#", CStr(type_id))
            sb = sb.Replace("#info_type_name#", HttpUtility.HtmlEncode(CStr(info_type_name)))
            sb = sb.Replace("#IMG#", strIMG)
            sb = sb.Replace("#Xdisplay#", strDisplay)
            sb = sb.Replace("#Xclass#", strClass)
            sb = sb.Replace("#counter#", CStr(counter))
            ' The sort placeholder has no closing # and is matched as written.
            sb = sb.Replace("#Xsort", CStr(sort))

            sb.Append("<table id='node_table_" & info_type & "' width=""100%"" cellpadding=""0"" cellspacing=""0"">")

            ' Pages are limited to the session's site and this folder's info_type, ordered by
            ' their sort column.
            SQL = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
            SQL = SQL & " where drarario_info.site_id=" & Context.Session("site_id") & " and drarario_info.info_type=" & info_type
            SQL = SQL & " order by drarario_info.sort "

            RS = New TaldaTo.Recordset
            rs.open(SQL, False, False)
            While Not rs.eof

                ' Picks the icon file from the row's values, e.g. default_page 0 with publish 1
                ' gives infoIcon1.gif, while default_page 1 with publish 0 gives infoIcon10.gif.
                If rs("default_page") = 0 Then
                    sb.Append("<tr id='info_node_" & rs("info_id") & "' name='info_node_" & rs("info_id") & "'>" & _
                    "  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rs("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rs("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rs("language_id") & "/" & rs("info_type") & "/" & rs("info_id") & ".aspx'," & rs("info_id") & "," & counter & ");"" >")
                Else
                    sb.Append("<tr id='info_node_" & rs("info_id") & "' name='info_node_" & rs("info_id") & "'>" & _
                    "  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rs("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rs("default_page") & rs("publish") & ".gif""  border=""0"" onClick=""selectPage('/" & rs("language_id") & "/" & rs("info_type") & "/" & rs("info_id") & ".aspx'," & rs("info_id") & "," & counter & ");"">")
                End If

                sb.Append(" </td>" & _
                "  <td width=""100%"">")
                If displayMode = 1 Then
                    sb.Append("<input name=""info_id_sort_" & rs("info_id") & """ type=""text"" class=""SmallControlWithBorder"" value=""" & rs("sort") & """ size=""3"">")
                End If

                ' Page address built from the row, e.g. language_id 1, info_type 7, info_id 42
                ' gives /1/7/42.aspx.
                strLink = "/" & rs("language_id") & "/" & rs("info_type") & "/" & rs("info_id") & ".aspx"
                strFileClick = "fileClick('" & strLink & "' ," & rs("info_id") & "," & rs("info_type") & "," & counter & ");"""
                strSelectPage = "selectPage('" & strLink & "' ," & rs("info_id") & "," & counter & ");  "
                strEditName = "EditInfoName(" & rs("info_id") & "," & counter & ");"

                sb.Append(" <SPAN style=""cursor: hand;"" onDblclick=""" & strEditName & """  onClick=""" & strSelectPage & """ onMousedown=""" & strFileClick & """ class=""" & strClass & """ ID=""Mitem_" & CStr(counter) & """ INFOID=""" & rs("info_id") & """ INFOTYPE=""" & rs("info_type") & """ NAME=""Mitem_" & counter & """>" & HttpUtility.HtmlEncode(Convert.ToString(rs("info_title"))) & "</SPAN>")
                sb.Append("<input type=""text"" class=""menulinksinvert"" style=""display: none;  border: 1px #006699 dashed;"" contentEditable=""true"" onBlur='updateInfoName(" & rs("info_id") & "," & counter & ");' ID='info_title_edit_" & rs("info_id") & "' value=""" & HttpUtility.HtmlEncode(Convert.ToString(rs("info_title"))) & """>")

                sb.Append("</td></tr>")
                ' Only pages advance the counter, so the folder header rendered before them shares
                ' its counter value with the folder's first page.
                counter = counter + 1
                rs.movenext()
            End While

            rs.close()
            rs = Nothing

            sb.Append("</table></td></tr>")

            sb.Append("<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"">")
            ' Child folders render after this folder's pages, recursively, inside the same TBODY.
            If rs2.eof Then
            Else
                While Not rs2.eof
                    sb.Append(GetTreeNode(rs2.item("type_id"), level + 1, True, displayMode))
                    rs2.movenext()
                End While
            End If
            rs2.close()
            sb.Append("</td></tr></TBODY></table>")
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Returns the full tree markup for the session's site. When displayMode is 1, sort text
        ''' boxes are added to each row and the tree is wrapped in a form that posts the new order
        ''' to folders.aspx.
        ''' </summary>
        Public Function GetFolderTree(ByVal displayMode As Integer) As String
            Dim Context As HttpContext = HttpContext.Current
            Dim strRes, SQL, strDisplay As String
            Dim RS As TaldaTo.Recordset

            direction = CStr(Context.Items("GuiDirection"))
            RS = New TaldaTo.Recordset

            ' Publish mode 3 limits the tree to sections linked to the current manager in
            ' drarario_info_type_managers. Any other mode lists every top-level section of the site.
            If (Context.Session("publish_mode") <> 3) Then
                ' Top-level folders are those with parent_id 0 or null.
                SQL = "select info_type,type_id from drarario_info_type where (parent_id=0 or parent_id is null) and site_id=" & Context.Session("site_id") & "  order by drarario_info_type.sort"
            Else
                SQL = "select drarario_info_type.info_type,type_id from drarario_info_type inner join drarario_info_type_managers on drarario_info_type.info_type=drarario_info_type_managers.info_type "
                SQL = SQL & " where (drarario_info_type_managers.manager_id='" & Replace(CStr(Context.Session("manager_id")), "'", "''") & "' and (parent_id=0 or parent_id is null)) and drarario_info_type.site_id=" & Context.Session("site_id") & "   order by drarario_info_type.sort"
            End If

            RS.open(SQL, False, False)
            If Not rs.eof Then

                If displayMode = 1 Then
                    strRes = "<form action=""folders.aspx"" method=""post"">"
                End If

                strRes = strRes & " <table cellpadding=""0"" cellspacing=""0"" width=""100%"">"
                ' The root image is emitted only while counter is still 0, that is, before this
                ' instance has rendered any page row.
                If (counter = 0) Then
                    strRes = strRes & "<tr height=""0""><td height=""2""></td><td height=""2""><img src=""../app_images/root.gif""></td>    </tr>"
                End If

                strDisplay = "none"

                Do While Not rs.eof
                    strRes = strRes & "<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">"
                    strRes = strRes.Replace("#info_type#", CStr(rs("info_type")))
                    strRes = strRes.Replace("#Xdisplay#", strDisplay)
                    ' Each top-level folder is rendered from level 0. The nested HTML for its
                    ' whole subtree comes back from GetTreeNode.
                    strRes = strRes & GetTreeNode(rs("type_id"), 0, True, displayMode)
                    strRes = strRes & " </td></tr>"
                    rs.movenext()
                Loop
                strRes = strRes & "</table>"
            End If
            rs.close()

            ' These hidden fields are left empty here, to hold the current folder, page and row
            ' index on the page.
            strRes = strRes & "<input type=""hidden"" name=""cur_info_type"" ID=""cur_info_type"">" & _
                    vbTab & vbTab & vbTab & vbTab & "<input type=""hidden"" name=""cur_info_id"" ID=""cur_info_id"">" & vbTab
            strRes = strRes & "<input type=""hidden"" name=""cur_counter"" ID=""cur_counter"">"
            ' Holds the highest row index used, e.g. 5 page rows numbered 0 to 4 give a value of
            ' 4. With no pages it is -1.
            strRes = strRes & "<input type=""hidden"" name=""foldersCount"" ID=""foldersCount"" value=""" & counter - 1 & """>"

            If displayMode = "1" Then
                ' The submit button's label is read from the object stored in Application("rm")
                ' under the key SetOrder. sortAction=1 is posted together with the info_type_sort_
                ' and info_id_sort_ boxes.
                strRes = strRes & "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">      <tr>        <td align=""center""><br><br><input type=""hidden"" id=""sortAction"" value=""1"" name=""sortAction""><input type=""submit"" class=""BTNborder"" value=""" & Context.Application("rm").getString("SetOrder") & """></td>  </tr></table></form>"
            End If

            Return strRes
        End Function

        ''' <summary>
        ''' Appends one TREEARR statement for info_type, then recurses to its parent folder until a
        ''' parent_id of 0 is read. The list therefore runs from the given folder up to its
        ''' top-level ancestor.
        ''' </summary>
        Private Sub makeTreeString(ByVal info_type As Integer)

            Dim strSQL As String
            Dim parent_id As Integer

            strSQL = "select parent_id,info_type from drarario_info_type "
            strSQL = strSQL & " where drarario_info_type.info_type=" & info_type
            Dim RS As Object = New TaldaTo.Recordset

            ' parent_id is the first column of the query, and is taken from getresult.
            parent_id = RS.getresult(strSQL)
            ITreeString = ITreeString & "TREEARR[TREEARR.length]=" & info_type & ";"
            RS.close()
            ' parent_id refers to a type_id, so the parent's info_type is fetched first. For
            ' example, folder 9 with parent type_id 4, whose info_type is 3 and parent_id 0,
            ' yields TREEARR[TREEARR.length]=9;TREEARR[TREEARR.length]=3;.
            If (parent_id <> 0) Then
                strSQL = "select info_type from drarario_info_type where type_id=" & parent_id
                makeTreeString(RS.getresult(strSQL))
                RS.close()
            End If
            RS = Nothing
        End Sub

        ''' <summary>
        ''' Returns ITreeString after the chain for info_type has been appended.
        ''' </summary>
        Public Function openNodeTo(Optional ByVal info_id As Object = 0, Optional ByVal info_type As Object = 0) As String
            makeTreeString(info_type)
            Return ITreeString
        End Function
    End Class
End Namespace
