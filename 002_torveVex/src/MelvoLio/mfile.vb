Option Compare Text
Imports torveVex.TaldaTo
Imports System.Web.UI.WebControls
Imports System.Web

Namespace MelvoLio
    ''' <summary>
    ''' Holds one upload record's fields, filled either from the current request or from the
    ''' drarario_upload_manager row with a given upload_id.
    ''' </summary>
    Public Class Mfile

        Private _upload_id As Integer
        Public Property upload_id() As Integer
            Get
                Return _upload_id
            End Get
            Set(ByVal Value As Integer)
                _upload_id = Value
            End Set
        End Property

        Private _file_name As String
        Public Property file_name() As String
            Get
                Return _file_name
            End Get
            Set(ByVal Value As String)
                _file_name = Value
            End Set
        End Property

        Private _owner_id As String
        ''' <summary>
        ''' The value is stored as a String but exposed as Integer, so the getter converts it. After
        ''' load() with a non-numeric or empty owner_id, reading this property raises an
        ''' InvalidCastException.
        ''' </summary>
        Public Property owner_id() As Integer
            Get
                Return _owner_id
            End Get
            Set(ByVal Value As Integer)
                _owner_id = Value
            End Set
        End Property

        Private _date_entered As String
        Public Property date_entered() As String
            Get
                Return _date_entered
            End Get
            Set(ByVal Value As String)
                _date_entered = Value
            End Set
        End Property

        Private _file_title As String
        Public Property file_title() As String
            Get
                Return _file_title
            End Get
            Set(ByVal Value As String)
                _file_title = Value
            End Set
        End Property

        Private _password As String
        Public Property password() As String
            Get
                Return _password
            End Get
            Set(ByVal Value As String)
                _password = Value
            End Set
        End Property

        Private _folder_id As Integer
        Public Property folder_id() As Integer
            Get
                Return _folder_id
            End Get
            Set(ByVal Value As Integer)
                _folder_id = Value
            End Set
        End Property

        Public Function load()
            Dim _context As HttpContext = HttpContext.Current
            ' Request(...) searches the query string, form, cookies and server variables in turn.
            ' A missing file_name is Nothing, which compares equal to "", so the fields keep their
            ' values when no file_name is sent.
            If _context.Request("file_name") <> "" Then
                ' file_name, owner_id and date_entered are trimmed, but title and password are
                ' taken as sent. folder_id and upload_id are not touched by this overload.
                _file_name = Trim(_context.Request("file_name"))
                _owner_id = Trim(_context.Request("owner_id"))
                _date_entered = Trim(_context.Request("date_entered"))
                _file_title = _context.Request("file_title")
                _password = _context.Request("password")
            End If
        End Function

        ''' <summary>
        ''' Fills the fields from the row with this upload_id, taking the password from the
        ''' passwordSTR column. owner_id and the upload_id property itself keep their current
        ''' values.
        ''' </summary>
        Public Function load(ByVal upload_id)
            Dim _context As HttpContext = HttpContext.Current
            Dim strSql As Object
            strSql = "select * from drarario_upload_manager where upload_id=" & upload_id
            Dim rst As Recordset = New Recordset
            rst.open(strSql, False, False)
            _file_name = Trim(rst("file_name"))
            _file_title = rst("file_title")
            _date_entered = rst("date_entered")
            _password = rst("passwordSTR")
            _folder_id = rst("folder_id")
            rst.close()
        End Function

    End Class

End Namespace
