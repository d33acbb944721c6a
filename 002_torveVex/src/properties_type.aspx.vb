Option Compare Text

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports torveVex.MJIDE
Imports torveVex.pageControls
Imports torveVex.MJPageData
Imports torveVex.TaldaTo

''' <summary>
''' Edits a folder record (a drarario_info_type row for the session's site) together with its
''' default home page in drarario_info, then renders the edit form. All the work happens in Render:
''' request values are copied into the public fields, and when validate=1 the folder row is updated
''' or inserted, the matching default_page row is updated or created, the language is copied to
''' every page of that info_type, and the cache is cleared. A client script is then queued in
''' Mscript to add or update the tree node. Finally the parent, template and language drop-downs and
''' the three image previews are filled, either with new-folder defaults or from the stored folder,
''' before data binding and the base render.
''' </summary>
Public Class properties_type
	Inherits iChangePage 

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following procedure is required by the Web Form Designer
	'It can be modified using the Web Form Designer.  
	'Do not modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region
	Protected WithEvents asp_template As System.Web.UI.WebControls.DropDownList
	Protected WithEvents parent_id As System.Web.UI.WebControls.DropDownList
	Protected WithEvents Mscript As System.Web.UI.WebControls.Label
	Protected WithEvents LanguageList As System.Web.UI.WebControls.DropDownList
	Protected WithEvents Simage1 As ImageControlPreview
	Protected WithEvents Simage2 As ImageControlPreview
	Protected WithEvents Simage3 As ImageControlPreview

	Public folder As drarario_info_type
	Public action As Object, type_id, Language_id As Integer, Iinfo_type, menu_view, template_id, Fparent_id, info_type_name, sort, keywords As Object, folder_name As String


	''' <summary>
	''' Keeps client-script arguments numeric: a numeric value is rounded to a whole number by CLng
	''' (for example "3.6" becomes "4"), and anything else becomes the literal null.
	''' </summary>
	Private Function ScriptNumber(ByVal value As Object) As String
		If IsNumeric(value) Then
			Return CLng(value).ToString()
		End If
		Return "null"
	End Function

	''' <summary>
	''' Returns one more than the highest info_type for the site (a maximum of 7 gives 8), or 1 when
	''' that maximum is not positive.
	''' </summary>
	Function get_info_type(ByVal site_id) 
		Dim strSql As Object, newinfo_type As Integer
		strSql = "select max(info_type) as max_info_type from drarario_info_type where site_id=" & site_id

		Dim rs as new Recordset
		rs.open(strSql, False, False)
		newinfo_type = rs("max_info_type")
		rs.close()

		if newinfo_type > 0 then 
			newinfo_type = newinfo_type + 1
		else
			newinfo_type = 1
		end if
		
		if IsDBNull(newinfo_type) then newinfo_type = 1
		get_info_type = newinfo_type
	End Function
	
	
	protected overrides sub Render(writer as System.Web.UI.HtmlTextWriter)
		Dim parent_folder_id, parent_language_id As Integer
		Dim strSql, action
		Dim MJ As MJapp
		Dim new_info_type As Boolean = False
		Mscript.Text = ""
		
		'GET INPUTS
		Try
			' A value that fails the Integer conversion is swallowed here, so type_id keeps its
			' previous value.
			type_id = request("type_id")
		Catch
		End Try
		
		Try
			Iinfo_type = request("info_type")
		Catch

		End Try
		
		menu_view		 = Request.Form("menu_view")
		template_id		= Request.Form("asp_template")
		Language_id		= Request.Form("languagelist")
		Fparent_id		= Request.Form("parent_id")
		info_type_name		= Request.Form("info_type_name")
		sort	 			= Request.Form("sort")
		keywords		= Request.Form("keywords")
		folder_name		= Request.Form("folder_name")

		'SET DEFAULT FORM ACTION
		action = "update"

		MJ=New MJapp
		
		Dim rs as Recordset
		rs = New Recordset
		
					
		'CHECK FOR VALIDATION ...WISH I KNEW BETTER
		If CDbl(Request("validate")) = 1 Then
			'CHECK FOR OBJECT TYPE 
			'ONLY THIS PART!!!!!!
			If Iinfo_type <> "" Then
				' An empty info_type searches for 0, which normally finds no row, so the save goes
				' down the insert path below.
				strSql = "select  * from drarario_info_type where site_id=" & Session("site_id") & " and info_type=" & CLng(Iinfo_type)
			Else
				strSql = "select *  from drarario_info_type where site_id=" & Session("site_id") & " and info_type=" & 0
			End If
			rs.open (strSql, True, False)
			
			If rs.eof Then
				rs.addnew()
				new_info_type = True
				' A new folder gets the next free info_type, and type_id is cleared so that the
				' generated key can be read back after the update.
				Iinfo_type = get_info_type(Session("site_id"))
				type_id = 0
			End If

			rs("info_type") = Iinfo_type
				rs("asp_template") = template_id
				rs("parent_id") = Fparent_id
				rs("info_type_name") = info_type_name
				' When no sort value is posted, a default is taken from MJ.get_folder_sort for the
				' chosen parent.
				If sort <> "" Then
					rs("sort") = sort
				Else
					rs("sort") = MJ.get_folder_sort(Fparent_id)
				End If
				rs("keywords") = keywords
				rs("language_id") = Language_id
				rs("site_id") = Session("site_id")
				rs("image1") = Request.Form("image1")
				rs("image2") = Request.Form("image2")
				rs("image3") = Request.Form("image3")
				rs("folder_name")= Request.Form("folder_name")
				rs.returnValue = 	"type_id"
				rs.update(True)
				if type_id = 0 then type_id = 	rs.returnValue
			rs.close()

			' GET EDITORS HOME PAGE
			strSql = "select info_id,publish,asp_template, site_id,info_type,language_id,default_page,info_title,menu_view from drarario_info "
			' Iinfo_type now holds either the posted number or the freshly allocated one, so the
			' home page is looked up for the saved folder.
			strSql = strSql & " where info_type=" & CLng(Iinfo_type) & "  and default_page=1 and site_id=" & Session("site_id")
									
			rs.open (strSql, True, False)

			If rs.eof Then
				rs.addnew()
				rs("asp_template") = template_id
				Action = "new"
			End If
			rs("info_type") = Iinfo_type
			rs("language_id") = Language_id
			rs("info_title") = info_type_name
			rs("default_page") = 1
			rs("publish") = 1
			rs("menu_view") = 1
			rs("site_id") = Session("site_id")
			rs.update("")
			rs.close()

			' The language is applied to every page of this info_type on the site, not only the
			' home page saved above.
			strSql = "update drarario_info set language_id=" & Language_id & " where info_type=" & CLng(Iinfo_type) & " and site_id=" & Session("site_id")
			rs.execute(strSql)
			' The cache is cleared only after all three writes, so the next request sees the saved
			' values.
			Call New MJgenerator.proccessor().ClearCache()

			If new_info_type Then
				' type_id is an Integer and is inserted as is, while the other two arguments go
				' through ScriptNumber.
				Mscript.Text = "<script language=javaScript>top.addTreeNode(" & ScriptNumber(Fparent_id) & "," & type_id & "," & ScriptNumber(Iinfo_type) & ",0);</script>"
			Else
				Mscript.Text = "<script language=javaScript>top.updateTreeNode(" & ScriptNumber(Fparent_id) & "," & type_id & "," & ScriptNumber(Iinfo_type) & ",0);</script>"
			End If
		End If

		' For a new folder opened under a parent, the parent's folder id and language become the
		' defaults for the parent and language lists.
		If Iinfo_type = 0 And Not (Request.QueryString("parent_id") = "") then
			parent_folder_id = MJ.get_type_id(Request.QueryString("parent_id"))
			parent_language_id = MJ.get_folder_language(parent_folder_id)
		end if
		
		If Not IsDBNull( Iinfo_type ) then
			folder = New drarario_info_type(Iinfo_type)
		End If

		' A new folder gets placeholder text and default lists, and its image previews are hidden
		' because there is nothing to show yet.
		If Iinfo_type = 0 Then
			'INITIAL SETTINGS FOR A NEW FOLDER!
			Iinfo_type = "New Folder"
			MJ.ParentList(parent_id, parent_folder_id, "")
			MJ.TPLList(asp_template, 0)
			MJ.LanguageList(LanguageList,parent_language_id)
			Simage1.visible = false
			Simage2.visible = false
			Simage3.visible = false
		Else
			MJ.ParentList(parent_id, folder("parent_id"), folder("info_type"))
			MJ.TPLList(asp_template, folder("asp_template"))
			MJ.LanguageList(LanguageList,folder("language_id"))
			Try
				' Each image is read in its own Try block, so a failure on one image leaves that
				' preview unchanged without stopping the others.
				if folder("image1") = "" then 
					Simage1.visible=false
				else
					Simage1.src = folder("image1")
				end if
			Catch
			End Try
			Try
			if folder("image2") = "" then
				Simage2.visible=false
			else
				Simage2.src = folder("image2")
			end if
			Catch
			End Try

			Try
				if folder("image3") = "" then 
					Simage3.visible=false
				else
					Simage3.src = folder("image3")
				end if
			Catch
			End Try
		End If

		' This script is appended after any tree-node script, so both can be sent in the same
		' response.
		if request("pop") = "true" then
			Mscript.Text = Mscript.Text & "<script language=javaScript>setFrameHeight(document.all('actionArrow'));</script>"
		end if
		' Binding runs only after every field and list has been set, so binding expressions see
		' the final values.
		Page.DataBind()
		MyBase.Render(writer)
	End sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		Prerender()
	End Sub


End Class
