Imports torveVex.TaldaTo

' The Recordset rules the jobs rest on, through the OleDb stand-in on a database made from the shipped schema.
Public Class RecordsetTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own uniquely named
    ''' database file.
    ''' </summary>
    Private ReadOnly _db As String = Path.Combine(Path.GetTempPath(), "rs-" & Guid.NewGuid().ToString("N") & ".mdb")
    Private ReadOnly _conn As String

    ''' <summary>
    ''' Builds the database from schema.sql with the sqlite3 tool, then adds folders f1 to f5 in
    ''' site 7. The tests assume these get ids 1 to 5, so the next insert gets id 6.
    ''' </summary>
    Public Sub New()
        SiteHost.Run("bash", "-c ""sqlite3 '" & _db & "' < '" & SiteHost.RepoRoot() & "/002_torveVex/src/application_data/schema.sql'""")
        ' The path's forward slashes become backslashes inside the Jet-style connection string.
        _conn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _db.Replace("/", "\")
        For i As Integer = 1 To 5
            Execute("insert into drarario_upload_folders (folder_name, parent_id, site_id) values ('f" & i & "', 0, 7)")
        Next
    End Sub

    ''' <summary>
    ''' Each statement runs on its own Recordset that holds only the connection string.
    ''' </summary>
    Private Sub Execute(ByVal sql As String)
        Dim rs As New Recordset
        rs.connectionString = _conn
        rs.execute(sql)
    End Sub

    Private Function Result(ByVal sql As String) As String
        Dim rs As New Recordset
        rs.connectionString = _conn
        Return rs.getResult(sql)
    End Function

    ''' <summary>
    ''' PageSize and CurrentPage are set before open, so the read starts at page 2. With 5 rows and
    ''' 2 per page there are 3 pages, page 2 starts at the third row (f3), and recordcount still
    ''' counts all 5 rows.
    ''' </summary>
    <Fact>
    Public Sub OpenWithPagingReadsOnePageAndCountsAll()
        Dim rs As New Recordset
        rs.connectionString = _conn
        rs.PageSize = 2
        rs.CurrentPage = 2
        rs.open("select folder_id, folder_name from drarario_upload_folders where site_id=7 order by folder_name")
        Assert.Equal(5, rs.recordcount)
        Assert.Equal(3.0, rs.PagesCount)
        Assert.Equal("f3", rs("folder_name"))
        rs.movenext()
        Assert.Equal("f4", rs.Item("folder_name"))
    End Sub

    <Fact>
    Public Sub AddNewInsertsTheRowAndGivesItsKeyBack()
        Dim rs As New Recordset
        rs.connectionString = _conn
        ' The select matches no rows and only supplies the columns. The two True flags open it for
        ' adding rows, and FieldInformation then reports each column's .NET type.
        rs.open("select * from drarario_upload_folders where folder_id=0", True, True)
        Assert.Equal("System.String", rs.FieldInformation("folder_name").DataType)
        rs.addnew()
        rs("folder_name") = "new"
        rs("parent_id") = 3
        rs("site_id") = 7
        ' Naming the key column before update(True) makes returnValue hold the new row's key
        ' afterwards: "6", after the five constructor rows.
        rs.returnValue = "folder_id"
        rs.update(True)
        Dim id As String = rs.returnValue
        Assert.Equal("6", id)
        Assert.Equal("new", Result("select folder_name from drarario_upload_folders where folder_id=" & id))
        rs.addnew()
        rs("folder_name") = "no parent"
        ' The second row sets parent_id to DBNull and leaves site_id unset. Reading it back must
        ' give "0", not null.
        rs("parent_id") = DBNull.Value
        rs.update()
        Assert.Equal("0", Result("select parent_id from drarario_upload_folders where folder_name='no parent'"))
    End Sub

    <Fact>
    Public Sub UpdateWritesOnlyTheChangedColumnsOfTheRow()
        Execute("update drarario_upload_folders set parent_id=9 where folder_id=2")
        Dim rs As New Recordset
        rs.connectionString = _conn
        rs.open("select folder_id, folder_name, parent_id from drarario_upload_folders where folder_id=2", True)
        ' The row changes in the database after it was read, from parent 9 to 4. Because update
        ' must write only folder_name, parent_id stays 4 rather than going back to the 9 that was
        ' read, and folder 1 stays untouched.
        Execute("update drarario_upload_folders set parent_id=4 where folder_id=2")
        rs("folder_name") = "renamed"
        rs.update()
        Assert.Equal("renamed", Result("select folder_name from drarario_upload_folders where folder_id=2"))
        Assert.Equal("4", Result("select parent_id from drarario_upload_folders where folder_id=2"))
        Assert.Equal("f1", Result("select folder_name from drarario_upload_folders where folder_id=1"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheCurrentRowOfItsSelect()
        Dim rs As New Recordset
        rs.connectionString = _conn
        rs.open("select * from drarario_upload_folders where folder_id=3")
        rs.delete()
        Assert.Equal("4", Result("select count(*) from drarario_upload_folders"))
        Assert.Equal("0", Result("select count(*) from drarario_upload_folders where folder_id=3"))
        rs = New Recordset
        rs.connectionString = _conn
        ' After folder 3 is gone, this select yields ids 1, 2, 4, 5. movenext lands on 2, so
        ' delete must leave 1,4,5.
        rs.open("select * from drarario_upload_folders where site_id=7 order by folder_id")
        rs.movenext()
        rs.delete()
        Assert.Equal("1,4,5", Result("select group_concat(folder_id) from drarario_upload_folders"))
    End Sub

    <Fact>
    Public Sub ExecuteRunsStatementsAndGetResultReadsOneValue()
        ' The & between the two quoted strings concatenates them, so the stored name must read xy.
        Execute("update drarario_upload_folders set folder_name='x' & 'y' where folder_id=1")
        Assert.Equal("xy", Result("select top 1 folder_name from drarario_upload_folders where site_id=7 order by folder_id"))
        Assert.Equal("5", Result("select max(folder_id) from drarario_upload_folders"))
        Dim other As New Recordset
        ' This connection string points to a file that does not exist. getResult must use the
        ' connection string passed as its second argument instead, and count the 5 rows there.
        other.connectionString = _conn.Replace(".mdb", "-other.mdb")
        Assert.Equal("5", other.getResult("select count(*) from drarario_upload_folders", _conn))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes this test's database file once the test ends.
        File.Delete(_db)
    End Sub
End Class
