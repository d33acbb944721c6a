Option Compare Text
Imports System.Data.OleDb

Namespace MJLOG
    ' Purpose: upkeep of the statistics log database
    Public Class DBTasks

        ' Compacts the database the connection string names, in place (fileName is the file that is meant, log.mde).
        Public Sub CompactAccessDB(ByVal connectionString As String, ByVal fileName As String)
            Dim conn As New OleDbConnection(connectionString)
            conn.Open()
            Try
                Dim command As New OleDbCommand("VACUUM", conn)
                command.ExecuteNonQuery()
            Finally
                conn.Close()
            End Try
        End Sub

    End Class
End Namespace
