' A stand-in for System.Data.OleDb (which Mono lacks): the OleDb members the CMS calls, handing on to SQLite through Mono.Data.Sqlite.
' The Data Source of the Access-style connection string names an existing SQLite file; the SQL is translated by JetSql.vb.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private ReadOnly _path As String
        Friend Db As Mono.Data.Sqlite.SqliteConnection

        Shared Sub New()
            Mono.Data.Sqlite.SqliteFunction.RegisterFunction(GetType(JetDateFunction))
        End Sub

        ' Keeps only the Data Source, e.g. "Provider=...;Data Source=/site/\application_data\db.mdb" -> /site/application_data/db.mdb
        Public Sub New(ByVal connectionString As String)
            For Each part As String In (connectionString & "").Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso String.Equals(pair(0).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    _path = pair(1).Trim().Trim(""""c).Replace("\", "/")
                    While _path.Contains("//")
                        _path = _path.Replace("//", "/")
                    End While
                End If
            Next
        End Sub

        Public Sub Open()
            If Not IO.File.Exists(_path) Then Throw New InvalidOperationException("Could not find file '" & _path & "'.")
            Db = New Mono.Data.Sqlite.SqliteConnection("Data Source=" & _path)
            Db.Open()
            Using busy As Mono.Data.Sqlite.SqliteCommand = Db.CreateCommand()
                busy.CommandText = "PRAGMA busy_timeout=30000"
                busy.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
    End Class

    ' Parameters bind by position, as OleDb's do: every @name or ? marker takes the next one.
    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New Collections.Generic.List(Of OleDbParameter)

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            CommandText = sql
            Me.Connection = connection
        End Sub

        Private Function Prepare() As Mono.Data.Sqlite.SqliteCommand
            Dim cmd As Mono.Data.Sqlite.SqliteCommand = Connection.Db.CreateCommand()
            cmd.CommandText = JetSql.Translate(CommandText)
            For Each p As OleDbParameter In Parameters
                Dim value As Object = p.Value
                If value Is Nothing Then value = DBNull.Value
                If TypeOf value Is Date Then value = JetSql.DbDate(CDate(value))
                cmd.Parameters.Add(New Mono.Data.Sqlite.SqliteParameter() With {.Value = value})
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' The behavior argument is ignored here, so CommandBehavior.CloseConnection does not close
        ''' the connection when the reader closes, as it does in System.Data.OleDb;
        ''' OleDbDataReader.Close disposes only the SqliteCommand that Prepare built.
        ''' </summary>
        Public Function ExecuteReader(Optional ByVal behavior As CommandBehavior = CommandBehavior.Default) As OleDbDataReader
            Dim cmd As Mono.Data.Sqlite.SqliteCommand = Prepare()
            Return New OleDbDataReader(cmd, cmd.ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As Mono.Data.Sqlite.SqliteCommand = Prepare()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' Also runs INSERT/UPDATE/DELETE (Recordset.execute sends them here).
        Public Function ExecuteScalar() As Object
            Dim reader As OleDbDataReader = ExecuteReader()
            Try
                If reader.Read() Then Return reader(0)
                Return Nothing
            Finally
                reader.Close()
            End Try
        End Function

        ''' <summary>
        ''' Empty here, unlike System.Data.OleDb, where Dispose releases the command; the
        ''' SqliteCommands this stub makes are disposed instead by ExecuteNonQuery's Using block and
        ''' by OleDbDataReader.Close.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly _cmd As Mono.Data.Sqlite.SqliteCommand
        Private ReadOnly _r As Mono.Data.Sqlite.SqliteDataReader
        Private _names() As String

        Friend Sub New(ByVal cmd As Mono.Data.Sqlite.SqliteCommand, ByVal reader As Mono.Data.Sqlite.SqliteDataReader)
            _cmd = cmd
            _r = reader
        End Sub

        Public ReadOnly Property FieldCount As Integer
            Get
                Return _r.FieldCount
            End Get
        End Property

        Public Function Read() As Boolean
            Return _r.Read()
        End Function

        ' NULL -> DBNull; integers that fit -> Integer (Access Long); DATETIME columns and date-like expression values -> Date.
        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                If _r.IsDBNull(i) Then Return DBNull.Value
                Dim value As Object
                Try
                    value = _r.GetValue(i)
                Catch ex As FormatException ' a DATETIME column holding no date: its text, or its number
                    Try
                        value = _r.GetString(i)
                    Catch notText As InvalidCastException
                        value = _r.GetDouble(i)
                    End Try
                End Try
                If TypeOf value Is Long OrElse TypeOf value Is Short OrElse TypeOf value Is Byte Then
                    If CLng(value) >= Integer.MinValue AndAlso CLng(value) <= Integer.MaxValue Then Return CInt(value)
                ElseIf TypeOf value Is String AndAlso _r.GetDataTypeName(i) = "" Then
                    Dim d As Date
                    If Date.TryParseExact(CStr(value), JetSql.DbDateFormat, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
                End If
                Return value
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                If _names Is Nothing Then GetSchemaTable()
                Return Me(Array.FindIndex(_names, Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase)))
            End Get
        End Property

        ' OleDb's column order; rows in reader order; IsKey = the table's primary key. Names are made distinct:
        ' a name two tables share becomes table.column (as Jet names them), a later repeat from one table too.
        Public Function GetSchemaTable() As DataTable
            Dim src As DataTable = _r.GetSchemaTable()
            Dim table As New DataTable("SchemaTable")
            For Each name As String In ("ColumnName ColumnOrdinal ColumnSize NumericPrecision NumericScale DataType ProviderType IsLong AllowDBNull " &
                    "IsReadOnly IsRowVersion IsUnique IsKey IsAutoIncrement BaseSchemaName BaseCatalogName BaseTableName BaseColumnName").Split(" "c)
                table.Columns.Add(name, src.Columns(name).DataType)
            Next
            Dim count As Integer = src.Rows.Count
            Dim plain(count - 1), base(count - 1) As String
            For i As Integer = 0 To count - 1
                plain(i) = src.Rows(i)("ColumnName").ToString()
                base(i) = src.Rows(i)("BaseTableName").ToString()
            Next
            ReDim _names(count - 1)
            For i As Integer = 0 To count - 1
                Dim name As String = plain(i)
                For j As Integer = 0 To count - 1
                    If j <> i AndAlso base(i) <> "" AndAlso String.Equals(plain(j), plain(i), StringComparison.OrdinalIgnoreCase) AndAlso (j < i OrElse base(j) <> base(i)) Then
                        name = base(i) & "." & plain(i)
                    End If
                Next
                Dim unique As String = name
                Dim n As Integer = 1
                While Array.FindIndex(_names, Function(x) String.Equals(x, unique, StringComparison.OrdinalIgnoreCase)) >= 0
                    unique = name & n
                    n += 1
                End While
                _names(i) = unique
                Dim row As DataRow = table.NewRow()
                For Each column As DataColumn In table.Columns
                    row(column) = src.Rows(i)(column.ColumnName)
                Next
                row("ColumnName") = unique
                If IsDBNull(row("ColumnSize")) Then row("ColumnSize") = 0
                table.Rows.Add(row)
            Next
            Return table
        End Function

        Public Sub Close()
            _r.Close()
            _cmd.Dispose()
        End Sub
    End Class

End Namespace
