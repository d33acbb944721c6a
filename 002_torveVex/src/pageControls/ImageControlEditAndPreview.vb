' Two server controls for an image field. ImageControlEdit renders, only during an editing
' session, an empty span whose ID and NAME are built from ControlName and info_id. It reads
' session and request-header state from HttpContext.Current while rendering, so it needs a live
' request with session state. ImageControlPreview passes src, width and height to
' MelvoLio.mediaClass and writes whatever markup material_string returns.
Option Compare Text
Option Explicit On 
Imports System.Web.UI
Imports System.Web
Namespace pageControls
    Public Class ImageControlEdit
        Inherits System.Web.UI.Control
        Private _info_id As Integer
        Private _text As String
        Private _EditMode As Boolean
        Private _ControlName As String

        Private _src As String
        Private _width As String = "0"
        Private _height As String = "0"
        Private _alt As String
        Private _border As String
        Private _href As String
        Private _OnClick As String
        Private _MouseOver As String
        Private _MouseOut As String
        ''' <summary>
        ''' Returns the contentEditable attribute with a dashed border only when session "manager"
        ''' is non-empty and edit_mode is not "disable". Otherwise it ends without a Return and
        ''' yields Nothing, which the concatenation in Render treats as an empty string. It tests
        ''' "manager", while Render tests "manager_id".
        ''' </summary>
        Private Function editing_str() As String
            Dim oContext As HttpContext = HttpContext.Current
            If oContext.Session("manager") <> "" And oContext.Session("edit_mode") <> "disable" Then
                Return "contentEditable=""true"" style=""  border: 1px #006699 dashed; width: 100%"""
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
        ''' Exposed as String but stored as Integer, so the setter converts the text: "42" is stored
        ''' as 42, and non-numeric text such as "abc" throws InvalidCastException.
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
        ''' Stored as Boolean, so "True" or "False" convert and any other text throws
        ''' InvalidCastException. The getter returns "True" or "False".
        ''' </summary>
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
        Protected Overrides Sub Render(ByVal Output As HtmlTextWriter)
            Dim oContext As HttpContext = HttpContext.Current
            Dim te As New Text.StringBuilder()
            ' Renders only when the Generator header is not ellaTra, a manager_id is in session
            ' and edit_mode is not disable. Option Compare Text makes these string tests ignore
            ' case, so DISABLE also matches.
            If oContext.Request.Headers("Generator") <> "ellaTra" And oContext.Session("manager_id") <> Nothing And oContext.Session("edit_mode") <> "disable" Then
                ' With ControlName "logo" and info_id 5, this gives ID "logo_display_5" and NAME
                ' "logo_5". The span is closed right away with no content inside it.
                te.Append("<span  " & editing_str() & "ID=""" & Me._ControlName & "_display_" & _info_id & _
                """ NAME=""" & _ControlName & "_" & _info_id & """> " _
                )
                te.Append("</span> 		")
                Output.Write(te)
            End If
        End Sub
    End Class
    Public Class ImageControlPreview
        Inherits System.Web.UI.Control

        Private _src As String
        Private _width As String = "0"
        Private _height As String = "0"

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
        ''' <summary>
        ''' Writes an empty string when src is empty. Otherwise the mediaClass instance gets src,
        ''' width and height, and its material_string result is written. Width and height stay "0"
        ''' unless they are set.
        ''' </summary>
        Protected Overrides Sub Render(ByVal Output As HtmlTextWriter)
            Dim te As New Text.StringBuilder()
            Dim media As MelvoLio.mediaClass
            media = New MelvoLio.mediaClass

            media.fileName = _src
            media.height = _height
            media.width = _width
            Dim preview_image As String = ""

            If _src <> "" Then
                preview_image = media.material_string("", 0, 0, "", "", "Default")
            End If

            Output.Write(preview_image)


        End Sub
    End Class
   
End Namespace
