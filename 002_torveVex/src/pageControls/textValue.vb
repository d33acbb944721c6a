' Writes the text property straight to the output with no HTML encoding and no wrapping element,
' so any markup in it renders as-is.
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Xsl
Imports System.Xml.XPath

Namespace pageControls
Public Class TextValue
    Inherits Control

    Dim _text As String
    Dim _EditMode As Boolean
    Dim _ControlField As String


    ''' <summary>
    ''' Only stored and returned; Render doesn't read ControlField.
    ''' </summary>
    Public Property ControlField() As String
        Get
            Return (_ControlField)
        End Get
        Set(ByVal Value As String)
            _ControlField = Value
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

	Protected Overrides Sub Render(ByVal Output As HtmlTextWriter)
        Output.Write(_text)
	End Sub


End Class
End Namespace
