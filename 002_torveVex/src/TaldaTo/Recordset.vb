Option Compare Text

Imports System.data.OleDb

Namespace TaldaTo

    ''' <summary>
    ''' Loads the rows of a SELECT through OleDb into an ArrayList of Hashtables, one per row, keyed
    ''' by column name and holding itemData values, and walks them with the _RC cursor. It can page
    ''' the results and can insert, update or delete the row at the cursor. For each of these it
    ''' takes the table name from the text after the word from. Most failures write the message and
    ''' the SQL to the current HTTP response and then end it.
    ''' </summary>
    Public Class Recordset

        ''' <summary>
        ''' _ActualRecords is one more than the number of rows read in paged mode. eof and movenext
        ''' use it as their bound when _PageSize is above 0.
        ''' </summary>
        Private _ActualRecords, _PageSize As Integer
        ''' <summary>
        ''' _CurrentPage is 1-based. _PagesCount is only computed by a paged open.
        ''' </summary>
        Private _CurrentPage, _PagesCount As Integer
        Private _tableName, _connectionString, _commandText As String
        ''' <summary>
        ''' _RC is the cursor, a 0-based index into _datarows. Rows, dataRows, update and delete all
        ''' act on the row it points at.
        ''' </summary>
        Private _RC As Integer
        ''' <summary>
        ''' _DBaction holds "Insert" (set by addnew), "Update" (set through editMode) or "". It
        ''' decides how the dataRows setter stores a value and which statement update builds.
        ''' </summary>
        Private _DBaction As String
        ''' <summary>
        ''' _DR holds the row being built by open, or the row being written by update and delete.
        ''' </summary>
        Private _DR As New Hashtable
        ''' <summary>
        ''' _TableInformation maps a column name to an itemData carrying ColumnSize and DataType.
        ''' open fills it only when FullPropeties is set and the primary key is not yet known.
        ''' </summary>
        Private _TableInformation As New Hashtable
        Private _datarows As New ArrayList 'this will be an array of hashmaps.
        Private _schemaTable As Object 'hold table field properties
        ''' <summary>
        ''' _recordcount is the COUNT query result in paged mode. Otherwise it is the number of rows
        ''' actually read.
        ''' </summary>
        Private _recordcount As Integer
        ''' <summary>
        ''' _Where is replaced by " WHERE &lt;key&gt;=?" on every update or delete, so a value set
        ''' through Where does not survive those calls.
        ''' </summary>
        Private _Where As String

        ''' <summary>
        ''' When _PrimaryKey is empty, open fills it from the schema. Setting it beforehand makes
        ''' open skip the schema query.
        ''' </summary>
        Private _PrimaryKey As String = "" 'holds primary key field name

        ''' <summary>
        ''' HttpContext.Current is captured when the instance is constructed. The connection string
        ''' fallback and every error report go through it.
        ''' </summary>
        Private _context As System.Web.HttpContext = System.Web.HttpContext.Current

        Private _returnValue As String

        ''' <summary>
        ''' Assigning a list points the cursor at index 1, not 0, and sets both counts to the list
        ''' length. movefirst is needed to reach index 0.
        ''' </summary>
        Property data() As ArrayList
            Get
                Return _datarows
            End Get
            Set(ByVal Value As ArrayList)
                _datarows = Value
                _ActualRecords = _datarows.Count
                _RC = 1
                _recordcount = _datarows.Count

            End Set
        End Property

        Property returnValue() As Object
            Get
                Return _returnValue
            End Get
            Set(ByVal Value As Object)
                _returnValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds the Integer page count widened to Double. It stays 0 until open runs with a
        ''' PageSize above 0.
        ''' </summary>
        ReadOnly Property PagesCount() As Double
            Get
                Return _PagesCount
            End Get
        End Property

        ReadOnly Property recordcount() As Integer
            Get
                Return _recordcount
            End Get
        End Property

        ''' <summary>
        ''' The cursor is past the end when it has moved beyond the rows held for the current page,
        ''' or beyond all loaded rows when paging is off.
        ''' </summary>
        ReadOnly Property eof() As Boolean
            Get
                ' In paged mode _ActualRecords is the rows read plus one. With 4 rows read it is
                ' 5, so eof becomes True once _RC reaches 4.
                If _RC >= _ActualRecords - 1 And _PageSize > 0 Then Return True

                ' In unpaged mode, with 3 rows _RC values 0 to 2 give False and 3 gives True. An
                ' empty result (0 rows) is at eof straight away.
                If _RC < _recordcount Then
                    Return False
                Else
                    Return True
                End If

            End Get
        End Property

        ''' <summary>
        ''' Returns an open reader whose connection closes when the reader is closed, so the caller
        ''' must close the reader to release the connection.
        ''' </summary>
        Function getReader(Optional ByVal commandtextSTR As String = "") As OleDbDataReader

            ' With no connection string set, the application-state entry "connectionString" is
            ' used. open, update, delete and execute repeat the same rule.
            If _connectionString = Nothing Then
                _connectionString = _context.Application("connectionString")
            End If

            ' The argument is used only when _commandText is empty. After an open, the earlier SQL
            ' runs again instead, until close or execute clears it.
            If _commandText = "" Then
                _commandText = commandtextSTR
            End If

            Dim connection = New OleDbConnection(_connectionString)

            'Open the DB Connection
            Try
                connection.Open()
            Catch ex As Exception
                _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                _context.Response.End()
            End Try

            'Create the command object
            Dim command = New OleDbCommand(_commandText, connection)

            'Return a DataReader
            Try
                Return command.ExecuteReader(CommandBehavior.CloseConnection)
            Catch ex As Exception
                _context.Response.Write("An Error Occured in SQL query: " & ex.ToString & "<BR>")
                _context.Response.Write("SQL: " & _commandText & "<BR>")
                _context.Response.End()
            Finally
            End Try

            ' Reached only when the query failed and the error branch did not leave the method.
            Return Nothing

        End Function

        ''' <summary>
        ''' Reports "SQL" when the connection string names the sqloledb or SQLNCLI provider,
        ''' compared case-insensitively, and "ACCESS" for anything else. A match at the very first
        ''' character gives InStr 1 and is counted as ACCESS.
        ''' </summary>
        Public Function DBType() As String
            If InStr(_connectionString, "sqloledb", CompareMethod.Text) > 1 Or _
            InStr(_connectionString, "SQLNCLI", CompareMethod.Text) > 1 Then
                Return "SQL"
            Else
                Return "ACCESS"
            End If
        End Function

        ''' <summary>
        ''' Resets the row list and cursor, then finds the table name and the primary key. It may
        ''' add the key column for Access edits and counts rows when paging. Finally it copies the
        ''' query result, or one page of it, into _datarows. Mode True puts the recordset into
        ''' "Update" mode. FullPropeties True also records column sizes and types.
        ''' </summary>
        Sub open(Optional ByVal commandtextSTR As String = "", Optional ByVal Mode As Boolean = False, Optional ByVal FullPropeties As Boolean = False)

            'set mode first to see if the SQL needs modifying and to del current Row
            Dim temp_sqlWithOutWhere As String = ""
            Dim whereClause As String = ""

            Dim tableEnd, tableStart As Integer
            Dim hasWhere As Boolean
            'clearout row
            _datarows = New ArrayList

            'set the editMode property
            If Mode Then editMode = Mode
            ' The cursor starts on the first row. An empty result moves it to 1 at the end.
            _RC = 0

            If _connectionString = Nothing Then
                _connectionString = _context.Application("connectionString")
            End If

            If _commandText = "" Then
                _commandText = commandtextSTR
            End If

            Dim conn As New OleDbConnection(_connectionString)

            'Open the DB Connection
            Try
                conn.Open()
            Catch ex As Exception
                _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                _context.Response.End()
            End Try

            ' Replace is a single pass over the text, so a run of three spaces becomes two. Only
            ' single-spaced " from " and " where " are matched below.
            _commandText = _commandText.Replace("  ", " ")

            'get table name
            tableStart = InStr(1, _commandText, " from ", CompareMethod.Text)
            ' The search ignores case because of CompareMethod.Text. SQL without a space-delimited
            ' from is refused with an exception.
            If tableStart = 0 Then
                Throw New System.Exception("No from clause")
            End If
            ' InStr gives the 1-based position of the space before "from". Adding 5 makes it the
            ' 0-based index of the name. For "select * from t where x" the position 9 becomes 14,
            ' the index of "t".
            tableStart = tableStart + 5

            ' The table name ends at the next space, or at the end of the text when nothing
            ' follows it. The example gives Substring(14, 1) = "t".
            tableEnd = _commandText.IndexOf(" ", tableStart)
            If tableEnd < 0 Then tableEnd = _commandText.Length

            Dim Sql_As_Array() As String
            Dim StrArray() As Char

            If tableStart > 0 Then _tableName = _commandText.Substring(tableStart, (tableEnd - tableStart))

            StrArray = " where ".ToCharArray

            ' The where split ignores case. The where clause kept below is only the part between
            ' the first and any second " where ".
            Sql_As_Array = Split(_commandText, " where ", , CompareMethod.Text)
            Dim orig_sql_array() As String = Split(_commandText, " from ", , CompareMethod.Text)
            ' tableAlias is everything between the first and any second " from ". It becomes the
            ' from clause of the count query, joins and where included.
            Dim tableAlias As String = orig_sql_array(1)

            ' Unlike the Split above, IndexOf is case-sensitive. An upper-case " WHERE " leaves
            ' hasWhere False, and _commandText is then not rebuilt.
            If _commandText.IndexOf(" where ") > 0 Then
                temp_sqlWithOutWhere = Sql_As_Array(0)
                whereClause = Sql_As_Array(1)
                hasWhere = True
            Else
                temp_sqlWithOutWhere = Sql_As_Array(0)
            End If

            ' The leading space lets _tableName be joined directly after keywords such as "from"
            ' or "COUNT(".
            _tableName = " " & _tableName

            'get primary key - table may be using alias
            If _PrimaryKey = "" And _tableName <> "" Then
                Dim schemaSql As String = " Select top 1 * from " & _tableName
                Dim Command As New OleDbCommand(schemaSql, conn)
                Dim reader As OleDbDataReader
                Dim SchemaRows As Object
                Try
                    ' KeyInfo asks the provider to include key details in the schema table. Each
                    ' row of that table describes one column, with the column name in its first
                    ' field.
                    reader = Command.ExecuteReader(CommandBehavior.KeyInfo)
                    SchemaRows = reader.GetSchemaTable

                    For Each row As DataRow In SchemaRows.Rows
                        If FullPropeties Then
                            'full list of fields
                            Dim PropWF As New itemData(row(0).ToString)
                            For Each column As DataColumn In SchemaRows.Columns
                                If column.ColumnName = "ColumnSize" Then PropWF.length = row(column).ToString()
                                If column.ColumnName = "DataType" Then PropWF.DataType = row(column).ToString()
                            Next
                            Try
                                ' Hashtable.Add throws on a name already present. That ends the
                                ' response with a "Bad Field Name" message.
                                _TableInformation.Add(PropWF.key.ToString, PropWF)
                            Catch ex As Exception
                                _context.Response.Write("Bad Field Name:" & PropWF.key.ToString & "<BR>")
                                _context.Response.End()
                            End Try
                        End If
                        ' Every schema row whose field 12 reads "True" overwrites _PrimaryKey, so
                        ' the last such column is kept.
                        If row(12).ToString = "True" Then _PrimaryKey = row(0).ToString
                    Next
                    reader.Close()
                Catch ex As Exception
                    _context.Response.Write("An Error Occured in schema request: " & ex.ToString & "<BR>")
                    _context.Response.Write("SQL: " & schemaSql & "<BR>")
                    _context.Response.End()
                Finally
                End Try
                Command.Dispose()
            End If


            'add primary key if editing
            If DBType() = "ACCESS" AndAlso (temp_sqlWithOutWhere.IndexOf(_PrimaryKey) < 0 And Mode) Then
                'add pk + hope that the first table alias added is the pk
                'new pk added to fix problem of editing rows with no pk
                temp_sqlWithOutWhere = temp_sqlWithOutWhere.Replace("select ", "select " & _PrimaryKey & ", ")
            End If

            ' Only where-bearing SQL is rebuilt. Without a where clause the altered select list is
            ' dropped and _commandText runs unchanged.
            If hasWhere = True Then _commandText = temp_sqlWithOutWhere & " WHERE " & whereClause

            'only allow if pageSize not 0
            If _PageSize > 0 Then
                Dim countCommand As OleDbCommand
                Dim countSQL As String
                'get total recordcount for paging
                countSQL = "SELECT COUNT(" & _tableName & "." & _PrimaryKey & ") as MyCount "
                If tableAlias <> "" Then countSQL &= " from " & tableAlias
                'remove group by,
                Dim splitArray() As String = Split(countSQL, " group by ", , vbTextCompare)
                If splitArray.Length > 0 Then countSQL = splitArray(0)
                'remove order by
                splitArray = Split(countSQL, " order ", , vbTextCompare)
                If splitArray.Length > 0 Then countSQL = splitArray(0)

                'create command
                countCommand = New OleDbCommand(countSQL, conn)
                'run query
                Try
                    ' The scalar is converted to Integer. It later drives page skipping,
                    ' PagesCount and eof.
                    _recordcount = countCommand.ExecuteScalar
                    countCommand.Dispose()
                Catch ex As Exception
                    _context.Response.Write("An Error Occured in count query: " & ex.ToString & "<BR>")
                    _context.Response.Write("SQL: " & countSQL & "<BR>")
                    _context.Response.End()
                Finally
                    countCommand.Dispose()
                End Try
            End If

            'Create the command object
            Dim command2 = New OleDbCommand(_commandText, conn)
            Dim reader2 As OleDbDataReader
            Dim _myHashMap As Hashtable
            Dim SchemaTable As Object
            Dim StartPosNo As Integer
            Dim FieldNo, FirstRow As Integer
            Try
                reader2 = command2.ExecuteReader
                SchemaTable = reader2.GetSchemaTable
                ' StartPosNo is the number of rows before the current page. PageSize 10 and
                ' CurrentPage 3 give 30 - 10 = 20 rows to skip.
                StartPosNo = _PageSize * _CurrentPage - _PageSize

                ' Skipping happens only from page 2 on, and only when the count found rows. Each
                ' Read discards one row.
                If _PageSize > 0 And _recordcount > 0 And _CurrentPage > 1 Then
                    'roll forward to begining of current page
                    For FirstRow = 0 To StartPosNo - 1
                        'move on
                        reader2.Read()
                    Next
                End If

                FirstRow = 0

                ' PageSize 0 loads every row and then makes _recordcount the number actually read,
                ' replacing any count.
                If _PageSize = 0 Then
                    'turn the reader into an ArrayList of hashmaps
                    While reader2.Read()
                        _DR = New Hashtable
                        FieldNo = 0
                        ' Schema rows come in column order, so FieldNo indexes the reader field
                        ' that the current schema row describes.
                        For Each colrow As DataRow In SchemaTable.Rows
                            'turn the row into a hashmap and add this hashmap of metadata to the datarows ArrayList
                            'creates a fast index if the datatype string is in the key
                            Dim itd As New itemData(colrow(0), reader2(FieldNo))
                            ' A column name repeated in the result, for example from a join, makes
                            ' Add throw. That is reported as a final-stage error.
                            _DR.Add(itd.key, itd)
                            FieldNo = FieldNo + 1
                        Next
                        _datarows.Add(_DR)
                        FirstRow += 1
                        _DR = Nothing
                    End While
                    _recordcount = FirstRow
                Else
                    ' Floating division then Ceiling, so 25 rows at 10 per page give 3 pages.
                    _PagesCount = Math.Ceiling(_recordcount / _PageSize)
                    For FirstRow = 0 To _PageSize - 1
                        ' A short last page stops early. FirstRow then holds the number of rows
                        ' read, for example 5 on the third page of 25.
                        If Not reader2.Read Then
                            'premature end of file
                            Exit For
                        End If

                        _DR = New Hashtable
                        FieldNo = 0

                        For Each colrow As DataRow In SchemaTable.Rows
                            'turn the row into a hashmap and add this hashmap of metadata to the datarows ArrayList
                            'creates a fast index if the datatype string is in the key
                            Dim itd2 As New itemData(colrow(0).ToString, reader2(FieldNo))
                            _DR.Add(itd2.key, itd2)
                            FieldNo = FieldNo + 1
                        Next
                        _datarows.Add(_DR)
                        _DR = Nothing
                    Next
                    ' A full page of 10 leaves FirstRow at 10 after the loop, so _ActualRecords is
                    ' 11. eof and movenext depend on this plus-one.
                    _ActualRecords = FirstRow + 1
                End If

                ' When no rows were read the cursor is moved to 1, and eof reports True in both
                ' modes.
                If FirstRow = 0 Then _RC = 1
                reader2.Close()
            Catch ex As Exception
                _context.Response.Write("An Error Occured in final stage: " & ex.ToString & "<BR>")
                _context.Response.Write("SQL: " & _commandText & "<BR>")
                _context.Response.End()
            Finally
                ' Runs on success and failure alike. The reader was closed above, so this releases
                ' the one connection open used.
                command2.Connection.Close()
            End Try
        End Sub

        ''' <summary>
        ''' ArrayList.Add returns the new element's index, so the cursor lands on a fresh empty row.
        ''' Setting fields through dataRows then adds them, and update writes an INSERT.
        ''' </summary>
        Function addnew()
            _DBaction = "Insert"
            _RC = _datarows.Add(New Hashtable)
        End Function

        ''' <summary>
        ''' Writes the row at the cursor as an INSERT or an UPDATE, chosen by _DBaction. Any other
        ''' action does nothing. A non-empty returnMode also fills _returnValue. For that,
        ''' _returnValue must already hold a column name, and it is replaced by a value.
        ''' </summary>
        Function update(Optional ByVal returnMode As String = "")

            Try
                ' A cursor beyond the list, such as at eof, ends the response with the cursor
                ' value.
                _DR = _datarows.Item(_RC)
            Catch ex As Exception
                _context.Response.Write("EOF: " & _RC)
                _context.Response.End()
                Return Nothing
            End Try

            Dim Fields As New System.Text.StringBuilder
            If _DBaction = "Insert" Then
                Dim command As OleDbCommand
                'what is the table name
                Dim TableStr As String = _commandText
                ' This search is for "from" without spaces, so it also matches the word inside a
                ' column name such as "fromdate" if that comes first.
                Dim StartPosNo As Object = InStr(1, _commandText, "from", CompareMethod.Text)
                ' Mid is 1-based. For "select * from t where" "from" sits at 10, +5 gives 15 (the
                ' "t"), the next space is 16, and Mid(text, 15, 1) is "t".
                StartPosNo = StartPosNo + 5
                Dim EndPosNo As Object = InStr(CInt(StartPosNo), _commandText, " ", CompareMethod.Text)
                ' With no space after the name, the end is one past the last character, so the
                ' name runs to the end.
                If EndPosNo = 0 Then EndPosNo = Len(_commandText) + 1
                If StartPosNo > 0 Then
                    TableStr = Mid(_commandText, CInt(StartPosNo), (EndPosNo - StartPosNo))
                End If
                _tableName = " " & TableStr

                Fields.Append("Insert INTO " & _tableName & " (")

                ' The column list, the placeholders and the parameters come from three passes over
                ' the same Hashtable, which is not changed in between. Its order therefore stays
                ' the same and the three stay aligned.
                Dim enum_ As IDictionaryEnumerator = _DR.GetEnumerator()
                Dim i As Integer
                Try
                    i = 0 'counts the fields written, so a comma goes before all but the first
                    While enum_.MoveNext()
                        ' DBNull fields are left out of the statement entirely, so the database
                        ' supplies their defaults.
                        If Not IsDBNull(_DR(enum_.Key).value) Then
                            If i > 0 Then
                                Fields.Append(", ")
                            End If
                            Fields.Append(enum_.Key)
                            i = i + 1
                        End If
                    End While
                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write("SQL: " & Fields.ToString)
                    _context.Response.End()
                    Return False
                End Try

                enum_.Reset()
                Fields = Fields.Append(" ) VALUES ( ")
                i = 0 'counts the values written, so a comma goes before all but the first
                If _connectionString = Nothing Then
                    _connectionString = _context.Application("connectionString")
                End If

                While enum_.MoveNext()
                    If Not IsDBNull(_DR(enum_.Key).value) Then
                        If i > 0 Then
                            Fields.Append(", ")
                        End If
                        ' OleDb binds parameters by position in both forms. Fields name="A" and
                        ' age=DBNull give "Insert INTO  t (name ) VALUES ( ?)" with one parameter.
                        If DBType() <> "ACCESS" Then
                            Fields.Append("?")
                        Else
                            Fields.Append("@" & enum_.Key)
                        End If
                        i = i + 1
                    End If
                End While

                Fields.Append(")")

                'Create the DB Connection
                Dim connection = New OleDbConnection(_connectionString)

                'Open the DB Connection
                Try
                    connection.Open()
                Catch ex As Exception
                    _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                    _context.Response.End()
                End Try

                'Create the command object
                command = New OleDbCommand(Fields.ToString, connection)

                enum_.Reset()

                While enum_.MoveNext()
                    If Not IsDBNull(_DR(enum_.Key).value) Then
                        ' Parameters are added in the same order and under the same null test as
                        ' the columns above.
                        command.Parameters.Add(New OleDbParameter(enum_.Key.ToString, _DR(enum_.Key).value))
                    End If
                End While

                'Execute the Insert Command
                Try
                    command.ExecuteNonQuery()
                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write("SQL: " & Fields.ToString)
                    _context.Response.End()
                End Try

                'get last index
                If returnMode <> "" Then
                    Fields.Length = 0
                    ' Reads the largest value of the column named by _returnValue from the table,
                    ' for example an identity just inserted. The result then replaces
                    ' _returnValue.
                    Fields.Append("select max(" & _returnValue & ") as returnValue from " & _tableName)
                    command = New OleDbCommand(Fields.ToString, connection)

                    Try
                        _returnValue = command.executeScalar
                    Catch ex As Exception
                        _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                        _context.Response.Write("SQL: " & Fields.ToString)
                        _context.Response.End()
                    End Try
                End If

                connection.Close()

            ElseIf _DBaction = "Update" Then

                Dim command As OleDbCommand
                'what is the table name
                Dim TableStr As Object = _commandText
                Dim StartPosNo, EndPosNo As Object
                StartPosNo = InStr(_commandText, "where", CompareMethod.Text)
                EndPosNo = InStr(_commandText, "order by", CompareMethod.Text)
                If EndPosNo = 0 Then EndPosNo = Len(_commandText) + 1
                If StartPosNo > 0 Then
                    TableStr = Mid(_commandText, CInt(StartPosNo), (EndPosNo - StartPosNo))
                End If

                ' The key value comes from the current row through the default property, with a
                ' missing or null value passed as DBNull. It binds to the final ? of the WHERE
                ' clause.
                Dim keyValue As Object = Me.dataRows(_PrimaryKey)
                If keyValue Is Nothing Then keyValue = DBNull.Value
                _Where = " WHERE " & _PrimaryKey & "=?"

                TableStr = _commandText
                StartPosNo = InStr(1, _commandText, "from", CompareMethod.Text)
                StartPosNo = StartPosNo + 5
                EndPosNo = InStr(CInt(StartPosNo), _commandText, " ", CompareMethod.Text)
                If EndPosNo = 0 Then EndPosNo = Len(_commandText) + 1
                If StartPosNo > 0 Then
                    TableStr = Mid(_commandText, CInt(StartPosNo), (EndPosNo - StartPosNo))
                End If
                _tableName = " " & TableStr

                If Me._connectionString = Nothing Then
                    _connectionString = _context.Application("connectionString")
                End If

                'Create the DB Connection
                Dim connection = New OleDbConnection(_connectionString)

                Fields.Length = 0
                ' Each field whose itemData update flag is True adds "name=? ," or "name=@name,".
                ' Fields name and age give "UPDATE   t SET name=? ,age=? ,", and the last comma is
                ' then cut.
                Fields.Append("UPDATE  " & _tableName & " SET ")
                Dim enum_ As IDictionaryEnumerator = _DR.GetEnumerator()
                Dim i As Integer

                Try
                    i = 1 'used to know when to exit *important
                    While enum_.MoveNext

                        If _DR(enum_.Key).update = True Then
                            If DBType() <> "ACCESS" Then
                                Fields.Append(enum_.Key & "=? ,")
                            Else
                                Fields.Append(enum_.Key & "=@" & enum_.Key & ",")
                            End If
                        End If

                    End While
                    'remove trailing comma
                    Fields.Remove(Fields.Length - 1, 1)

                    'get return back
                    If returnMode <> "" Then
                        ' _returnValue is used as a field name here and replaced with that field's
                        ' value from the row.
                        _returnValue = _DR(_returnValue).value
                    End If

                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write("SQL: " & Fields.ToString)
                    _context.Response.End()
                    Return False
                End Try

                'add where clause
                If _Where <> "" Then Fields.Append(_Where)
                'Open the DB Connection
                Try
                    connection.Open()
                Catch ex As Exception
                    _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                    _context.Response.End()
                End Try

                'Create the command object
                command = New OleDbCommand(Fields.ToString, connection)

                'add parameters for access
                enum_ = _DR.GetEnumerator()

                ' A fresh enumerator over the unchanged Hashtable gives the same order as the SET
                ' list. The key parameter is added last to match the closing ?.
                While enum_.MoveNext
                    If _DR(enum_.Key).update = True Then
                        command.Parameters.Add(New OleDbParameter(enum_.Key.ToString, _DR(enum_.Key).value))
                    End If
                End While
                enum_ = Nothing

                'primary key value for the where clause
                command.Parameters.Add(New OleDbParameter(_PrimaryKey, keyValue))

                Try
                    command.ExecuteNonQuery()
                    command.dispose()
                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write(Fields.ToString)
                    _context.Response.End()
                End Try

                connection.Close()
                Fields = Nothing
            End If
        End Function

        ''' <summary>
        ''' Deletes the database row whose primary key matches the row at the cursor. The loaded row
        ''' stays in _datarows.
        ''' </summary>
        Function delete()
            'Be aware that this function should not be very professionaly writen
            'It does work but needs to be improved
            _DR = _datarows.Item(_RC)
            Dim command
            'what is the table name
            Dim TableStr As Object = _commandText
            Dim StartPosNo, EndPosNo As Object

            Dim keyValue As Object = Me.dataRows(_PrimaryKey)
            If keyValue Is Nothing Then keyValue = DBNull.Value
            _Where = " WHERE " & _PrimaryKey & "=?"
            TableStr = _commandText
            StartPosNo = InStr(1, _commandText, "from", CompareMethod.Text)
            StartPosNo = StartPosNo + 5
            EndPosNo = InStr(CInt(StartPosNo), _commandText, " ", CompareMethod.Text)
            If EndPosNo = 0 Then EndPosNo = Len(_commandText) + 1
            If StartPosNo > 0 Then
                TableStr = Mid(_commandText, CInt(StartPosNo), (EndPosNo - StartPosNo))
            End If
            _tableName = " " & TableStr

            ' With _tableName " t" and key id the statement is "DELETE FROM  t WHERE id=?".
            Dim Sql As String = "DELETE FROM " & _tableName
            If _Where <> "" Then Sql = Sql & _Where

            If _connectionString = Nothing Then
                _connectionString = _context.Application("connectionString")
            End If

            Dim connection = New OleDbConnection(_connectionString)

            'open connection
            Try
                connection.Open()
            Catch ex As Exception
                _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                _context.Response.End()
            End Try

            command = New OleDbCommand(Sql, connection)
            command.Parameters.Add(New OleDbParameter(_PrimaryKey, keyValue))
            ' There is no handler here, so a failed delete raises its exception to the caller and
            ' the connection is not closed.
            command.ExecuteNonQuery()
            connection.Close()
        End Function

        ''' <summary>
        ''' Setting the key before open stops open from reading the schema. It also stops the
        ''' FullPropeties column list from being filled.
        ''' </summary>
        Public Property PrimaryKey() As String
            Get
                Return _PrimaryKey
            End Get
            Set(ByVal Value As String)
                _PrimaryKey = Value
            End Set
        End Property

        Public Property Where() As String
            Get
                Return _Where
            End Get

            Set(ByVal Value As String)
                _Where = Value
            End Set
        End Property

        ''' <summary>
        ''' Option Compare Text makes = ignore case, so "update" here matches the "Update" stored by
        ''' the setter.
        ''' </summary>
        Public Property editMode() As Boolean
            Get
                If _DBaction = "update" Then
                    Return True
                Else
                    Return False
                End If

            End Get
            Set(ByVal Value As Boolean)
                If Not Value Then
                    _DBaction = ""
                Else
                    _DBaction = "Update"
                End If

            End Set
        End Property

        ''' <summary>
        ''' A value of 0 turns paging off and loads every row. Above 0, open loads one page and runs
        ''' a COUNT query first.
        ''' </summary>
        Public Property PageSize() As Integer
            Get
                Return _PageSize
            End Get
            Set(ByVal Value As Integer)
                _PageSize = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter clamps and stores the value. Read before a paged open, while _PagesCount is
        ''' still 0, it resets the page to 0.
        ''' </summary>
        Public Property CurrentPage() As Integer
            Get
                If _CurrentPage > _PagesCount Then _CurrentPage = _PagesCount
                Return _CurrentPage
            End Get
            Set(ByVal Value As Integer)
                _CurrentPage = Value
            End Set
        End Property

        ''' <summary>
        ''' Enumerates column name to itemData entries. They exist only after an open with
        ''' FullPropeties that also looked up the key.
        ''' </summary>
        Public ReadOnly Property FieldEnumarator() As System.Collections.IDictionaryEnumerator
            Get
                Return _TableInformation.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Returns the row Hashtable at the cursor. An index outside the list ends the response
        ''' with the error.
        ''' </summary>
        ReadOnly Property Rows() As Hashtable
            Get
                Dim Hash As Hashtable
                Try
                    Hash = _datarows.Item(_RC)
                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.End()
                End Try
                Return Hash
            End Get
        End Property

        ''' <summary>
        ''' A name not in the table gives Nothing from the Hashtable, and IsDBNull(Nothing) is
        ''' False, so Nothing is returned through the first branch.
        ''' </summary>
        ReadOnly Property FieldInformation(ByVal field_id As String) As itemData
            Get
                Try
                    If Not IsDBNull(_TableInformation.Item(field_id.ToString)) Then
                        Return _TableInformation.Item(field_id.ToString)
                    Else
                        Return Nothing
                    End If

                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write("Field: " & field_id)
                    _context.Response.End()
                End Try

            End Get
        End Property

        ''' <summary>
        ''' The getter turns DBNull into Nothing. A column missing from the row yields Nothing, and
        ''' reading .value on it fails, ending the response with the field name.
        ''' </summary>
        Default Property dataRows(ByVal key As String) As Object
            Get
                Try

                    If Not IsDBNull(_datarows.Item(_RC)(key).value) Then
                        Return _datarows.Item(_RC)(key).value
                    Else
                        Return Nothing
                    End If

                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write("Field: " & key)
                    _context.Response.End()
                End Try

            End Get
            Set(ByVal value As Object)

                ' A new itemData replaces or joins the row, so flags set on the old entry are not
                ' kept.
                Dim data As New itemData("")
                data.key = key
                data.value = value

                Try

                    If _DBaction = "Update" Then
                        ' Assigning through the indexer adds the key or replaces it, so in edit
                        ' mode any field name is accepted.
                        _datarows.Item(_RC)(key) = data

                    ElseIf _DBaction = "Insert" Or _DBaction = "" Then
                        ' Hashtable.Add throws on an existing key. Setting a loaded column after
                        ' an open without edit mode ends the response instead of changing the
                        ' value.
                        _datarows.Item(_RC).add(key, data)
                    End If

                Catch ex As Exception
                    _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                    _context.Response.Write(key & ":" & value & ":" & _RC & "<BR>")
                    _context.Response.End()
                End Try

            End Set
        End Property

        ''' <summary>
        ''' Item and field both pass straight to the default property; field is read-only.
        ''' </summary>
        Property Item(ByVal key As String) As Object
            Get
                Return dataRows(key)
            End Get
            Set(ByVal value As Object)
                dataRows(key) = value
            End Set
        End Property

        ReadOnly Property field(ByVal key As String) As Object
            Get
                Return dataRows(key)
            End Get
        End Property

        Property tableName() As String
            Get
                Return _tableName
            End Get
            Set(ByVal Value As String)
                _tableName = Value
            End Set
        End Property

        Property connectionString() As String
            Get
                Return _connectionString
            End Get
            Set(ByVal Value As String)
                _connectionString = Value
            End Set
        End Property

        ''' <summary>
        ''' The cursor can be set to any value. Out-of-range positions only surface when Rows,
        ''' dataRows, update or delete read the row.
        ''' </summary>
        Property RC() As Integer
            Get
                Return _RC
            End Get
            Set(ByVal Value As Integer)
                _RC = Value
            End Set
        End Property

        Property commandText() As String
            Get
                Return _commandText
            End Get
            Set(ByVal Value As String)
                _commandText = Value
            End Set
        End Property

        Function movefirst()
            _RC = 0
        End Function

        ''' <summary>
        ''' Paged mode stops at _ActualRecords and unpaged mode at _recordcount. The cursor can rest
        ''' one step past the last row, where eof is True.
        ''' </summary>
        Function movenext()
            If _PageSize > 0 And _RC < _ActualRecords Then
                _RC = _RC + 1
            ElseIf _PageSize = 0 And _RC < _recordcount Then
                _RC = _RC + 1
            End If
        End Function

        ''' <summary>
        ''' Clears the SQL, key, return value and column details so the next open starts over.
        ''' _datarows becomes Nothing until open or data supplies a list. Connection string, page
        ''' settings and _DBaction are kept.
        ''' </summary>
        Function close()
            _commandText = ""
            _datarows = Nothing
            _PrimaryKey = ""
            _returnValue = ""
            _TableInformation.Clear()
        End Function

        ''' <summary>
        ''' Runs a statement that returns no rows through ExecuteScalar and discards the result. It
        ''' then clears _commandText so the next call uses its own argument.
        ''' </summary>
        Function execute(Optional ByVal commandtext As String = "")
            If _connectionString = Nothing Then
                _connectionString = _context.Application("connectionString")
            End If

            ' If _commandText still holds earlier SQL, for example after open, that SQL runs
            ' instead of the argument.
            If _commandText = "" Then
                _commandText = commandtext
            End If

            Dim connection = New OleDbConnection(_connectionString)

            'Open the DB Connection
            Try
                connection.Open()
            Catch ex As Exception
                _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                _context.Response.End()
            End Try

            'Create the command object
            Dim command = New OleDbCommand(_commandText, connection)

            'execute
            Try
                command.ExecuteScalar()
            Catch ex As Exception
                _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                _context.Response.Write("SQL: " & _commandText)
                _context.Response.End()
            End Try

            command.Connection.Close()
            _commandText = ""
        End Function

        ''' <summary>
        ''' Returns the first column of the first row as a String. The connection string is the
        ''' argument first, then the instance value, then application state.
        ''' </summary>
        Function getResult(ByVal commandtext As String, Optional ByVal connectionString As String = Nothing) As String

            Dim result As String = ""
            If connectionString = Nothing AndAlso _connectionString = Nothing Then
                connectionString = _context.Application("connectionString")
            ElseIf connectionString = Nothing Then
                connectionString = _connectionString
            End If
            ' Unlike getReader and execute, the argument always replaces _commandText.
            Me._commandText = commandtext

            Dim connection As New OleDbConnection(connectionString)

            'Open the DB Connection
            Try
                connection.Open()
            Catch ex As Exception
                _context.Response.Write("Error: Connection Failed." & "<BR>" & ex.Message)
                _context.Response.End()
                Return Nothing
            End Try

            'Create the command object
            Dim command As New OleDbCommand(_commandText, connection)

            'execute
            Try
                result = command.ExecuteScalar()
            Catch ex As Exception
                _context.Response.Write("An Error Occured: " & ex.ToString & "<BR>")
                _context.Response.Write("SQL: " & Me._commandText)
                _context.Response.End()
                ' A failed query returns the empty starting value.
                Return result
            End Try

            command.Connection.Close()
            connection.Dispose()
            command.Dispose()
            Me._commandText = ""
            ' close also discards loaded rows, the key and the column details. Calling this during
            ' a loop over rows leaves nothing to read.
            Me.close()

            Return result
        End Function

    End Class

End Namespace
