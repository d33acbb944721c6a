' Serves a page-properties form that both creates and edits a page record in drarario_info, doing
' nearly all of its work inside Render rather than in event handlers. Render resolves the page id
' from the query string or from page_details through extractID. When validate=1 it first saves the
' posted form through InfoUpdate, which inserts or updates the row, rewrites the page's meta rows
' and returns the id, and only then refills the form from the stored record. The image and text
' rows are built from the column names of drarario_info, so an added ImageN or TextN column
' produces a form row with no code change, and the imageN names used here match those InfoUpdate
' reads back. Option Compare Text makes the string comparisons below case-insensitive.
Option Compare Text
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml.Xsl
Imports torveVex.TaldaTo
Imports torveVex.MJIDE
Imports torveVex.MJPageData
Imports torveVex.pageControls


Public Class properties
    Inherits torveVex.iChangePage

    Protected WithEvents info_type As System.Web.UI.WebControls.DropDownList
    Protected WithEvents publish As System.Web.UI.WebControls.DropDownList
    Protected WithEvents LanguageList As System.Web.UI.WebControls.DropDownList
    Protected WithEvents asp_template As System.Web.UI.WebControls.DropDownList
    Protected WithEvents default_page As System.Web.UI.WebControls.CheckBox
    Protected WithEvents main_page As System.Web.UI.WebControls.CheckBox
    Protected WithEvents menu_view As System.Web.UI.WebControls.CheckBox
    Protected WithEvents main_page_list_item As System.Web.UI.WebControls.CheckBox
    Protected WithEvents news_item As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Mscript As System.Web.UI.WebControls.Label
    Protected WithEvents metaTags As System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Record wrapper indexed by column name, used to fill the controls; Render creates it even for
    ''' id 0.
    ''' </summary>
    Protected info As drarario_info
    Protected action As String
    Protected imagePH As PlaceHolder
    Protected textPH As PlaceHolder
    ''' <summary>
    ''' Resolved in Render; 0 stands for a page that has not been saved yet.
    ''' </summary>
    Protected info_id As Integer
    Protected GetData As InfoItem
    ''' <summary>
    ''' Set before the DataBind call at the end of Render, so binding expressions evaluated there
    ''' see it.
    ''' </summary>
    Public Jscript As String
    Public language_id As Integer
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

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        language_id = CInt(Request.Form("LanguageList"))
        If Request("controlname") <> "" Then
            ' JsString escapes the name, so it cannot close the single-quoted argument it is
            ' placed in.
            Jscript = "PopField('" & JsString(Request("controlname")) & "');"
        End If
        ' Clear list first
        publish.Items.Clear()
        ' Add "Yes" and "No" values (Boolean)
        Dim ListItem As New ListItem()
        ListItem.Text = "Yes"
        ListItem.Value = "1"
        publish.Items.Add(ListItem)
        ListItem = New ListItem()
        ListItem.Text = "No"
        ListItem.Value = "0"
        publish.Items.Add(ListItem)

        'This If statement allows for this screen to be used in two different manners.
        'First, when a new page is created, the info_id is passed along in the querystring. ex:
        '..../properties.aspx?info_id=98&...............
        'Secondly this screen is used when a page is being edited and the ID is in in the page_details variable 
        'ex: ........./properties.aspx?page_link=EN/About/Aboutus.aspx&page_details=info_id=30&....... 

        If Not IsDBNull(Request("info_id")) And Not Request("info_id") = "" Then
            info_id = CInt(Request("info_id"))
        Else
            ' A missing info_id parameter is Nothing, which VB treats as equal to "", so the edit
            ' case falls through to extractID.
            info_id = extractID()
        End If
        If IsDBNull(info_id) Then info_id = 0
        If Request("validate") = "1" Then
            ' Saving happens before loading, so the form shows what was just stored. For a new
            ' page, InfoUpdate returns the generated id, and the rest of Render then treats the
            ' page as existing.
            info_id = InfoUpdate(info_id)
            Call New MJgenerator.proccessor().ClearCache(info_id)
        End If
        If info_id <> 0 Then
            GetData = New InfoItem()
            GetData.GetInfoItem(info_id, 0, 0, 0)
            GetData.Bind(Me.Page)
        End If
        info = New drarario_info(info_id)
        Dim rs As New Recordset, sql As String
        Dim de As DictionaryEntry
        Dim image As HtmlInputText
        Dim img_btn As HtmlInputButton
        Dim j As Integer
        Dim ImageCtrl As ImageControlPreview
        Dim app As MJapp = New MJapp()
        Dim Row1 As TableRow
        Dim CellArg1 As TableCell
        Dim CellArg11 As TableCell
        Dim TextCtrl As TextControl

        '##########START FILLING THE IMAGE FORM #################

        If Not IsDBNull(info_id) And Not info_id = 0 And Not info("publish") Is Nothing Then
            ' Existing page: each list is preselected from the stored record, and each flag stored
            ' as 1 ticks its check box.
            app.FolderList(info_type, info("info_type"), info("language_id"))
            app.TPLList(asp_template, info("asp_template"))
            app.LanguageList(LanguageList, info("language_id"))
            If info("default_page") = 1 Then
                default_page.Checked = True
            End If
            If info("main_page") = 1 Then
                main_page.Checked = True
            End If
            If info("menu_view") = 1 Then
                menu_view.Checked = True
            End If
            If info("news_item") = 1 Then
                news_item.Checked = True
            End If
            If info("main_page_list_item") = 1 Then
                main_page_list_item.Checked = True
            End If
            ' The stored publish value "1" or "0" matches the Yes and No item values added above.
            publish.Items.FindByValue(info("publish")).Selected = True
        Else
            If Not Request("info_type") = "" Then
                j = CInt(Request("info_type"))
                app.FolderList(info_type, j, info("language_id"))
                ' New page created inside a folder: the language and template defaults come from
                ' that folder's drarario_info_type row for the current site.
                sql = "select * from drarario_info_type where info_type=" & j & " and site_id=" & Session("site_id")
                rs.open(sql, False, False)
                If Not rs.eof Then
                    app.LanguageList(LanguageList, rs("language_id"))
                End If
                app.TPLList(asp_template, rs("asp_template").ToString())
                rs.close()
            Else
                ' Neither an id nor a folder is given, so the lists are filled with 0 as the
                ' selection.
                app.FolderList(info_type, 0, 0)
                app.TPLList(asp_template, 0)
                app.LanguageList(LanguageList, 0)
            End If
        End If
        sql = "select top 1 * from drarario_info"
        ' One row is fetched only so that its column names can be walked; its values are not used.
        rs.open(sql, False, True)
        Dim i As Integer = 1
        'Here we do the creation of the multipul image boxes.
        For Each de In rs.data(0)
            ' Any column whose name contains "Image" gets a row. i counts these columns, so the
            ' third one becomes image3, the same name InfoUpdate reads from the form.
            If InStr(1, de.Key.ToString(), "Image", CompareMethod.Text) > 0 Then
                image = New HtmlInputText
                image.ID = "image" & i
                image.Name = "image" & i
                image.Attributes.Add("class", "textbox")
                image.Size = 40
                img_btn = New HtmlInputButton
                img_btn.Value = "::"
                ' The button passes the id of its own text box, so the image chosen from the bank
                ' lands in the matching field.
                img_btn.Attributes.Add("onclick", "getFromImageBank('image" & i & "');")
                img_btn.Attributes.Add("class", "BTNborder")
                'Create a new image preview control.
                ImageCtrl = New ImageControlPreview
                ' The preview is hidden for a new page or an empty stored path. Otherwise the
                ' preview and the text box both get the stored path.
                If IsDBNull(info_id) Or info_id = 0 Or IsDBNull(info("image" & i)) Then
                    ImageCtrl.Visible = False
                Else
                    If info("image" & i).ToString() = "" Then
                        ImageCtrl.Visible = False
                    Else
                        ImageCtrl.src = info("image" & i)
                        image.Value = info("image" & i)
                    End If
                End If
                ImageCtrl.ID = "Simage" & i
                ImageCtrl.width = 30
                ImageCtrl.height = 30
                Row1 = New TableRow
                CellArg1 = New TableCell
                CellArg1.Text = "Image" & i
                CellArg1.Attributes.Add("class", "headrow")
                Row1.Cells.Add(CellArg1)
                CellArg11 = New TableCell()
                CellArg11.Controls.Add(image)
                CellArg11.Controls.Add(img_btn)
                CellArg11.Attributes.Add("class", "datarow")
                Row1.Cells.Add(CellArg11)
                CellArg11 = New TableCell()
                CellArg11.Attributes.Add("class", "datarow")
                CellArg11.Controls.Add(ImageCtrl)
                CellArg11.ColumnSpan = 2
                Row1.Cells.Add(CellArg11)
                imagePH.Controls.Add(Row1)
                i += 1
            End If
        Next
        '##########END IMAGE FORM #################
        '##########START TEXT FORM ################
        If Not info_id = 0 Then
            i = 1
            For Each de In rs.data(0)
                If 1 = InStr(1, de.Key.ToString(), "Text", CompareMethod.Text) Then
                    TextCtrl = New TextControl
                    TextCtrl.ID = "test" & i
                    TextCtrl.info_id = info("info_id")
                    TextCtrl.ControlName = "text" & i
                    If Not IsDBNull(info("text" & i)) Then
                        TextCtrl.text = info("text" & i)
                    End If
                    Row1 = New TableRow()
                    CellArg1 = New TableCell()
                    CellArg1.Text = "Text" & i
                    CellArg1.Attributes.Add("class", "headrow")
                    Row1.Cells.Add(CellArg1)
                    CellArg11 = New TableCell()
                    CellArg11.Controls.Add(TextCtrl)
                    CellArg11.Attributes.Add("class", "datarow")
                    CellArg11.ColumnSpan = 3
                    Row1.Cells.Add(CellArg11)
                    textPH.Controls.Add(Row1)
                    i += 1
                End If
            Next
        End If
        '##########END TEXT FORM   ################
        Dim db As Object, metasql As String
        ' The left join lists every meta name with this page's value, or a null value.
        metasql = "select drarario_meta.meta_name,drarario_meta.meta_id,meta_value from drarario_meta LEFT JOIN drarario_info_meta on drarario_meta.meta_id=drarario_info_meta.meta_id and drarario_info_meta.info_id=" & info_id
        db = New Recordset()
        db.open(metasql)
        ' The repeater is bound only when at least one meta name exists.
        If Not db.eof Then
            metaTags.DataSource = db.data
            metaTags.DataBind()
        End If
        db.close()


        If Request("pop") = "true" Then
            Mscript.Text = Mscript.Text & "<script language=javaScript>setFrameHeight(document.all('actionArrow'));</script>"
        End If


        ' DataBind runs before the base Render so bindings reflect every value set above. Because
        ' the dynamic rows exist only while rendering, posted values reach InfoUpdate through
        ' Request.Form rather than through control state.
        DataBind()
        MyBase.Render(writer)
    End Sub
    Private Function JsString(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        Dim c As Char
        For Each c In value
            If Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c OrElse c = "."c OrElse c = "$"c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Example: page_details "info_id=30&amp;x=1" gives 30. If "info_id=" is absent or its value is
    ''' 0, the last path segment without ".aspx" is used, so "EN/About/98.aspx" gives 98. Text that
    ''' is not a number fails the implicit conversion to Integer.
    ''' </summary>
    Function extractID()
        Dim i As Integer = 0
        Dim action = Request("page_details")
        Dim position = InStr(1, action, "info_id=", vbTextCompare)
        If (position > 0) Then
            ' Adding 8 skips the eight characters of "info_id=".
            action = Mid(action, (position + 8))
            position = InStr(1, action, "&", vbTextCompare)
            If (position > 0) Then
                action = Mid(action, 1, (position - 1))
            End If
            i = Trim(action)
        End If
        If (i = 0) Then
            Dim segments = Split(action, "/")
            Dim strlast = segments(UBound(segments))
            i = Replace(strlast, ".aspx", "")
        End If
        Return i
    End Function

    ''' <summary>
    ''' The posted text is converted to DateTime when passed in, then written as day/month/year and
    ''' read back in that same order on return, which keeps the day and drops the time.
    ''' </summary>
    Public Function ChangeDate(ByVal MyDate As DateTime) As Date
        ' The same culture is used for formatting and parsing, so the round trip agrees whatever
        ' the server's culture is. For example, a value at 14:30 comes back at midnight of the
        ' same day.
        Dim cultureInf As New System.Globalization.CultureInfo("he-IL")
        Dim dateform As String = "dd/MM/yyyy"
        Return Date.ParseExact(MyDate.ToString(dateform, cultureInf), dateform, cultureInf)
    End Function
    ''' <summary>
    ''' Opens the row for this site and id, or adds one if none exists, copies the posted fields
    ''' into it, writes it, rebuilds the meta rows and returns the id. The default of 0 always
    ''' produces a new row.
    ''' </summary>
    Function InfoUpdate(Optional ByVal info_id As Integer = 0) As Integer
        Dim new_id As Boolean
        Dim d_page, m_page, m_view, news, sql, m_page_item
        Dim db As Recordset, de As DictionaryEntry, j As Integer
        'add a new page and generate ID in info_id column, bring down the ID
        sql = "select info_id, info_link,info_type,sort,page_password,page_keywords,asp_template, info_title,main_page,menu_view,default_page,news_item,main_page_list_item from drarario_info where site_id=" & Session("site_id") & " and  info_id=" & info_id
        Dim rs As New TaldaTo.Recordset()
        rs.open(sql, True, False)
        ' The query also filters on site_id, so an id from another site finds no row and a new
        ' record is added instead.
        If rs.eof Then
            rs.addnew()
            new_id = True
        End If
        rs("info_title") = Request.Form("info_title")
        ' The date is written only when a non-empty value is posted, so an empty field leaves the
        ' stored date unchanged.
        If Not IsDBNull(Request.Form("info_date")) And Not Request.Form("info_date") = "" Then
            rs("info_date") = ChangeDate(Request.Form("info_date"))
        End If
        rs("site_id") = Session("site_id")
        ' Each check box is stored as 1 or 0, matching the "= 1" tests Render uses to tick them.
        If main_page.Checked = True Then
            m_page = 1
        Else
            m_page = 0
        End If
        rs("main_page") = m_page

        If menu_view.Checked = True Then
            m_view = 1
        Else
            m_view = 0
        End If

        rs("menu_view") = m_view

        If default_page.Checked = True Then
            d_page = 1
        Else
            d_page = 0
        End If
        rs("default_page") = d_page

        If news_item.Checked = True Then
            news = 1
        Else
            news = 0
        End If
        rs("news_item") = news


        If main_page_list_item.Checked = True Then
            m_page_item = 1
        Else
            m_page_item = 0
        End If
        rs("main_page_list_item") = m_page_item
        rs("language_id") = Request.Form("languageList")
        rs("asp_template") = Request.Form("asp_template")
        rs("info_type") = Request.Form("info_type")
        ' A non-numeric sort value is ignored, leaving the stored value in place.
        If Not IsDBNull(Request.Form("sort")) And IsNumeric(Request.Form("sort")) Then
            rs("sort") = Request.Form("sort")
        End If
        rs("info_link") = Request.Form("info_link")
        rs("page_password") = Request.Form("password")
        rs("page_keywords") = Request.Form("keywords")
        rs("publish") = Request.Form("publish")

        sql = "select top 1 * from drarario_info"
        db = New Recordset()
        db.open(sql, False, True)
        j = 1
        For Each de In db.data(0)
            ' Here only columns that begin with "Image" are counted by j. A field that is not
            ' posted is stored as "", so clearing the box clears the stored path.
            If InStr(1, de.Key.ToString(), "Image", CompareMethod.Text) = 1 Then
                If Not Request.Form("image" & j) = Nothing Then
                    rs("image" & j) = Request.Form("image" & j)
                Else
                    rs("image" & j) = ""
                End If
                j += 1
            End If
            ' A text column keeps its stored value unless a field named after it is posted, such
            ' as Text1_SRC_30 (column name, "_SRC_", then the id). For a new page the id is still
            ' 0 at this point.
            If InStr(1, de.Key.ToString(), "Text", CompareMethod.Text) = 1 And Not Request.Form(de.Key & "_SRC_" & info_id) Is Nothing Then rs(de.Key) = Request.Form(de.Key & "_SRC_" & info_id)
        Next
        ' returnValue names the identity column, so the update hands back the generated id. It is
        ' read only when a row was added.
        rs.returnValue = "info_id"
        rs.update(True)
        If new_id Then
            info_id = rs.returnValue
        End If
        rs.close()

        ' generate new meta rows for page
        sql = "delete from drarario_info_meta where info_id=" & info_id
        ' All meta rows for the page are deleted and then one row is inserted per drarario_meta
        ' entry. After a save, every meta name therefore has a row, even when its posted
        ' meta_<name> field is empty.
        Dim metaRows As Recordset
        metaRows = New Recordset()
        metaRows.execute(sql)
        sql = "select * from drarario_info_meta where info_id=" & info_id
        metaRows.open(sql, True, False)
        sql = "select meta_id, meta_name  from drarario_meta"
        ' rs is reused for the list of meta names now that the page row has been closed.
        rs.open(sql, False, False)
        While Not rs.eof

            metaRows.addnew()
            metaRows("info_id") = info_id
            metaRows("meta_id") = rs("meta_id")
            metaRows("meta_value") = Trim(Request.Form("meta_" & rs("meta_name")))
            metaRows.update("")

            rs.movenext()

        End While
        rs.close()

        ' Cleared so that only the script for this save is sent; Render may append the pop script
        ' after it.
        Mscript.Text = ""
        If new_id Then ' Create New Page 

            ' Val followed by CInt turns non-numeric input into 0, so the query text stays
            ' numeric.
            sql = "select * from drarario_info_type where info_type=" & CInt(Val(Request.Form("info_type"))) & " and language_id=" & CInt(Val(Request.Form("languageList")))
            rs.open(sql, False, False)
            Dim parent_id, info_type, typeid As Integer
            If Not rs.eof Then
                typeid = rs("type_id")
                info_type = rs("info_type")
                parent_id = rs("parent_id")
            End If

            ' If no matching type row is found, info_type stays 0. The script tells the top frame
            ' to add the new page to its tree.
            Mscript.Text = "<script language=javaScript>top.addTreePage(" & info_type & "," & info_id & ");</script>"
        End If

        rs = Nothing
        Return info_id
    End Function

    ''' <summary>
    ''' Render does the form work later in the page cycle, after the posted states of the check
    ''' boxes have been loaded, and InfoUpdate reads those states.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
    End Sub

End Class
