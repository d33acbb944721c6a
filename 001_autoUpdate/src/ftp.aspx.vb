Option Strict Off
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Web.UI

''' <summary>
''' Page that, when the request carries a fileName value, impersonates the account stored in
''' application state and downloads that one file from the update FTP server into the application
''' root if the remote copy is newer. It then writes script into the response that tells the parent
''' frame to request the next file.
''' </summary>
Public Class ftp

    Inherits System.Web.UI.Page
     ''' <summary>
     ''' Logon type and provider passed to the native logon call in ImpersonateUser.
     ''' </summary>
     Private LOGON32_LOGON_INTERACTIVE As Int32 = 2
    Private LOGON32_PROVIDER_DEFAULT As Int32 = 0

    ''' <summary>
    ''' Holds the impersonation started by ImpersonateUser for the rest of the request; Page_Unload
    ''' undoes it, so the page runs under the logged-on account until unload.
    ''' </summary>
    Private moImpersonationContext As WindowsImpersonationContext

    ''' <summary>
    ''' Releases the raw token handles once they have been duplicated or wrapped in a
    ''' WindowsIdentity.
    ''' </summary>
    Private Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Logs the account on, duplicates its token, wraps the duplicate in a WindowsIdentity and
    ''' starts impersonating it. It returns False when either native call returns 0. Any exception
    ''' is rethrown as a plain Exception with a prefixed message, so callers lose the original
    ''' exception type.
    ''' </summary>
    Public Function ImpersonateUser(ByVal userName As String, _
          ByVal domain As String, _
          ByVal password As String) As Boolean


        Dim tokenHandle As New IntPtr(0)
        Dim dupeTokenHandle As New IntPtr(0)
        Try
            Dim returnValue As Integer = LogonUser( _
                userName, _
                domain, _
                password, _
                LOGON32_LOGON_INTERACTIVE, _
                LOGON32_PROVIDER_DEFAULT, _
                tokenHandle)

            If returnValue = 0 Then
                Return False
            End If

            returnValue = DuplicateToken(tokenHandle, 2, dupeTokenHandle)
            ' The logon token is closed before the duplicate result is checked, so it is released
            ' on both the success and failure paths.
            CloseHandle(tokenHandle)

            If returnValue = 0 Then
                Return False
            End If
            ' The identity is built before the duplicate handle is closed; closing it first would
            ' give the constructor an invalid handle.
            Dim newId As New WindowsIdentity(dupeTokenHandle)
            CloseHandle(dupeTokenHandle)
            moImpersonationContext = newId.Impersonate()

            If (moImpersonationContext Is Nothing) Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Throw New Exception("Error Occured in ImpersonateUser() : " & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Both paths go through GetFullPath, so ".." segments are resolved before comparing. A
    ''' trailing separator is added to the root, so "C:\app" does not match "C:\app2\x". Example:
    ''' base "C:\site" and candidate "C:\site\..\x.dll" resolve to "C:\x.dll", which does not start
    ''' with "c:\site\", so the result is False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Dim root As String = IO.Path.GetFullPath(baseFolder)
        If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            root &= IO.Path.DirectorySeparatorChar
        End If
        Dim full As String = IO.Path.GetFullPath(candidate)
        Return full.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(root.ToLower(System.Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Recursively mirrors a remote FTP folder into the local folder mapped from trailfolder. Files
    ''' are downloaded as the listing is read, and directory names are collected and recursed into
    ''' afterwards.
    ''' </summary>
    Function getFolder(ByVal folderPath As String, ByVal trailfolder As String)

        Dim subfolders() As String
        Dim fl1
        Dim tmp_filename As String
        Dim i As Integer
        Dim fl() As String
        Dim fields
        Dim mirror As MJftp

        mirror = New MJftp("203.0.113.10", folderPath, "mirroruser", "<FTP_MIRROR_PASSWORD>", 21)

        ReDim subfolders(-1)
        fl = mirror.GetFileList("*.*")
        ' The loop ends at Length - 2, so the last listing entry is never examined.
        For i = 0 To fl.Length - 2
            If (InStr(fl(i), "<DIR>", CompareMethod.Text) = 0) Then
                ' For a file entry the name is taken as the text between the first and second
                ' spaces.
                fields = Split(fl(i), " ", -1, CompareMethod.Binary)
                If fields.length > 0 Then tmp_filename = Trim(fields(1))
                Response.Write("Saving file..." & tmp_filename & "<BR>")
                Response.Flush()
                mirror.DownloadFile(tmp_filename, Server.MapPath(trailfolder & "/" & tmp_filename), True)
            Else
                ' For a directory entry the name is the trimmed text after the "<DIR>" marker.
                fields = Split(fl(i), "<DIR>", -1, CompareMethod.Binary)
                If fields.length > 0 Then tmp_filename = Trim(fields(1))
                ' A slot is added for every directory entry, even when the name is empty, in which
                ' case the slot stays Nothing.
                ReDim Preserve subfolders(subfolders.GetUpperBound(0) + 1)
                If Len(tmp_filename) > 0 Then subfolders(subfolders.GetUpperBound(0)) = tmp_filename
            End If
        Next
        ' Subfolders are handled only after the whole listing, so each level's files arrive before
        ' its children. The remote path and the local path are extended by the same name.
        For i = 0 To subfolders.GetUpperBound(0)
            Response.Write("Getting folder content...." & i & " **** " & trailfolder & folderPath & "/" & subfolders(i) & "<BR>")
            Response.Flush()
            getFolder(folderPath & "/" & subfolders(i), trailfolder & "/" & subfolders(i))
        Next
        Return fl1

    End Function


    Private Sub Page_Unload(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        If Not moImpersonationContext Is Nothing Then moImpersonationContext.Undo()
    End Sub

    ''' <summary>
    ''' Handles at most one file per request, given as fileName in the form
    ''' "relative\path\name^date". The parent page drives the sequence by calling getFile again.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Server.ScriptTimeout = 99999
        Dim auth As Boolean = ImpersonateUser(Application("ftp_user"), ".", Application("ftp_passowrd"))

        Dim updateServer As MJftp


        Dim RootFolder As String
        Dim maxfiles As Int32
        Dim LastFileIndex As Int32
        Dim target_folder As String
        Dim target As String
        Dim fl As String
        Dim up As New autoUpdate.il.co.drarario.au.au
        Dim Retries As Int32
        Dim filename As String
        Dim i As Integer
        Dim fileParts
        Dim targetFileDate As Date
        Dim sourceFileDate As Date
        Dim completed As Boolean
        Dim Errors As Boolean
        Dim download_percent As Decimal
        Dim progress_counter As Decimal

        RootFolder = "/"

        maxfiles = 20
        LastFileIndex = Session("LastFileIndex")


        target_folder = "iChange.NET"

        Retries = 1
        completed = True
        Errors = False
        fl = Request("fileName")

        ' With an empty or missing fileName the page writes nothing.
        If fl <> "" Then
            progress_counter += download_percent
            updateServer = New MJftp(Application("ftpserver"), target_folder, Application("ftp_user"), Application("ftp_passowrd"), Application("ftpserverport"))
            fileParts = Split(fl, "^")
            ' The date after "^" is parsed with the en-US culture, so its day and month order does
            ' not depend on the server's culture.
            sourceFileDate = Date.Parse(fileParts(1), New System.Globalization.CultureInfo("en-US", True), Globalization.DateTimeStyles.NoCurrentDateDefault)
            Dim pathParts
            pathParts = Split(fileParts(0), "\", -1, CompareMethod.Text)
            filename = pathParts(UBound(pathParts))
            ' Example: "\bin\x.dll" splits into filename "x.dll" and target "\bin\", which becomes
            ' "/bin/" and then "bin" once the first and last characters are dropped. "\x.dll"
            ' gives target "/", which becomes "".
            target = Left(fileParts(0), Len(fileParts(0)) - Len(filename))
            target = Replace(target, "\", "/", 1, -1, CompareMethod.Binary)
            If target = "/" Then
                target = ""
            Else
                target = Left(target, Len(target) - 1)
                target = Right(target, Len(target) - 1)
            End If

            If IO.File.Exists(Server.MapPath(Application("approot") & "/" & target) + "\" + filename) Then
                targetFileDate = IO.File.GetLastWriteTime(Server.MapPath(Application("approot") & "/" & target) + "\" + filename)
            Else
                ' A missing local file gets an early date, so the download goes ahead for any
                ' later source date.
                targetFileDate = CDate("01/01/1900 00:00:00")
            End If

            ' DateDiff counts hour boundaries crossed. With a local time of 10:00, a remote 10:59
            ' gives 0 and the file is skipped, while 11:00 gives 1 and it is downloaded. The
            ' resolved local path must also lie under approot.
            If DateDiff(DateInterval.Hour, targetFileDate, sourceFileDate) > 0 AndAlso _
                IsInsideFolder(Server.MapPath(Application("approot") & "/"), Server.MapPath(Application("approot") & "/" & target) + "\" + filename) Then
                updateServer.ChangeDirectory(target)
                Response.Write("<script> obj=parent.document.getElementById(""filename"");" & vbCrLf)
                ' JavaScriptStringEncode keeps quotes or backslashes in a name from ending the
                ' script string literal.
                Response.Write("obj.value=obj.value +'" & HttpUtility.JavaScriptStringEncode(target & "/" & filename) & "\r\n';" & vbCrLf)
                If Retries > 1 Then
                    Response.Write(" obj.value=obj.value +'" & HttpUtility.JavaScriptStringEncode(filename) & " Retry #" & Retries & "\r\n';" & vbCrLf)
                End If
                Response.Write(" </script> ")
                Response.Flush()
                If Not IO.Directory.Exists(Server.MapPath(Application("approot") & "/" & target)) Then
                    IO.Directory.CreateDirectory(Server.MapPath(Application("approot") & "/" & target))
                End If
                ' A successful download resets Retries to 1 and ends the loop. Each IOException
                ' raises Retries, and once it reaches 10 the next failure clears completed, for 10
                ' attempts in all. Other exceptions are not caught here.
                Do
                Try
                    updateServer.DownloadFile(filename, Server.MapPath(Application("approot") & "/" & target) + "\" + filename, False)
                    Retries = 1
                Catch e1 As IO.IOException

                    If Retries < 10 Then
                        i -= 1
                        Retries += 1
                        progress_counter -= download_percent

                    Else
                        completed = False
                        Response.Write("<script> obj.value=obj.value +'" & HttpUtility.JavaScriptStringEncode(filename) & " could not be downloaded\r\n';</script>" & vbCrLf)
                    End If
                End Try
                Loop While Retries > 1 And completed
            End If
            ' The connection is closed whether or not a download was attempted.
            updateServer.CloseConnection()
            LastFileIndex = i

            Session("LastFileIndex") = LastFileIndex
            Response.Write("<script>")
            ' When Errors is True, the parent frame gets a final message, which warns of missing
            ' files if completed is False, plus 100% progress and a visible finish control.
            ' Otherwise parent.getFile() is called so the parent requests the next file.
            If Errors = True Then
                If completed = True Then
                    Response.Write(" parent.document.all(""filename"").value='Update Complete';" & vbCrLf)
                Else
                    Response.Write(" parent.document.all(""filename"").value='Update Complete, some files may be missing, try running the wizard again later.';" & vbCrLf)
                End If
                Response.Write("parent.document.all(""progress"").width=""100%"";" & vbCrLf)
                Response.Write("parent.document.all(""percent"").value=""100%"";" & vbCrLf)
                Response.Write("parent.document.all(""finish"").style.display=""inline"";" & vbCrLf)
            Else
                Session("LastFileIndex") = LastFileIndex
                Response.Write("parent.getFile();" & vbCrLf)
            End If
            Response.Write(" </script> ")
            Response.Flush()

        End If
    End Sub

End Class
