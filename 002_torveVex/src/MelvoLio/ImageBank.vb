' Renders a folder hierarchy from the drarario_materials_folders table as nested HTML tables, and
' updates or deletes folder rows. GetFolderTree sets direction, queries the top-level folders and
' hands each one to getNode, which recurses into child folders. Both share a ByRef counter that
' numbers folder links in render order, and its final value goes into a hidden field. direction
' must be set before getNode runs, because getNode builds its image paths from it.
Option Compare Text
Option Strict Off
Option Explicit On 

Imports System.Text
Imports System.Web
Imports torveVex.TaldaTo

Namespace MelvoLio
    Public Class ImageBank

        Public direction As String

        Private Function getNode(ByVal folder_id, ByVal level, ByVal children, ByRef counter)
            Dim folder_name As String
            Dim hasChild As Boolean
            Dim hasParentPermision
            Dim hasChildPermision
            Dim buf As Recordset
            Dim img As String
            Dim strLink As String
            Dim sb As New StringBuilder
            Dim sql As String


            ' The caller starts the counter at 0, so the first folder gets id folder1. For a root
            ' A with children B and C, the ids are folder1, folder2 and folder3, and the counter
            ' ends at 4.
            If counter = 0 Then
                counter = 1
            End If

            ' This re-reads the row to get its name. If no row matches, folder_name stays unset
            ' and the link text is empty.
            sql = "select folder_name,folder_id from drarario_materials_folders where folder_id=" & folder_id
            buf = New Recordset
            buf.open(sql, False, False)
            If Not buf.eof Then
                folder_id = buf.item("folder_id")
                folder_name = buf.item("folder_name")
            End If
            buf.close()
            buf = Nothing

            ' This recordset stays open while the row markup is built. The same rows decide the
            ' expand image and are then walked for the recursive children.
            sql = "select * from drarario_materials_folders where parent_id=" & folder_id
            buf = New Recordset
            buf.open(sql, False, False)
            If Not buf.eof Then
                hasChild = True
            Else
                hasChild = False
            End If

            ' The click handler passes folder_id, which matches the id item_<folder_id> given to
            ' the hidden child row below.
            strLink = "onClick='show_item(" & folder_id & ");'"
            If hasChild Then
                img = "FolderPlus"
            Else
                If hasChildPermision Then
                    img = "FolderPlus"
                Else
                    strLink = ""
                    img = "FolderNone"
                End If
            End If

            sb.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0"">  <tr> ")
            sb.Append(" <td width=""15"" class=""lineBG""><img style=""cursor: hand"" id=""EXPbtn_" & folder_id & """ src=""../../app_images/" & direction & "/" & img & ".gif"" " & strLink & " border=""0""></td>")
            sb.Append("<td width=""100%""> <a style=""cursor: hand""  class=""menulinks"" id=""folder" & counter & """ onClick=""folder_select(" & counter & "," & folder_id & ");"">" & HttpUtility.HtmlEncode(folder_name) & "</a>")
            ' The counter is incremented before the children are rendered, so a parent always gets
            ' a lower number than its descendants.
            counter = counter + 1
            ' Child folders are rendered into this row, which starts with display none.
            sb.Append(" </td>        </tr><tr valign=""top"" id=""item_" & folder_id & """ style=""display: none"" height=""0""> ")

            sb.Append(" <td colspan=""2"" valign=""top""><table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">              <tr> ")
            sb.Append(" <td width=""15"" class=""lineBG""><img src=""../../app_images/new_layout/clean_pixel.gif"" width=""15"" height=""1""></td>")
            sb.Append(" <td>")
            ' Each child is rendered with the same counter, so its numbering continues across
            ' sibling subtrees. Children are read in whatever order the query returns them.
            While Not buf.eof
                sb.Append(getNode(buf.item("folder_id"), level + 1, True, counter))
                buf.movenext()
            End While
            buf.close()
            buf = Nothing

            sb.Append("</td>              </tr>            </table> </td>        </tr>      </table>")
            getNode = sb.ToString
        End Function

        Public Function GetFolderTree() As String
            Dim sb As New StringBuilder
            Dim Context As HttpContext = HttpContext.Current
            Dim counter As Integer
            Dim folderBuff As Recordset
            Dim sql As String

            ' Later getNode calls read this field when they build image paths.
            direction = Context.Items("GuiDirection")
            sb.Append("<table cellpadding=""0"" cellspacing=""0"" width=""100%"" " & Context.Items("DIR") & "><tr> <td width=""15""><img src=""../../app_images/new_layout/clean_pixel.gif"" width=""15"" height=""1""></td>" & _
                      "            <td><img style=""cursor: hand"" src=""../../app_images/root.gif"" border=""0"" onClick=""folder_select(0,0);""></td></tr>")
            ' Top-level folders are those with parent_id 0 or null, limited to the session's site
            ' and sorted by name.
            sql = "select * from drarario_materials_folders where (parent_id=0 or parent_id is null) and site_id=" & Context.Session("site_id") & " order by folder_name"
            folderBuff = New Recordset
            folderBuff.open(sql, False, False)

            counter = 0
            While Not folderBuff.eof
                sb.Append("<tr> <td height=""2"" width=""15""></td><td height=""2"" valign=""top""> ")
                sb.Append(getNode(folderBuff.item("folder_id"), 0, True, counter))
                sb.Append("</td></tr>")
                folderBuff.movenext()
            End While
            folderBuff.close()
            folderBuff = Nothing

            ' If there are no top-level folders, the counter stays 0 and the hidden field holds 0.
            sb.Append("</table><input TYPE=""hidden"" NAME=""counter"" VALUE=""" & counter & """>")

            GetFolderTree = sb.ToString
        End Function

        Public Function deleteFolder(ByVal folder_id As Integer)
            Dim rs As New Recordset
            Dim sql
            ' This statement removes only the row with this id. Rows whose parent_id refers to it
            ' are left as they are.
            sql = "delete from drarario_materials_folders where folder_id=" & folder_id
            rs.execute(sql)
            rs.close()
            rs = Nothing
        End Function

        Public Function MoveFolder(ByVal folder_id, ByVal parent_id)
            Dim rs As New Recordset
            Dim sql
            ' CInt converts both arguments before the statement is sent, so a non-numeric value
            ' raises an exception instead of running the update.
            sql = "update drarario_materials_folders set parent_id=" & CInt(parent_id) & " where folder_id=" & CInt(folder_id)
            rs.execute(sql)
            rs.close()
            rs = Nothing
        End Function

    End Class
End Namespace
