Option Compare Text
Imports torveVex.TaldaTo
Namespace MJfileManager
Public Class fileManager
    ' Purpose: Create New Folder
    Public Function newFolder(ByVal parent_id As Integer, ByVal folder_name As String, ByVal site_id As Integer)
        Dim rs As Recordset
        Dim Newfolder_id
        ' Set the folder autcount
        Dim SQLSTR = "select  folder_id, folder_name, parent_id,site_id from drarario_upload_folders where folder_id=0"
        ' The where clause folder_id=0 only gives addnew a column layout; the new row's folder_id
        ' is read back through returnValue after update(True).
        rs = New Recordset
        rs.PrimaryKey = "folder_id"
        rs.open(SQLSTR, True)
        rs.addnew()
        ' The identity folder_id is not set here, because it comes from the update and is what
        ' newFolder returns to the caller.
        rs("folder_name") = folder_name
        rs("parent_id") = parent_id
        rs("site_id") = site_id
        rs.returnValue = "folder_id"
        rs.update(True)
        Newfolder_id = rs.returnValue()
        rs.close()
        rs = Nothing
        Return Newfolder_id
    End Function
    ' Purpose: Move Folder
    Public Function moveFolder(ByVal folder_id, ByVal parent_id)
        Dim rs As Recordset
        ' CLng throws on a folder_id that cannot be converted, so a bad id fails before any query
        ' runs.
        Dim SQLSTR = "select  * from drarario_upload_folders where folder_id=" & CLng(folder_id)
        rs = New Recordset
        rs.open(SQLSTR, True)
        ' When no folder matches the id, nothing is written and no error is raised.
        If Not rs.eof Then
            rs("parent_id") = parent_id
            rs.update()
        End If
        rs.close()
        rs = Nothing
    End Function
    ' Purpose: Snap Folder
    Public Function snaper(ByVal folder_id)
        Dim rs As Recordset
        Dim SQLSTR = "select parent_id from drarario_upload_folders where folder_id=" & CLng(folder_id)
        Dim parent_id
        rs = New Recordset
        rs.open(SQLSTR)
        ' When no folder matches, parent_id stays Nothing and is returned as is, so callers get an
        ' empty value instead of an error.
        If Not rs.eof Then
            parent_id = rs("parent_id")
        End If
        rs.close()
        rs = Nothing
        Return parent_id
    End Function
