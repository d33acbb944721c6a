' Part of the stand-in for System.Data.OleDb handing on to SQLite: rewrites the Access (Jet) SQL the CMS sends into SQLite's.
' What the code base sends, and what becomes of it (outside '...' literals only):
'   select [distinct] top n ...      -> select ... LIMIT n        Recordset probe, InfoItem, properties, Visual, chart_IP
'   'a/'&[folder_name]&'.aspx'       -> 'a/'||[folder_name]||...  InfoItem Xlink (a NULL operand gives NULL, not "")
'   [drarario_info.language_id]      -> [drarario_info].[language_id]   InfoItem Xlink
'   #date#                           -> jetdate('date')           reporter.clearData (read as Jet does, month first)
'   convert(datetime,'d/m/y',103)    -> jetdate('d/m/y',103)      default2 clear
'   max(date_x)-min(date_x)          -> julianday difference, in days as Jet's   chart_sessions
'   @name markers                    -> ?                         Recordset INSERT/UPDATE (bound by position)
' SQLite takes as they are: [bracketed] names, COUNT (x), a FROM subquery without alias, RIGHT OUTER JOIN,
' '5' compared with an integer column. Dates are stored and compared as text 'yyyy-MM-dd HH:mm:ss'.
Namespace Global.System.Data.OleDb

    Friend Module JetSql
        Public Const DbDateFormat As String = "yyyy-MM-dd HH:mm:ss"

        Public Function DbDate(ByVal d As Date) As String
            Return d.ToString(DbDateFormat, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function Translate(ByVal sql As String) As String
            Dim rx As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase
            Dim parts() As String = Text.RegularExpressions.Regex.Split(sql, "('(?:[^']|'')*')") ' literals at the odd places
            Dim limit As String = ""
            For i As Integer = 0 To parts.Length - 1 Step 2
                Dim p As String = parts(i)
                If i = 0 Then
                    Dim top As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(p, "^(\s*select\s+(?:distinct\s+)?)top\s+(\d+)\s", rx)
                    If top.Success Then
                        limit = " LIMIT " & top.Groups(2).Value
                        p = top.Groups(1).Value & p.Substring(top.Length)
                    End If
                End If
                p = Text.RegularExpressions.Regex.Replace(p, "#([^#]*)#", "jetdate('$1')")
                p = p.Replace("&", "||")
                p = Text.RegularExpressions.Regex.Replace(p, "\[(\w+)\.(\w+)\]", "[$1].[$2]")
                p = Text.RegularExpressions.Regex.Replace(p, "\bconvert\s*\(\s*datetime\s*,", "jetdate(", rx)
                p = Text.RegularExpressions.Regex.Replace(p, "\b(max|min)\s*\(\s*(\w*date\w*)\s*\)\s*-\s*(max|min)\s*\(\s*(\w*date\w*)\s*\)", "(julianday($1($2))-julianday($3($4)))", rx)
                p = Text.RegularExpressions.Regex.Replace(p, "@\w+", "?")
                parts(i) = p
            Next
            Return String.Concat(parts) & limit
        End Function
    End Module

    ' jetdate(text) reads a Jet #date# (month first); jetdate(text, 103) reads day first. Gives 'yyyy-MM-dd HH:mm:ss', or NULL.
    <Mono.Data.Sqlite.SqliteFunction(Name:="jetdate", Arguments:=-1, FuncType:=Mono.Data.Sqlite.FunctionType.Scalar)>
    Friend Class JetDateFunction
        Inherits Mono.Data.Sqlite.SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim culture As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            If args.Length > 1 AndAlso args(1).ToString() = "103" Then culture = New Globalization.CultureInfo("en-GB")
            Dim d As Date
            If Date.TryParse(args(0).ToString(), culture, Globalization.DateTimeStyles.None, d) Then Return JetSql.DbDate(d)
            Return DBNull.Value
        End Function
    End Class

End Namespace
