Option Compare Text
Imports System.Data.OleDb

Namespace MJIDE
    ' Purpose: the IDE's shared lists and site settings, read from and kept in the main database
    Public Class MJapp

        Private _context As System.Web.HttpContext = System.Web.HttpContext.Current

        ' Purpose: runs one query with its values as parameters; each row comes back as an array of its columns
        Private Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As ArrayList
            Dim rows As New ArrayList
            Dim conn As New OleDbConnection(_context.Application("connectionString"))
            conn.Open()
            Try
                Dim command As New OleDbCommand(sql, conn)
                For Each value As Object In values
                    command.Parameters.Add(New OleDbParameter("?", value))
                Next
                Dim reader As OleDbDataReader = command.ExecuteReader()
                While reader.Read()
                    Dim row(reader.FieldCount - 1) As Object
                    For i As Integer = 0 To reader.FieldCount - 1
                        row(i) = reader.Item(i)
                    Next
                    rows.Add(row)
                End While
                reader.Close()
            Finally
                conn.Close()
            End Try
            Return rows
        End Function

        ' Purpose: fills a list with value/text rows and selects the given value
        Private Sub Fill(ByVal list As DropDownList, ByVal rows As ArrayList, ByVal selected As Object)
            list.Items.Clear()
            For Each row As Object() In rows
                list.Items.Add(New ListItem(row(1) & "", row(0) & ""))
            Next
            Dim item As ListItem = list.Items.FindByValue(selected & "")
            If Not item Is Nothing Then list.SelectedIndex = list.Items.IndexOf(item)
        End Sub

        ' Purpose: keeps the licence values set at run time in drarario_sys, which Application_Start reloads
        Public Sub SaveVariables()
            For Each need As String In New String() {"client_id", "ProductKey", "Installation_id"}
                If Not _context.Application(need) Is Nothing Then
                    Query("delete from drarario_sys where need=?", need)
                    Query("insert into drarario_sys (need, systemvalue) values (?, ?)", need, _context.Application(need) & "")
                End If
            Next
        End Sub

        Public Sub FolderList(ByVal list As DropDownList, ByVal selected As Object, ByVal language_id As Object)
            Fill(list, Query("select info_type, info_type_name from drarario_info_type where site_id=? order by sort", _context.Session("site_id")), selected)
        End Sub

        Public Sub TPLList(ByVal list As DropDownList, ByVal selected As Object)
            Fill(list, Query("select template_id, file_name from drarario_asp_templates order by template_id"), selected)
        End Sub

        Public Sub LanguageList(ByVal list As DropDownList, ByVal selected As Object)
            Fill(list, Query("select language_id, language_name from drarario_languages order by language_id"), selected)
        End Sub

        ' Purpose: the sites, as list items for the IDE's site list (main.aspx lstSites)
        Public Function SiteList() As ArrayList
            Dim items As New ArrayList
            For Each row As Object() In Query("select site_id, site_name from drarario_sites order by site_id")
                items.Add(New ListItem(row(1) & "", row(0) & ""))
            Next
            Return items
        End Function

        ' Purpose: the folders a folder may be put under: the top level and every other folder of the site
        Public Sub ParentList(ByVal list As DropDownList, ByVal selected As Object, ByVal info_type As Object)
            Dim rows As ArrayList = Query("select type_id, info_type_name from drarario_info_type where site_id=? and info_type<>? order by sort", _context.Session("site_id"), Val(info_type & ""))
            rows.Insert(0, New Object() {0, "/"})
            Fill(list, rows, selected)
        End Sub

        Public Sub uploadManagerFolderList(ByVal list As DropDownList, ByVal selected As Object)
            Fill(list, Query("select folder_id, folder_name from drarario_upload_folders where site_id=? order by folder_name", _context.Session("site_id")), selected)
        End Sub

        ' Purpose: the log database files in application_data, the one the session reads selected
        Public Sub DBlist(ByVal list As DropDownList)
            Dim rows As New ArrayList
            For Each file As String In System.IO.Directory.GetFiles(_context.Application("application_data"), "*.mde")
                rows.Add(New Object() {System.IO.Path.GetFileName(file), System.IO.Path.GetFileName(file)})
            Next
            Fill(list, rows, System.IO.Path.GetFileName(Replace(_context.Session("connectionStringLOG") & "", "\", "/")))
        End Sub

        Public Function get_folder_sort(ByVal parent_id As Object) As Integer
            Dim rows As ArrayList = Query("select max(sort) from drarario_info_type where parent_id=? and site_id=?", Val(parent_id & ""), _context.Session("site_id"))
            If IsDBNull(rows(0)(0)) Then Return 1
            Return rows(0)(0) + 1
        End Function

        Public Function get_type_id(ByVal info_type As Object) As Integer
            Dim rows As ArrayList = Query("select type_id from drarario_info_type where info_type=? and site_id=?", Val(info_type & ""), _context.Session("site_id"))
            If rows.Count = 0 Then Return 0
            Return rows(0)(0)
        End Function

        Public Function get_folder_language(ByVal type_id As Object) As Integer
            Dim rows As ArrayList = Query("select language_id from drarario_info_type where type_id=?", Val(type_id & ""))
            If rows.Count = 0 OrElse IsDBNull(rows(0)(0)) Then Return 1
            Return rows(0)(0)
        End Function

        ' Purpose: the IDE works on the chosen site from now on
        Public Sub ChangeSite(ByVal site_id As Object)
            If Query("select site_id from drarario_sites where site_id=?", Val(site_id & "")).Count > 0 Then
                _context.Session("site_id") = Val(site_id & "")
            End If
        End Sub

    End Class
End Namespace
