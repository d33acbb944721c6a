' Renders a block of text either as in-page editing markup or as plain output. EditActive gives
' the mode from the session, and the request's Generator header can override it. In edit mode,
' Render writes a source textarea, a hidden textarea holding the original text and a span showing
' the live text. The attribute strings from source_str and editing_str connect these elements to
' client functions named unlockControl, handle_list and init. Otherwise Render writes the text
' raw, wrapped in an anchor when LinkUrl is set.
Option Compare Text
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports torveVex.MJPageData
Imports torveVex.TaldaTo
Imports System.Text

Namespace pageControls
Public Class TextControl
    Inherits Control

	Dim _info_id As Integer
	Dim _text As String
	Dim _EditMode As Boolean
    Dim _ControlName As String
    Dim _Link As Boolean = False
    Dim _LinkUrl As String = ""
    Dim _EditActive As Boolean = False
    ''' <summary>
    ''' Captured when the control is constructed, so every check reads the session and headers of
    ''' the request that created it.
    ''' </summary>
    Dim _context As HttpContext = HttpContext.Current
    Dim _CssClass As String = ""

    Public Function EditActive ()

        ' True when the session holds a manager_id and edit_mode isn't "disable"; Option Compare
        ' Text makes that comparison case-insensitive.
        If (Not _context.Session("manager_id") = Nothing) And (Not _context.Session("edit_mode") = "disable") Then
            Return True
        Else
            Return False

        End If
    End Function

        Private Function editing_str() As String
            Dim print_str As String
            Dim prtStr As New StringBuilder

            If EditActive() Then
                prtStr.Append(" onClick=""hideMenu();"" onDblclick=""unlockControl('" & _ControlName & "@" & _info_id & "');""")

                prtStr.Append(" onBlur=""top.handle_list('" & _ControlName & "','" & _info_id & "');""")

                prtStr.Append("  onContextMenu=""init(" & _info_id & ",'" & _ControlName & "');return false;""")
                prtStr.Append(" UNSELECTABLE=""off"" contentEditable=""false"" style=""  border: 1px #333333 dashed; width: 100%""")
                Return prtStr.ToString
            End If
            ' Outside edit mode print_str is still Nothing, and it concatenates into Render's
            ' markup as empty text.
            Return print_str
        End Function
        Private Function source_str() As String
            Dim print_str As String
            Dim prtStr As New StringBuilder
            Dim context As HttpContext = HttpContext.Current
            If EditActive() Then
                prtStr.Append(" onClick=""hideMenu();"" onDblclick=""unlockControl('" & _ControlName & "@" & _info_id & "');""")

                prtStr.Append(" onBlur=""top.handle_list('" & _ControlName & "','" & _info_id & "');""")

                prtStr.Append("  onContextMenu=""init(" & _info_id & ",'" & _ControlName & "');return false;""")

                ' The source textarea starts hidden, while the span from editing_str stays visible
                ' with a dashed border.
                prtStr.Append(" style="" display: none; border: 1px #333333 solid; width: 100%; height: 100%""")
                Return prtStr.ToString
            End If
            Return print_str
        End Function

        Public Property ControlName() As String
		Get
			Return (_ControlName)
		End Get
		Set(ByVal Value As String)
			_ControlName = Value
		End Set
    End Property

    Public Property info_id() As String
        Get
            Return (_info_id)
        End Get
        Set(ByVal Value As String)
            _info_id = Value
        End Set
    End Property

    Public Property EditMode() As String
        Get
            Return (_EditMode)
        End Get
        Set(ByVal Value As String)
            _EditMode = Value
        End Set
    End Property
    Public Property text() As String
        Get
            Return (_text)
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property
    Public Property LinkUrl() As String
        Get
            Return (_LinkUrl)
        End Get
        Set(ByVal Value As String)
            _LinkUrl = Value
        End Set
    End Property

    Public Property Link() As Boolean
        Get
            Return (_Link)
        End Get
        Set(ByVal Value As Boolean)
            _Link = Value
        End Set
    End Property

    Public Property CssClass() As String
        Get
            Return _CssClass
        End Get
        Set(ByVal Value As String)
            _CssClass = Value
        End Set
    End Property
	Protected Overrides Sub Render(ByVal Output As HtmlTextWriter)
            Dim output_tmp As New StringBuilder

		   ' A Generator header of "iChange" forces plain output even when a manager is editing.
		   If (Not _context.Request.Headers("Generator") = "iChange") And EditActive()
				' The ids come from ControlName and info_id: with "body" and 7 they are body_SRC_7
				' and body_ORG_7, and the span is body@7, the same key that the unlockControl
				' attribute passes.
				output_tmp.Append("<textarea  " & source_str() & " class=""sourceCode"" NAME=""" & _ControlName & "_SRC_" & _info_id & """ wrap=""VIRTUAL"" ID=""" & _ControlName & "_SRC_" & _info_id & """ >" & HttpUtility.HtmlEncode(text) & "</textarea> ")
				output_tmp.Append("<textarea  style=""display: none"" NAME=""" & _ControlName & "_ORG_" & _info_id & """ ID=""" & _ControlName & "_ORG_" & _info_id & """>" & HttpUtility.HtmlEncode(_text) & "</textarea> ")
			    output_tmp.Append("<span " & editing_str() & " ID=""" & _ControlName & "@" & _info_id & """ NAME=""" & _ControlName & "@" & _info_id & """> ")
			    ' The span gets the text unencoded, so stored HTML renders, while both textareas
			    ' hold encoded copies.
			    output_tmp.Append(_text & "</span> ")
				Output.Write(output_tmp.ToString())
        Else
				If _LinkUrl <> "" Then
                    ' The anchor markup is written back into _text, so the text property returns
                    ' the wrapped version afterwards.
                    _text = "<A class=""" & _CssClass & """ href=""" & _LinkUrl & """ >" & _text & "</A>"
                End If

                Output.Write(_text)
            End If

    End Sub


End Class
End Namespace
