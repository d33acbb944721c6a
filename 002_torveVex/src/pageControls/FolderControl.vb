Option Compare Text
Imports System.Text
Imports System.Web


Namespace pageControls
	''' <summary>
	''' Renders an editing caption bar with a button that calls initFolder, but only when a manager
	''' is in session, edit_mode is not disable and the Generator header is not iChange; otherwise
	''' it renders nothing.
	''' </summary>
	Public Class FolderControl
		Inherits System.Web.UI.Control

		'the folder control is used to display a dynamic populated information space. .... 


		Private _info_id As Integer
		Private _info_type As String
		Private _EditMode As Boolean
		Private _ControlName As String


		''' <summary>
		''' Returns the editable-span attributes when a manager is in session and edit_mode is not
		''' disable; on any other path the function returns Nothing.
		''' </summary>
		Private Function editing_str() As String
			Dim objHttp As HttpContext = HttpContext.Current

			If Not objHttp.Session("manager_id") = Nothing And Not objHttp.Session("edit_mode") = "disable" Then
				Return " UNSELECTABLE=""off"" contentEditable=""true"" style=""  border: 1px #006699 dashed; width: 100%"""
			End If
		End Function

		Public Property ControlName() As String
			Get
				Return _ControlName
			End Get
			Set(ByVal Value As String)
				_ControlName = Value
			End Set
		End Property

		''' <summary>
		''' The value is stored in an Integer field, so setting a non-numeric string throws a
		''' conversion error.
		''' </summary>
		Public Property info_id() As String
			Get
				Return _info_id
			End Get
			Set(ByVal Value As String)
				_info_id = Value
			End Set
		End Property

		''' <summary>
		''' Backed by a Boolean, so only strings that convert to Boolean, such as "True" or "False",
		''' can be assigned.
		''' </summary>
		Public Property EditMode() As String
			Get
				Return _EditMode
			End Get
			Set(ByVal Value As String)
				_EditMode = Value
			End Set
		End Property

		Public Property info_type() As String
			Get
				Return _info_type
			End Get
			Set(ByVal Value As String)
				_info_type = Value
			End Set
		End Property


		Protected Overrides Sub Render(ByVal Output As System.Web.UI.HtmlTextWriter)
			Dim strOut As New StringBuilder
			Dim objHttp As HttpContext = HttpContext.Current


			If Not objHttp.Request.Headers.Get("Generator") = "iChange" And Not objHttp.Session("manager_id") = Nothing And Not objHttp.Session("edit_mode") = "disable" Then

				strOut.Append("<table WIDTH=""*"" BORDER=""0"" CELLSPACING=""0"" CELLPADDING=""0"" unselectable=""on"">" & "  <tr>" & _
						"     <td BGCOLOR=""#5F8BC0"" VALIGN=""middle"" class=""component_caption"" HEIGHT=""5"" unselectable=""on""><nobr>       " & _
						_ControlName & " </nobr> </td>" & _
						"    <td width=""*"" HEIGHT=""5"" ALIGN=""RIGHT"" VALIGN=""middle"" class=""component_caption"" unselectable=""on"">" & _
						" <input type=""button"" value="""" class=""component_BTN"" onClick=""initFolder(" & _info_id & ",'" & _info_type & "','" & _ControlName & "');"">" & _
						 " ")
				strOut.Append("</td></tr></table>")
				Output.Write(strOut.ToString)

			End If
		End Sub

	End Class
End Namespace