End Class
Public Class TreeView
    ''' <summary>
    ''' Id of the folder drawn expanded and highlighted; GetTreeNode compares each node with it.
    ''' </summary>
    Public selected_folder_id As Integer
    ''' <summary>
    ''' Incremented once per rendered node and never reset, so a reused instance keeps numbering
    ''' from where it stopped; its final value is emitted as foldersCount.
    ''' </summary>
    Public counter As Integer = 0
    ''' <summary>
    ''' Subfolder of app_images that the expand icons are loaded from, read by GetFolderTree before
    ''' any node is built.
    ''' </summary>
    Public direction As String

    ' Purpose: Private Function to Generate the diagram
    Private Function GetTreeNode(ByVal folder_id, ByVal level, ByVal children)
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim output As String
        Dim folder_name
        Dim children_exist As Boolean
        Dim children_status As String
        Dim sqlstr As String
        Dim foldersR As New Recordset, foldersR2 As New Recordset
        counter += 1
        ' The name comes from this lookup; folder_id is then taken from the row, so the id used
        ' below is the stored one when a row exists.
        sqlstr = "select * from drarario_upload_folders where folder_id=" & CLng(folder_id)
        foldersR.open(sqlstr)
        If Not foldersR.eof Then
            folder_id = foldersR("folder_id")
            folder_name = foldersR("folder_name")
        End If
        foldersR.close()
        ' Looks up direct children. An empty result picks the FolderNone icon, and any row picks
        ' FolderPlus.
        sqlstr = "select * from drarario_upload_folders where parent_id=" & CLng(folder_id)
        foldersR2.open(sqlstr)
        If Not foldersR2.eof Then
            children_exist = True
            children_status = "FolderPlus"
        Else
            children_exist = False
            children_status = "FolderNone"
        End If
        Dim functionSTR As String = "onClick='show_item(" & folder_id & ");'"
        Dim display, SELclass As String
        ' Only the selected folder starts open: for it the body is displayed inline, the icon
        ' becomes FolderMinus even when it has no children, and the inverted link class is used.
        If selected_folder_id = folder_id Then
            display = " inline"
            children_status = "FolderMinus"
            SELclass = "menulinksinvert"
        Else
            display = " none"
            SELclass = "menulinks"
        End If
        ' Placeholders in this template are filled by the Replace calls below; #counter# gives
        ' each span a unique id for folder_select.
        output = "<table width=""100%"" cellpadding=""0"" cellspacing=""0""><tr>" & _
        "           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#folder_id#"" src=""../app_images/" & direction & "/#IMG#.gif"" #functionSTR# border=""0"">" & _
        "			 </td>  <td width=""100%"">" & _
        "<SPAN style=""cursor: hand;""  class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"" onClick=""folder_select('#counter#','#folder_id#');"">#folder_name#</SPAN>" & _
        "</td></tr>" & _
        "<TBODY style=""display: #Xdisplay# "" id=""item_#folder_id#"" height=""0""><tr> " & _
        "<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> "
        output = output.Replace("#functionSTR#", functionSTR)
        output = output.Replace("#folder_id#", folder_id)
        ' Appending an empty string turns a null name into an empty one before HTML encoding.
        output = output.Replace("#folder_name#", HttpUtility.HtmlEncode(CStr(folder_name & "")))
        output = output.Replace("#IMG#", children_status)
        output = output.Replace("#Xdisplay#", display)
        output = output.Replace("#Xclass#", SELclass)
        output = output.Replace("#counter#", counter)
        output &= "</td></tr>"
        output &= "<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"">"
        ' Children are rendered recursively inside this node's TBODY, so showing or hiding item_id
        ' shows or hides the whole subtree.
        If Not foldersR2.eof Then
            Do While Not foldersR2.eof
                output &= GetTreeNode(foldersR2("folder_id"), (level + 1), True)
                foldersR2.movenext()
            Loop
        End If
        foldersR2.close()
        output &= "</td></tr></TBODY></table>"
        Return output
    End Function
    ' Purpose: Public Function to Generate the diagram
    Public Function GetFolderTree() As String
        Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim sqlstr As String
        Dim folderR As New Recordset
        direction = context.Items("GuiDirection")
        ' Top-level folders have parent_id 0 or null and belong to the session's site; they are
        ' drawn in folder_name order.
        sqlstr = "select folder_id,parent_id from drarario_upload_folders where (parent_id=0 or parent_id is null) and site_id=" & context.Session("site_id") & " order by folder_name"
        folderR.open(sqlstr)
        If Not folderR.eof Then
            GetFolderTree &= " <table cellpadding=""0"" cellspacing=""0"" width=""100%"">"
            Dim display As String = "none"
            GetFolderTree &= "<tr height=""0""><td height=""2""></td><td height=""2""><img src=""../app_images/root.gif""></td>    </tr>"
            Do While Not folderR.eof
                GetFolderTree &= "<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">"
                GetFolderTree = GetFolderTree.Replace("#folder_id#", folderR("folder_id"))
                GetFolderTree = GetFolderTree.Replace("#Xdisplay#", display)
                ' Each root starts the recursion, which walks the rest of the tree, and counter
                ' grows with every node drawn.
                GetFolderTree &= GetTreeNode(folderR("folder_id"), 0, True)
                GetFolderTree &= " </td></tr>"
                folderR.movenext()
            Loop
            GetFolderTree &= "</table>"
        End If
        folderR.close()
        ' These hidden fields give client script a place to hold the current folder and counter,
        ' plus the total node count.
        GetFolderTree &= "<input type=""hidden"" name=""cur_folder_id"" ID=""cur_folder_id"">				"
        GetFolderTree &= "<input type=""hidden"" name=""cur_counter"" ID=""cur_counter"">"
        'set site in draw mode or defult view
        GetFolderTree &= "<input type=""hidden"" name=""foldersCount"" ID=""foldersCount"" value=""" & counter & """>"
        ' Option Compare Text makes this comparison case-insensitive. Mode "1" adds a submit
        ' button and closes the form.
        If context.Session("displayMode") = "1" Then
            GetFolderTree &= "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">" & _
                 "      <tr>        <td align=""center""><br><br><input type=""submit"" class=""BTNborder"" value=""Click to Set order""></td>  </tr>" & _
                 "</table></form>"
        End If
    End Function
End Class
End Namespace
