Option Compare Text

Imports System.Web
Imports system.security.cryptography
Imports torveVex.MJsecurity

Namespace MelvoLio
Public Class FileManager

  ''' <summary>
  ''' Looks up the upload row by upload_id and, if none matches, adds a new one, so the same call
  ''' inserts a new record or overwrites the fields of an existing one before saving with update.
  ''' </summary>
  Public Function newFile(ByVal fileOBJ As Mfile)
    Dim strSQL = "select * from drarario_upload_manager where upload_id=" & fileOBJ.upload_id
    Dim oRs As New TaldaTo.Recordset
    oRs.open(strSQL, False, False)
    If oRs.eof Then
      oRs.addnew()
    End If
    oRs("file_name") = fileOBJ.file_name
    oRs("file_title") = fileOBJ.file_title
    oRs("date_entered") = fileOBJ.date_entered
    oRs("password") = fileOBJ.password
    oRs("folder_id") = fileOBJ.folder_id
    oRs.update("")
    oRs.close()
  End Function

  ''' <summary>
  ''' Returns the HTML for one folder and, through recursion, all of its descendants; counter is
  ''' passed ByRef so one running number is shared by the whole tree and every folder link gets its
  ''' own id.
  ''' </summary>
  Private Function getNode(ByVal folder_id, ByVal level, ByVal children, ByRef counter)
    Dim ChildNode As String
    Dim hasChildren As Boolean
    Dim root As Boolean
    Dim oRS_NODE As New TaldaTo.Recordset
    ' GetFolderTree passes 0 at first, so numbering starts at 1: the first folder becomes folder1
    ' and the counter moves on to 2.
    if counter = 0 then
      counter = 1
    end if
    '---------------------------------------------------------------
    'get top location
    '---------------------------------------------------------------
    Dim strSQL As String = "select folder_name,folder_id from drarario_upload_folders where folder_id=" & folder_id
    oRS_NODE.open(strSQL, False, False)
    ' If no folder matches, ChildNode stays empty and folder_id keeps the value passed in.
    If Not oRS_NODE.eof Then
      folder_id = oRS_NODE("folder_id")
      ChildNode = oRS_NODE("folder_name")
    End If
    oRS_NODE.close()
    oRS_NODE = Nothing
    '---------------------------------------------------------------------------
    'Determine if expansion is required
    '---------------------------------------------------------------------------
    strSQL = "select * from drarario_upload_folders where parent_id=" & folder_id
    Dim oRS_EXP_FOLDER As New TaldaTo.Recordset
    oRS_EXP_FOLDER.open(strSQL, False, False)

    ' A single row whose parent_id is this folder is enough to show the expandable icon.
    If Not oRS_EXP_FOLDER.eof Then
      hasChildren = True
    Else
      hasChildren = False
    End If
    Dim ClickCode As String
    ClickCode = "onClick='show_item(" & folder_id & ");'"
    Dim gif As String
    If hasChildren = True Then
      gif = "FolderPlus"
    ElseIf root = True Then
      gif = "FolderPlus"
    Else
      ' Folders without children lose the icon's click handler and show the FolderNone image
      ' instead.
      ClickCode = ""
      gif = "FolderNone"
    End If

    '-------------------------------------------------------------------------------
    Dim str As String
    str = "<table width=""100%"" cellpadding=""0"" cellspacing=""0"">  <tr> "
    str = str & " <td width=""15"" class=""lineBG"" align=""left""><img style=""cursor: hand"" id=""EXPbtn_" & folder_id & """ src=""../app_images/" & gif & ".gif"" " & ClickCode & " border=""0""></td>"

    ' The counter is read before it is incremented, so numbering runs depth-first in pre-order: a
    ' folder A with children B and C gives A=1, B=2, C=3.
    str = str & "<td align=""left"" width=""100%""> <a style=""cursor: hand""  class=""menulinks"" id=""folder" & counter & """ onClick=""folder_select(" & counter & "," & folder_id & ");"">" & HttpUtility.HtmlEncode(ChildNode) & "</a>"
    counter = counter + 1
    str = str & " </td>        </tr>"
      '-------------------------------------------------------------------------------------
    str = str & "<tr valign=""top"" id=""item_" & folder_id & """ style=""display: none"" height=""0""> "
    str = str & " <td colspan=""2"" valign=""top"">"
    str = str & "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
    str = str & "              <tr align=""left"">" & " "
    str = str & " <td width=""15"" class=""lineBG""><img src=""../app_images/new_layout/clean_pixel.gif"" width=""15"" height=""1""></td>"
    str = str & " <td>"
    ' Each child is rendered by a recursive call one level deeper; recursion stops only at folders
    ' that have no child rows.
    Do While Not oRS_EXP_FOLDER.eof
      str = str & getNode(oRS_EXP_FOLDER("folder_id"), level + 1, True, counter)
      oRS_EXP_FOLDER.movenext()
    Loop
    oRS_EXP_FOLDER.close()
    oRS_EXP_FOLDER = Nothing
    str = str & "</td>"
    str = str & "              </tr>"
    str = str & "            </table>"
    str = str & " </td>"
    str = str & "        </tr>"
    str = str & "      </table>"
    getNode = str
  End Function


  ''' <summary>
  ''' Builds the whole folder tree for the session's site_id from top-level folders (parent_id 0 or
  ''' null) sorted by name, then wraps each one's getNode output in a table row.
  ''' </summary>
  Function GetFolderTree() As String
    Dim context As HttpContext = HttpContext.Current

    Dim counter As Integer
    Dim strSQL As String
    Dim oRS As TaldaTo.Recordset

    Dim strTREE As String
    strTREE = "<table cellpadding=""0"" cellspacing=""0"" width=""100%"">"
    ' The root image calls folder_select(0,0), so 0 is the id used for selecting the root.
    strTREE = strTREE & "<tr>" & " <td width=""15""><img src=""../app_images/new_layout/clean_pixel.gif"" width=""15"" height=""1""></td>" & "            <td><img style=""cursor: hand"" src=""../app_images/new_layout/imageBank/root.gif"" border=""0"" onClick=""folder_select(0,0);""></td></tr>"
    strSQL = "select * from drarario_upload_folders where (parent_id=0 or parent_id is null) and site_id=" & context.Session("site_id") & " order by folder_name"
    oRS = New TaldaTo.Recordset
    oRS.open(strSQL, False, False)
    counter = 0
    Do Until oRS.eof
      strTREE = strTREE & "<tr> <td height=""2"" width=""15""></td>" & "<td height=""2"" valign=""top""> "
      strTREE = strTREE & Me.getNode(oRS("folder_id"), 0, True, counter)
      strTREE = strTREE & "</td>"
      strTREE = strTREE & "</tr>"
      oRS.movenext()
    Loop
    oRS.close()
    oRS = Nothing

    strTREE = strTREE & "</table>"
    ' After the loop the counter is one more than the number of folders rendered (three folders
    ' give 4), or stays 0 when the site has no top-level folders.
    strTREE = strTREE & "<input TYPE=""hidden"" NAME=""counter"" VALUE=""" & counter & """>"
    GetFolderTree = strTREE
  End Function
End Class
End Namespace
