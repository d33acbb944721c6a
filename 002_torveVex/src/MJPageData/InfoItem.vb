' Loads one content row from drarario_info and its folder row from drarario_info_type, fills a
' page's custom controls from them, and queries ordered page lists for menus and folders. InfoItem
' reads HttpContext.Current in its constructor and may switch the session edit mode. GetInfoItem
' must run before Bind or BindControl, because both read the info field it sets. Bind then copies
' session and row values into HttpContext.Items for later code in the same request. drarario_info
' and drarario_info_type each hold one row in a hashtable, and lookups that fail give Nothing.
Option Compare Text

Imports System
Imports System.Web
Imports System.Web.UI

Namespace MJPageData

	Public Class InfoItem
		Private _info_id As Integer
		Private _context As System.Web.HttpContext
		Public info As drarario_info
		Public folder As drarario_info_type

		Protected Property info_id() As Integer
			Get
				Return _info_id
			End Get
			Set(ByVal Value As Integer)
				_info_id = Value
			End Set
		End Property

		''' <summary>
		''' Switches the session edit mode when the request's Items carry a non-empty edit_mode. A
		''' session value of "enable" becomes "disable", and any other value, including none,
		''' becomes "enable". A missing Items entry compares equal to "", so the session is left
		''' unchanged. Option Compare Text makes the "enable" test case-insensitive.
		''' </summary>
		Public Sub New()
			MyBase.New()
			_context = System.Web.HttpContext.Current

			If _context.Items("edit_mode") <> "" Then
				If _context.Session("edit_mode") = "enable" Then
					_context.Session("edit_mode") = "disable"
				Else
					_context.Session("edit_mode") = "enable"
				End If
			End If
		End Sub

		''' <summary>
		''' Walks a control and all its descendants depth first, filling each recognised custom
		''' control from the loaded info row. It picks the branch by a substring of the full type
		''' name, and the first match wins.
		''' </summary>
		Protected Function BindControl(ByRef Icontrol As Control)
			Dim _context As System.Web.HttpContext
			_context = HttpContext.Current
			If Icontrol.GetType().ToString().IndexOf("TextControl") > 0 Then
				Dim textboxControl As torveVex.pageControls.TextControl
				textboxControl = CType(Icontrol, torveVex.pageControls.TextControl)
				' The control's ID names the column. A DB null keeps the current text, but
				' ControlName and info_id are set in every case.
				If Not IsDBNull(Me.info.fields(textboxControl.ID())) Then
					textboxControl.text = Me.info.fields(textboxControl.ID)
				End If
				textboxControl.ControlName = textboxControl.ID
				textboxControl.info_id = Me.info.fields("info_id")
			ElseIf Icontrol.GetType().ToString().IndexOf("ImageControl") > 0 Then
				Dim imageControl As torveVex.pageControls.ImageControl
				imageControl = CType(Icontrol, torveVex.pageControls.ImageControl)
				If Not IsDBNull(Me.info.fields(imageControl.ID())) Then
					imageControl.src = Me.info.fields(imageControl.ID)
				End If
				imageControl.ControlName = imageControl.ID
				imageControl.info_id = Me.info.fields("info_id")
			ElseIf Icontrol.GetType().ToString().IndexOf("TextValue") > 0 Then
				Dim textValueControl As torveVex.pageControls.TextValue
				textValueControl = CType(Icontrol, torveVex.pageControls.TextValue)
				' TextValue controls take their column name from ControlField rather than ID, and
				' they get no info_id.
				If Not IsDBNull(Me.info.fields(textValueControl.ControlField())) Then
					textValueControl.text = Me.info.fields(textValueControl.ControlField)
				End If
			ElseIf Icontrol.GetType().ToString().IndexOf("FolderControl") > 0 Then
				Dim folderControl As torveVex.pageControls.FolderControl
				folderControl = CType(Icontrol, torveVex.pageControls.FolderControl)
				folderControl.info_id = Me.info.fields("info_id")
				folderControl.info_type = Me.info.fields("info_type")
			End If

			For Each Icontrol In Icontrol.Controls()
				Call BindControl(Icontrol)
			Next
		End Function 'BindControl

		''' <summary>
		''' Binds each top-level control of the page, which recurses into its children. It then
		''' copies session and row values into HttpContext.Items.
		''' </summary>
		Function Bind(ByRef page As Page)
			Dim item As Control
			For Each item In page.Controls()
				Call BindControl(item)
			Next

			_context.Items.Item("language_id") = _context.Session("language_id")
			_context.Items.Item("info_title") = info.fields("info_title")
			_context.Items.Item("country_code") = _context.Session("country_code")
			_context.Items.Item("user_id") = _context.Session("user_id")
			_context.Items.Item("SessionID") = _context.Session.SessionID
		End Function 'Bind

		''' <summary>
		''' Loads the info row first, because the folder lookup needs its info_type together with
		''' the session site_id. pinfo_id goes through CInt, so a non-numeric value throws.
		''' </summary>
		Public Function GetInfoItem(Optional ByVal pinfo_id As Object = 0, Optional ByVal info_type As Object = 0, Optional ByVal site_id As Object = 0, Optional ByVal language_id As Object = 0)
			info = New drarario_info(CInt(pinfo_id))
			_info_id = CInt(pinfo_id)
			_context.Items("info_type") = info.fields("info_type")

			folder = New drarario_info_type(info.fields("info_type"))
		End Function


		''' <summary>
		''' Returns the still-open recordset of published, non-default pages in one folder, in sort
		''' order. A non-numeric info_type is replaced by 0.
		''' </summary>
		Overloads ReadOnly Property getPagesForFolders(ByVal info_type As String, ByVal language_id As Integer, ByVal default_page As Boolean, ByVal menuView As Boolean) As TaldaTo.Recordset
			Get
				Dim rs As New TaldaTo.Recordset
				Dim sql As String
				sql = "select *  from drarario_info where info_type=" & IIf(IsNumeric(info_type), info_type, "0") & " and default_page <> 1 and publish=1 order by sort"
				rs.open(sql, False, False)

				Return rs
			End Get
		End Property

		''' <summary>
		''' Lists the session site's top-level folders whose default page is published and shown in the menu. Xlink
		''' example: approot "/s", FolderSeperator "f", folder "news", language 1, type 3, id 42
		''' gives "/s/f/news/1/3/42.aspx".
		''' </summary>
		Function getMenu() As ArrayList
			Dim xlinkColumn As String
			' The database builds the link per row by concatenating the application settings with
			' the row's own columns.
			xlinkColumn = "'" & _context.Application("approot") & "/" & _context.Application("FolderSeperator") & "/'&[folder_name]&'/'&[drarario_info.language_id]&'/'&[drarario_info.info_type]&'/'&[info_id]&'.aspx' as Xlink"

			Dim sql As String
			sql = "select " & xlinkColumn & ", drarario_info.language_id, folder_name, drarario_info.info_type,type_id, info_title, info_id from drarario_info INNER JOIN drarario_info_type ON drarario_info_type.info_type=drarario_info.info_type "
			sql &= " WHERE drarario_info_type.parent_id= 0 and publish=1 and default_page=1"
			sql &= " and drarario_info.menu_view=1 "
			' Restricts the menu to the site held in the session.
			sql &= " and drarario_info.site_id=" & _context.Session("site_id")
			sql &= " order by drarario_info_type.sort"

			Dim rs As New TaldaTo.Recordset
			rs.open(sql, False, False)

			Return rs.data
		End Function 'getMenu


		''' <summary>
		''' Returns the published, non-default pages of one folder, with every column of both tables
		''' plus the same Xlink column as getMenu. A non-numeric info_type becomes 0.
		''' </summary>
		Function getFolder(ByVal info_type) As ArrayList
			Dim xlinkColumn As String
			xlinkColumn = "'" & _context.Application("approot") & "/" & _context.Application("FolderSeperator") & "/'&[folder_name]&'/'& [drarario_info.language_id]&'/'&[drarario_info.info_type]&'/'&[info_id]&'.aspx' as Xlink"

			Dim sql As String
			sql = "select  * ," & xlinkColumn & " FROM drarario_info INNER JOIN drarario_info_type ON drarario_info_type.info_type = drarario_info.info_type "
			sql &= " WHERE drarario_info.info_type= " & IIf(IsNumeric(info_type), info_type, 0) & " and publish=1 and default_page<>1 "
			sql &= " order by drarario_info.sort"
			Dim rs As New TaldaTo.Recordset
			rs.open(sql, False, False)

			Return rs.data
		End Function


	End Class

	''' <summary>
	''' One drarario_info row keyed by column name. An info_id of 0 keeps only the column names, with ""
	''' values.
	''' </summary>
	Public Class drarario_info

		Private _fields As Hashtable = New Hashtable()
		Private _context As System.Web.HttpContext

		Public Sub New(ByVal info_id As Integer)
			_context = HttpContext.Current
			Dim obj As Object
			Dim rs As New torveVex.TaldaTo.Recordset
			Dim sql As String
			If info_id <> 0 Then
				sql = "select * from drarario_info where info_id=" & info_id
			Else
				sql = "select top 1 * from drarario_info"
			End If
			rs.commandText = sql
			rs.open("", False, False)
			' When no row matches, _fields stays empty and every lookup gives Nothing.
			If Not rs.eof Then
				Dim item As System.Collections.IDictionaryEnumerator = rs.Rows.GetEnumerator()
				While item.MoveNext()
					obj = item.Current()
					If info_id <> 0 Then
						_fields.Add(obj.key, obj.value)
					Else
						_fields.Add(obj.key, "")
					End If
				End While
				rs.close()
			End If
		End Sub

		Default Public Property fields(ByVal key As Object) As Object
			Get
				Try
					' For a missing key, _fields(key) is Nothing, so the .value access throws and
					' is caught. Missing columns, DB nulls and any failed lookup therefore all
					' return Nothing.
					If Not IsDBNull(_fields(key)) Then
						fields = _fields(key).value
					Else
						fields = Nothing
					End If
				Catch
					fields = Nothing
				End Try

			End Get
			Set(ByVal Value As Object)

			End Set
		End Property

		''' <summary>
		''' Read-only alias for the default fields indexer.
		''' </summary>
		Public ReadOnly Property Item(ByVal key As Object) As Object
			Get
				Return fields(key)
			End Get
		End Property

	End Class

	''' <summary>
	''' Holds one drarario_info_type row, limited to the session's site and keyed by column name.
	''' Its lookups give Nothing on failure, as in drarario_info.
	''' </summary>
	Public Class drarario_info_type

		Private _fields As Hashtable = New Hashtable()
		Private _context As System.Web.HttpContext

		Public Sub New(ByVal info_type As Object)
			_context = HttpContext.Current
			Dim obj As Object

			' An info_type that compares equal to Nothing, as 0 does, skips the query and leaves
			' _fields empty.
			If info_type <> Nothing Then
				Dim rs As New torveVex.TaldaTo.Recordset
				Dim sql As String
				sql = "select * from drarario_info_type where info_type=" & IIf(IsNumeric(info_type), info_type, 0) & " and site_id=" & _context.Session("site_id")
				rs.open(sql, False, False)
				If Not rs.eof Then
					Dim item As System.Collections.IDictionaryEnumerator = rs.Rows.GetEnumerator()
					While item.MoveNext()
						obj = item.Current()
						_fields.Add(obj.key, obj.value)
					End While
				End If
				rs.close()
				rs = Nothing
			End If
		End Sub

		Default Property fields(ByVal key As Object) As Object
			Get
				Try
					If Not IsDBNull(_fields(key)) Then
						fields = _fields(key).value
					Else
						fields = Nothing
					End If
				Catch
					fields = Nothing
				End Try
			End Get
			Set(ByVal Value As Object)

			End Set
		End Property

	End Class

End Namespace
