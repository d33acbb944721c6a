Option Compare Text
Imports System.Text
Imports System.Web

Namespace pageControls
	''' <summary>
	''' Renders an image through mediaClass and, for a manager in edit mode, wraps it in a span
	''' whose context menu calls initImage.
	''' </summary>
	Public Class ImageControl
		Inherits System.Web.UI.Control

		Private _info_id As Integer
		Private _text As String
		Private _EditMode As Boolean
		Private _ControlName As String
		Private _src As String
		''' <summary>
		''' Width and height start at "0" and are handed to mediaClass unchanged when the page sets
		''' neither.
		''' </summary>
		Private _width As String = "0"
		Private _height As String = "0"
		Private _alt As String
		Private _border As String
		Private _href As String
		Private _OnClick As String
		Private _MouseOver As String
		Private _MouseOut As String

		Private _align As String
		Private _hspace As String
		Private _vspace As String
		Private _class As String
		Private _id As String
		''' <summary>
		''' Passed straight to mediaClass.fullURL when rendering.
		''' </summary>
		Public fullURL As String

		''' <summary>
		''' Unlike Render, this checks Session("manager") against an empty string rather than
		''' manager_id; when the test fails the function returns Nothing.
		''' </summary>
		Private Function editing_str() As String
			Dim objHttp As HttpContext = HttpContext.Current
			Dim output As String

			If Not objHttp.Session("manager") = "" And Not objHttp.Session("edit_mode") = "disable" Then
				output = " onClick=""hideMenu();"""

				output = output & "  onContextMenu=""initImage(" & _info_id & ",'" & _ControlName & "','" & _src & "');return false;"""
				output = output & " UNSELECTABLE=""off"" contentEditable=""false"" style=""  border: 1px #333333 dashed;"""

				Return output
			End If
		End Function

		Public Property align() As String
			Get
				Return _align
			End Get
			Set(ByVal Value As String)
				_align = Value
			End Set
		End Property

		Public Property vspace() As String
			Get
				Return _vspace
			End Get
			Set(ByVal Value As String)
				_vspace = Value
			End Set
		End Property

		Public Property hspace() As String
			Get
				Return _hspace
			End Get
			Set(ByVal Value As String)
				_hspace = Value
			End Set
		End Property

		Public Property ControlName() As String
			Get
				Return _ControlName
			End Get
			Set(ByVal Value As String)
				_ControlName = Value
			End Set
		End Property

		''' <summary>
		''' Stored as an Integer, so assigning a non-numeric string throws.
		''' </summary>
		Public Property info_id() As String
			Get
				Return _info_id
			End Get
			Set(ByVal Value As String)
				_info_id = Value
			End Set
		End Property

		Public Property EditMode() As String
			Get
				Return _EditMode
			End Get
			Set(ByVal Value As String)
				_EditMode = Value
			End Set
		End Property

		Public Property src() As String
			Get
				Return _src
			End Get
			Set(ByVal Value As String)
				_src = Value
			End Set
		End Property

		Public Property width() As String
			Get
				Return _width
			End Get
			Set(ByVal Value As String)
				_width = Value
			End Set
		End Property

		Public Property height() As String
			Get
				Return _height
			End Get
			Set(ByVal Value As String)
				_height = Value
			End Set
		End Property

		Public Property alt() As String
			Get
				Return _alt
			End Get
			Set(ByVal Value As String)
				_alt = Value
			End Set
		End Property

		Public Property className() As String
			Get
				Return _class
			End Get
			Set(ByVal Value As String)
				_class = Value
			End Set
		End Property


		''' <summary>
		''' Maps to _id, which becomes mClass.id.
		''' </summary>
		Public Property name() As String
			Get
				Return _id
			End Get
			Set(ByVal Value As String)
				_id = Value
			End Set
		End Property

		Public Property OnClick() As String
			Get
				Return _OnClick
			End Get
			Set(ByVal Value As String)
				_OnClick = Value
			End Set
		End Property


		'-------------------------------
		' 1 .get the src image file name, set the file to  mediaclass
		'2. Call media template maker to make the image HTML string
		' 3. set the editMode functionality


		Protected Overrides Sub Render(ByVal Output As System.Web.UI.HtmlTextWriter)
			Dim objHttp As HttpContext = HttpContext.Current
			Dim strOut As New StringBuilder
			Dim evaluate_str As String

			'the media clas wil produce the HTML of the image 
			Dim mClass As New torveVex.MelvoLio.mediaClass
			' Every property is copied onto the mediaClass instance before it builds the markup.
			mClass.id = _id
			mClass.fileName = _src
			mClass.fullURL = fullURL
			mClass.height = _height
			mClass.width = _width
			mClass.alt = _alt
			mClass.align = _align
			mClass.hspace = _hspace
			mClass.vspace = _vspace
			mClass.className = _class
			mClass.OnClick = _OnClick
			Dim MediaStr As String = ""

			' With no src, MediaStr stays empty, and in edit mode the 10px dotted span below is
			' all that remains to right-click.
			If Not _src = "" Then
				MediaStr = mClass.get_material_string("", 0, 0, "", "", "Default")
			End If

			' Same gate as FolderControl: a manager in session, edit_mode not disable, and the
			' Generator header not iChange.
			If Not objHttp.Request.Headers.Get("Generator") = "iChange" And Not objHttp.Session("manager_id") = Nothing And Not objHttp.Session("edit_mode") = "disable" Then
				evaluate_str = " onClick=""hideMenu();"""

				evaluate_str = evaluate_str & "  onContextMenu=""initImage(" & _info_id & ",'" & _ControlName & "','" & _src & "');return false;"""
				evaluate_str = evaluate_str & " UNSELECTABLE=""off"" contentEditable=""false"" style=""  border: 1px #333333 dotted ; width: 10px;height: 10px;"""

				' The span ID is ControlName_display_info_id, while its NAME drops "display", as
				' in ControlName_info_id.
				strOut.Append("<span   " & evaluate_str & " ID=""" & _ControlName & "_display_" & _info_id & """ NAME=""" & _ControlName & "_" & _info_id & """> ")
				strOut.Append(MediaStr & "</span> " & vbTab & vbTab)
				Output.Write(strOut)

			Else
				' Outside edit conditions only the bare media markup is written, which is empty
				' when src is empty.
				Output.Write(MediaStr)
			End If

		End Sub
	End Class
End Namespace
