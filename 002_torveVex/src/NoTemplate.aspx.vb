' Edits the settings of one drarario_info page record that belongs to the current session's site.
' Page_Load rebuilds the publish list first. When the request carries validate=1, it then calls
' InfoUpdate to write the posted values before the record is read, so the record it reloads
' already holds the saved state. The record id comes from the info_id request value or, if that is
' empty, from Context.Items, and the loaded record fills the folder, template and language lists
' through MJapp, the flag checkboxes and the five image previews. extractID pulls a numeric page
' id out of a page_details value. Option Compare Text makes the string tests here
' case-insensitive.
Option Compare Text
Imports torveVex.MJPageData
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Settings editor for one drarario_info page record. Each load can save the posted values first, then
''' reloads the record into the controls.
''' </summary>
Public Class NoTemplate
    Inherits iChangePage
    'info info_type	publish	action	language	image	image	image	image	image	asp_template	default_page	main_page	menu_view	news_item	main_page_list_item
    Public info As drarario_info
    Public action As Object, Jscript As String
    ''' <summary>
    ''' Set on each load from the posted LanguageList value; on a request with no such form field
    ''' CInt(Nothing) gives 0.
    ''' </summary>
    Public language_id As Integer
    Protected WithEvents info_type As System.Web.UI.WebControls.DropDownList
    Protected WithEvents publish As System.Web.UI.WebControls.DropDownList
    Protected WithEvents asp_template As System.Web.UI.WebControls.DropDownList
    Protected WithEvents default_page As System.Web.UI.WebControls.CheckBox
    Protected WithEvents main_page As System.Web.UI.WebControls.CheckBox
    Protected WithEvents menu_view As System.Web.UI.WebControls.CheckBox
    Protected WithEvents main_page_list_item As System.Web.UI.WebControls.CheckBox
    Protected WithEvents news_item As System.Web.UI.WebControls.CheckBox
    Protected WithEvents LanguageList As System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' The five previews match columns image1 to image5: Page_Load hides any whose column is empty,
    ''' and InfoUpdate saves the posted image fields with the same names.
    ''' </summary>
    Protected WithEvents Simage1 As torveVex.pageControls.ImageControlPreview
    Protected WithEvents Simage2 As torveVex.pageControls.ImageControlPreview
    Protected WithEvents Simage3 As torveVex.pageControls.ImageControlPreview
    Protected WithEvents Simage4 As torveVex.pageControls.ImageControlPreview
    Protected WithEvents Simage5 As torveVex.pageControls.ImageControlPreview
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        ' Keeps only the part of the raw URL after its last slash, query included; a raw URL such
        ' as /a/b/page.aspx?x=1 becomes page.aspx?x=1.
        Context.RewritePath(System.IO.Path.GetFileName(Request.RawUrl))
        language_id = CInt(Request.Form.Item("LanguageList")) ' Current language to change  

        ' publish list 
        publish.Items.Clear()
        ' The Yes/No list is rebuilt on every load with values 1 and 0, the stored form of
        ' publish, so the later FindByValue on the record's publish value can match one of them.
        Dim listItem As New ListItem()
        listItem.Text = "Yes"
        listItem.Value = "1"
        publish.Items.Add(listItem)
        listItem = New ListItem()
        listItem.Text = "No"
        listItem.Value = "0"
        publish.Items.Add(listItem)
        ' Saving runs before the reload below so the controls show the values just written; the
        ' checkbox states InfoUpdate reads are the posted ones, because ASP.NET loads post data
        ' before the Load event. The string id is converted to the Integer parameter.
        If Request.Item("validate") = "1" Then InfoUpdate(Request.Item("info_id"))
        Dim updateID As String
        ' A query or form info_id takes precedence; otherwise the id placed in Context.Items is
        ' used.
        If Request.Item("info_id") <> "" Then
            updateID = Request.Item("info_id")
        Else
            updateID = Context.Items.Item("info_id")
        End If
        ' An empty or zero id loads nothing, so the lists and previews are left unfilled and info
        ' stays Nothing.
        If updateID <> "" AndAlso CDbl(updateID) <> 0 Then
            info = New drarario_info(CInt(updateID))
            Dim app As New torveVex.MJIDE.MJapp
            With app
                .FolderList(info_type, info.Item("info_type"), info.Item("language_id"))
                .TPLList(asp_template, info.Item("asp_template"))
                .LanguageList(LanguageList, info.Item("language_id"))


                ' Flags are only switched on here, never off; a stored value other than 1 leaves
                ' the box as it already was.
                If info.Item("default_page") = 1 Then default_page.Checked = True
                If info.Item("main_page") = 1 Then main_page.Checked = True
                If info.Item("menu_view") = 1 Then menu_view.Checked = True
                If info.Item("news_item") = 1 Then news_item.Checked = True
                If info.Item("main_page_list_item") = 1 Then main_page_list_item.Checked = True
                publish.Items.FindByValue(info("publish")).Selected = True

                '''''''''''''''''Page Images'''''''''''''''''
                '''''''''image 1
                If info.Item("image1").ToString = "" Then
                    Simage1.Visible = False
                Else
                    ' An empty image name hides its preview; the preview adds images_folder.
                    Simage1.src = info.Item("image1")
                End If
                '''''''''image 2
                If info.Item("image2").ToString = "" Then
                    Simage2.Visible = False
                Else
                    Simage2.src = info.Item("image2")
                End If
                '''''''''image 3
                If info.Item("image3").ToString = "" Then
                    Simage3.Visible = False
                Else
                    Simage3.src = info.Item("image3")
                End If
                '''''''''image 4
                If info.Item("image4").ToString = "" Then
                    Simage4.Visible = False
                Else
                    Simage4.src = info.Item("image4")
                End If
                '''''''''image 5
                If info.Item("image5").ToString = "" Then
                    Simage5.Visible = False
                Else
                    Simage5.src = info.Item("image5")
                End If
                '''''''''Page Images'''''''''''''''''

            End With
        End If
        ' DataBind runs last so binding expressions in the markup see info and language_id as set
        ' above.
        Me.DataBind()
    End Sub


    ''' <summary>
    ''' Returns the page id from the page_details request value. With
    ''' "page.aspx?info_id=42&amp;x=1", the text after "info_id=" (8 characters, hence position + 8)
    ''' is cut at "&amp;" to give 42. When no info_id is present, or it parses to 0, the last "/"
    ''' segment minus ".aspx" is used instead, so "/site/17.aspx" gives 17. InStr returns 0 when
    ''' nothing is found, which If treats as False.
    ''' </summary>
    Function extractID()
        Dim page_details, position
        Dim pageid As Integer

        page_details = Request.Item("page_details")
        position = InStr(1, page_details, "info_id=", CompareMethod.Text)
        If position Then
            page_details = Mid(page_details, position + 8)
            position = InStr(1, page_details, "&", CompareMethod.Text)
            If position Then
                page_details = Mid(page_details, 1, position - 1)
            End If
            pageid = CInt(Trim(page_details))
        End If
        If pageid = 0 Then
            Dim segments, lastSegment As Object
            segments = Split(page_details, "/")
            lastSegment = segments(UBound(segments))
            pageid = CInt(Replace(lastSegment, ".aspx", ""))
        End If

        Return pageid
    End Function
    ''' <summary>
    ''' Writes the posted values to the row matching the session's site and the given
    ''' id. If no row matches, nothing is written. An omitted id becomes 0.
    ''' </summary>
    Function InfoUpdate(Optional ByVal info_id As Integer = Nothing)
        Dim sqli As String
        ' The row must carry the session's site_id as well as info_id, so an id belonging to
        ' another site matches nothing.
        sqli = "select info_link,info_type,sort,page_password,page_keywords,form_id,asp_template, info_title,main_page,menu_view,default_page,news_item,main_page_list_item from drarario_info where site_id=" & Session.Item("site_id") & "  and info_id=" & info_id
        Dim req As New torveVex.TaldaTo.Recordset
        req.open(sqli, True)
        ' eof is True when no row matched, and then the method only closes the recordset.
        If req.eof = False Then
            req.Item("info_title") = Request.Form.Item("info_title")
            Dim main_page_val, menu_view_val, default_page_val, news_item_val, main_page_list_item_val As Object
            ' Checkbox states are stored as 1 or 0, the same values Page_Load tests when it ticks
            ' the boxes.
            If main_page.Checked = True Then
                main_page_val = 1
            Else
                main_page_val = 0
            End If
            req.Item("main_page") = main_page_val

            If menu_view.Checked = True Then
                menu_view_val = 1
            Else
                menu_view_val = 0
            End If
            req.Item("menu_view") = menu_view_val

            If default_page.Checked = True Then
                default_page_val = 1
            Else
                default_page_val = 0
            End If
            req.Item("default_page") = default_page_val

            If news_item.Checked = True Then
                news_item_val = 1
            Else
                news_item_val = 0
            End If
            req.Item("news_item") = news_item_val

            If main_page_list_item.Checked = True Then
                main_page_list_item_val = 1
            Else
                main_page_list_item_val = 0
            End If
            req.Item("main_page_list_item") = main_page_list_item_val

            req.Item("language_id") = Request.Form.Item("languageList")
            req.Item("asp_template") = Request.Form.Item("asp_template")
            req.Item("info_type") = Request.Form.Item("info_type")
            ' sort is overwritten only when the posted value is numeric, so a blank or text entry
            ' keeps the stored sort.
            If IsDBNull(Request.Form.Item("sort")) = False And IsNumeric(Request.Form.Item("sort")) = True Then req.Item("sort") = Request.Form.Item("sort")
            req.Item("info_link") = Request.Form.Item("info_link")
            ' The form fields password and keywords feed the columns page_password and
            ' page_keywords; the other fields share their column's name.
            req.Item("page_password") = Request.Form.Item("password")
            req.Item("page_keywords") = Request.Form.Item("keywords")
            req.Item("publish") = Request.Form.Item("publish")

            req.Item("image1") = Request.Form.Item("image1")
            req.Item("image2") = Request.Form.Item("image2")
            req.Item("image3") = Request.Form.Item("image3")
            req.Item("image4") = Request.Form.Item("image4")
            req.Item("image5") = Request.Form.Item("image5")

            req.update()
            ' Once the row is saved, the generator's cache for this info_id is cleared.
            Call New MJgenerator.proccessor().ClearCache(info_id)
        End If
        ' Reached whether or not a row matched, so the recordset is closed either way.
        req.close()
        req = Nothing
    End Function

End Class
