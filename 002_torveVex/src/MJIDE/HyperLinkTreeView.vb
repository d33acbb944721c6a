' Builds the HTML for a collapsible tree of info types and their info pages for the current
' session's site, and fills two link-option lists. GetFolderTree queries the top-level types and
' calls the recursive GetTreeNode for each one; GetTreeNode walks child types through parent_id
' and lists each type's pages. The two methods share the direction and counter fields. GetTreeNode
' builds image paths from direction, which only GetFolderTree sets, so the tree must be started
' there. counter numbers the page links across the whole tree.
Option Compare Text

Imports System.Web
Imports torveVex.TaldaTo

Namespace MJIDE
Public Class HyperlinkTreeView
    ''' <summary>
    ''' Captured at construction. GetTreeNode reads site_id from this context, while GetFolderTree
    ''' reads HttpContext.Current at call time.
    ''' </summary>
    Private _context As HttpContext
    Public selected_info_type As Integer

    ''' <summary>
    ''' Goes up by one for each page row that GetTreeNode emits. It stays on the instance, so a
    ''' second GetFolderTree call keeps counting and skips the root image.
    ''' </summary>
    Public counter As Integer = 0
    ''' <summary>
    ''' Name of the image subfolder under app_images, taken from the request item GuiDirection.
    ''' </summary>
    Public direction As String

    Public Sub New()
        MyBase.New()
        _context = HttpContext.Current
    End Sub

    '--Uses the recursive GetTreeNode method to build the HTML 
    '--tree.
    Public Function GetFolderTree() As String

        Dim _curr As HttpContext = HttpContext.Current
        ' Must be set before recursion starts, because every node and page image path includes it.
        direction = _curr.Items("GuiDirection")

        Dim recStr As String
        Dim rsObj As New Recordset
        ' Top-level types are those whose parent_id is 0 or null, listed in sort order.
        recStr = "select info_type,type_id from drarario_info_type where (parent_id=0 or parent_id is null) and site_id=" & _curr.Session("site_id") & " order by sort"
        rsObj.open(recStr, False, False)
        Dim treeStr As String

        ' With no top-level rows treeStr is never assigned, so Nothing is returned.
        If Not rsObj.eof Then
            treeStr &= " <table cellpadding=""0"" cellspacing=""0"" width=""100%"">"
            If counter = 0 Then
                treeStr &= "<tr height=""0""><td height=""2""></td><td height=""2""><img src=""../app_images/root.gif""></td>    </tr>"
            End If
            Dim display As String = "none"

            While Not rsObj.eof

                treeStr &= "<tr height=""0""> <td height=""2"" width=""10""></td><td height=""2"">" & vbCrLf
                treeStr = treeStr.Replace("#info_type#", rsObj("info_type"))
                treeStr = treeStr.Replace("#Xdisplay#", display)
                ' Each root type starts the recursion at level 0.
                treeStr &= GetTreeNode(rsObj("type_id"), 0, True)
                treeStr += " </td></tr>" & vbCrLf
                rsObj.movenext()
            End While
            treeStr &= "</table>"
        End If
        rsObj.close()
        Return treeStr
    End Function

    '--recursive function GetTreeNode used to generate node images, prepare the HTML 
    '--between the nodes and call the next GetTreeNode in case the selected node already has children
    Private Function GetTreeNode(ByVal type_id, ByVal level, ByVal children)

        Dim hasChildren As Boolean
        Dim FunctionStr As String
        Dim info_type, info_type_name
        Dim ImageName As String
        Dim sort
        Dim display As String
        Dim Xclass As String

        Dim rsObj As New Recordset
        Dim rsChildren As New Recordset
        Dim recStr As String

        Dim treeStr As String


        '--Obtain Node information
        recStr = "select sort,info_type_name,info_type from drarario_info_type where type_id=" & type_id
        rsObj.open(recStr, False, False)
        If Not rsObj.eof Then
            info_type = rsObj("info_type")
            info_type_name = rsObj("info_type_name")
            sort = rsObj("sort")
            rsObj.movenext()
        End If
        rsObj.close()
        'Check if node has children nodes
        recStr = "select drarario_info_type.info_type,parent_id, type_id, info_type_name from drarario_info_type where parent_id=" & type_id
        ' This recordset stays open while the page query runs and is iterated only after the pages
        ' are emitted, so children appear below their parent's pages.
        rsChildren.open(recStr, False, False)
        hasChildren = IIf(Not rsChildren.eof, True, False)

        ' The expand image calls show_item with info_type, which matches the TBODY id
        ' item_<info_type> built below.
        FunctionStr = "onClick='show_item(" & info_type & ");'"

        ImageName = "FolderPlus"
        ' Every node starts collapsed and shows the FolderPlus image.
        display = " none"
        Xclass = "menulinks"

        'Draw the Cell that contains the node and the link text



        treeStr = "<table width=""100%"" cellpadding=""0"" cellspacing=""0""><tr>" _
            & "           <td width=""10"" class=""lineBG"" colspan=""2""><img id=""EXPbtn_#info_type#"" src=""../app_images/" & direction & _
           "/#IMG#.gif"" #functionSTR# border=""0"">" & _
           "			 </td>  <td width=""100%"">"

        treeStr &= "<SPAN style=""cursor: hand;"" class=""#Xclass#"" ID=""Fitem_#counter#"" NAME=""Fitem_#counter#"">#info_type_name#</SPAN>"
        treeStr &= "</td></tr>"

        treeStr &= "<TBODY style=""display: #Xdisplay# "" id=""item_#info_type#"" height=""0""><tr> "
        treeStr &= "<td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2""> "

        treeStr = treeStr.Replace("#functionSTR#", FunctionStr)
        treeStr = treeStr.Replace("#info_type#", info_type)
        treeStr = treeStr.Replace("#info_type_name#", HttpUtility.HtmlEncode(Convert.ToString(info_type_name)))
        treeStr = treeStr.Replace("#IMG#", ImageName)
        treeStr = treeStr.Replace("#Xdisplay#", display)
        treeStr = treeStr.Replace("#Xclass#", Xclass)
        ' The header takes counter before this node's pages are counted. For example, with counter
        ' at 3 the header is Fitem_3 and the first page is Mitem_3.
        treeStr = treeStr.Replace("#counter#", counter)


        treeStr += "<table width=""100%"" cellpadding=""0"" cellspacing=""0"">"

        recStr = "select default_page, drarario_info.sort , drarario_info.language_id, drarario_info.info_type,info_title,info_id, publish from drarario_info "
        recStr &= " where drarario_info.site_id=" & _context.Session("site_id")
        recStr &= " and drarario_info.info_type=" & info_type
        recStr &= " order by drarario_info.sort "
        Dim rsInfo As New Recordset
        rsInfo.open(recStr, False, False)
        While Not rsInfo.eof

            ' The icon name joins default_page and publish. With default_page 0 and publish 1 the
            ' name is infoIcon1.gif; with default_page 1 and publish 0 it is infoIcon10.gif.
            If rsInfo("default_page") = 0 Then
                treeStr &= "<tr>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("publish") & ".gif""  border=""0"">"
            Else
                treeStr &= "<tr>  <td width=""10"" class=""lineBG"" colspan=""2""><img id=""INFObtn_" & rsInfo("info_id") & """ src=""../app_images/" & direction & "/infoIcon" & rsInfo("default_page") & rsInfo("publish") & ".gif""  border=""0"">"
            End If
            treeStr &= " </td>  <td width=""100%"">"
            ' Clicking a page passes its path /<info_type>/<language_id>/<info_id>.aspx, its
            ' info_id and the current counter to insert_the_link. The title is HTML-encoded.
            treeStr &= " <SPAN style=""cursor: hand;"" onClick=""insert_the_link('/" & rsInfo("info_type") & "/" & rsInfo("language_id") & "/" & rsInfo("info_id") & ".aspx'," & rsInfo("info_id") & "," & counter & ");"" class=""" & Xclass & """ ID=""Mitem_" & counter & """ INFOID=""" & rsInfo("info_id") & """ NAME=""Mitem_" & counter & """>" & HttpUtility.HtmlEncode(Convert.ToString(rsInfo("info_title"))) & "</SPAN>"
            treeStr &= "</td></tr>"
            counter = counter + 1
            rsInfo.movenext()
        End While
        rsInfo.close()
        rsInfo = Nothing
        treeStr &= "</table></td></tr>"

        treeStr &= "<tr  height=""0""><td class=""lineBG""></td><td height=""0"" class=""lineBG"" colspan=""2"">"
        ' Child subtrees go inside the parent's TBODY, so collapsing a parent hides all of its
        ' descendants.
        If Not rsChildren.eof Then
            While Not rsChildren.eof
                treeStr &= GetTreeNode(rsChildren("type_id"), level + 1, True)
                rsChildren.movenext()
            End While
        End If
        rsChildren.close()
        treeStr &= "</td></tr></TBODY></table>"


        Return treeStr
    End Function

#Region "   load select options"

    ''' <summary>
    ''' BindObj is late-bound and must expose an Items collection of ListItems. The last array entry
    ''' adds an item built from Nothing. If a non-empty prefix matches no value, FindByValue returns
    ''' Nothing and setting Selected throws.
    ''' </summary>
    Public Sub prefixList(ByRef BindObj As Object, Optional ByVal prefix As String = "")

        Dim Text() As Object = {"http://", "https://", "ftp://", "mailto:", "phoneto:", Nothing}

        Dim ind As Integer
        Dim itemSingle As System.Web.UI.WebControls.ListItem

        ' UBound counts every entry, including the final Nothing, so six items are added.
        For ind = 0 To UBound(Text)
            itemSingle = New System.Web.UI.WebControls.ListItem()
            itemSingle.Value = Text(ind)
            itemSingle.Text = Text(ind)
            BindObj.Items.Add(itemSingle)
        Next

        If prefix <> "" Then BindObj.Items.FindByValue(prefix).Selected = True


    End Sub

    ''' <summary>
    ''' Works like prefixList but with link targets. A non-empty Otarget must match one of the
    ''' values.
    ''' </summary>
    Public Sub targetList(ByRef BindObj As Object, Optional ByVal Otarget As String = "")
        Dim Text() As Object = {"_self", "_blank", "_parent", Nothing}

        Dim ind As Integer
        Dim itemSingle As System.Web.UI.WebControls.ListItem

        For ind = 0 To UBound(Text)
            itemSingle = New System.Web.UI.WebControls.ListItem()
            itemSingle.Value = Text(ind)
            itemSingle.Text = Text(ind)
            BindObj.Items.Add(itemSingle)
        Next

        If Otarget <> "" Then BindObj.Items.FindByValue(Otarget).Selected = True
    End Sub


#End Region

End Class
End Namespace
