' FTP client of the update wizard: one logged-in control connection to host:port whose folders are taken relative
' to remotePath; transfers in binary, passive (EPSV).
' Any FTP error reply or broken transfer throws IO.IOException.
Public Class MJftp
    Private ReadOnly host As String
    Private ReadOnly client As Net.Sockets.TcpClient
    Private ReadOnly reader As IO.StreamReader
    Private ReadOnly writer As IO.StreamWriter
    Private ReadOnly root As String

    Public Sub New(ByVal host As String, ByVal remotePath As String, ByVal user As String, ByVal password As String, ByVal port As Integer)
        Me.host = host
        client = New Net.Sockets.TcpClient(host, port)
        reader = New IO.StreamReader(client.GetStream())
        writer = New IO.StreamWriter(client.GetStream())
        writer.NewLine = vbCrLf
        writer.AutoFlush = True
        Reply()
        Command("USER " & user)
        Command("PASS " & password)
        Command("TYPE I")
        Command("CWD " & remotePath)
        root = Split(Command("PWD"), """")(1).TrimEnd("/"c)
    End Sub

    ' The server's reply, the last line of a multi-line one.
    Private Function Reply() As String
        Dim line As String
        Do
            line = reader.ReadLine()
            If line Is Nothing Then Throw New IO.IOException("FTP connection closed")
        Loop Until line Like "### *"
        If line.StartsWith("4") OrElse line.StartsWith("5") Then Throw New IO.IOException(line)
        Return line
    End Function

    Private Function Command(ByVal text As String) As String
        writer.WriteLine(text)
        Return Reply()
    End Function

    ' A passive data connection on which the server answers text (MLSD, RETR ...).
    Private Function Open(ByVal text As String) As Net.Sockets.TcpClient
        Dim data As New Net.Sockets.TcpClient(host, CInt(Split(Command("EPSV"), "|")(3)))
        Command(text)
        Return data
    End Function

    ' relPath: "" or "a/b", relative to remotePath.
    Public Sub ChangeDirectory(ByVal relPath As String)
        Command("CWD " & root & "/" & relPath)
    End Sub

    ' The current folder's entries, one line each: "<DIR> name" for a folder, "yyyyMMddHHmmss name" (modified, UTC)
    ' for a file; then one empty element. Every caller asks for "*.*": all entries are listed.
    Public Function GetFileList(ByVal mask As String) As String()
        Dim text As String
        Using data = Open("MLSD")
            text = New IO.StreamReader(data.GetStream()).ReadToEnd()
        End Using
        Reply()
        Dim list As String = ""
        For Each line As String In Split(text, vbCrLf)
            Dim facts As String = LCase(Left(line, InStr(line, " ")))
            Dim name As String = Mid(line, InStr(line, " ") + 1)
            If InStr(facts, "type=dir;") > 0 Then
                list &= "<DIR> " & name & vbCrLf
            ElseIf InStr(facts, "type=file;") > 0 Then
                list &= Left(Split(Split(facts, "modify=")(1), ";")(0), 14) & " " & name & vbCrLf
            End If
        Next
        Return Split(list, vbCrLf)
    End Function

    ' Saves the current folder's file remoteName as localFullPath. The flag is not used.
    Public Sub DownloadFile(ByVal remoteName As String, ByVal localFullPath As String, ByVal flag As Boolean)
        Using data = Open("RETR " & remoteName), file As New IO.FileStream(localFullPath, IO.FileMode.Create)
            data.GetStream().CopyTo(file)
        End Using
        Reply()
    End Sub

    Public Sub CloseConnection()
        Command("QUIT")
        client.Close()
    End Sub
End Class
