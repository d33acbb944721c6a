Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Web

Namespace TaldaTo
''' <summary>
''' Holds one keyed value together with a data type, a length and an update flag. Setting value
''' through the property marks the item as updated, while the constructor stores its value without
''' marking it, so callers can find the items changed after creation.
''' </summary>
<System.ComponentModel.DefaultProperty("value")> Public Class itemData
    Private _key As Object
    Private _value As Object
    Private _dataType As String
    Private _length As Integer
    Private _update As Boolean

    ''' <summary>
    ''' Key defaults to an empty string and value to Nothing; update starts False.
    ''' </summary>
    Public Sub New(Optional ByVal key As Object = "", Optional ByVal value As Object = Nothing)
        _key = key
        _value = value
    End Sub

    Public Property update() As Boolean
        Get
            Return _update

        End Get
        Set(ByVal Value As Boolean)
            _update = Value
        End Set
    End Property

    ''' <summary>
    ''' The key is stored as Object but exposed as String, so the getter converts whatever the
    ''' constructor received.
    ''' </summary>
    Public Property key() As String
        Get
            Return _key
        End Get
        Set(ByVal Value As String)
            _key = Value
        End Set
    End Property
    Public Property value() As Object
        Get
            Return _value
        End Get
        Set(ByVal Value As Object)
            _update = True
            _value = Value
        End Set
    End Property
    Public Property length() As Integer
        Get
            Return _length
        End Get
        Set(ByVal Value As Integer)
            _length = Value
        End Set
    End Property
    Public Property DataType() As String
        Get
            Return _dataType
        End Get
        Set(ByVal Value As String)
            _dataType = Value
        End Set
    End Property
End Class

End Namespace
