' Stand-in for the Windows logon calls ftp.aspx.vb makes to advapi32.dll (LogonUser, DuplicateToken), which Linux
' lacks: every logon is refused (0), so ImpersonateUser returns False and ftp.aspx goes on under the process's
' own identity, as it does on Windows when a logon is refused.
Public Module advapi32
    Public Function LogonUser(ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Integer
        Return 0
    End Function

    Public Function DuplicateToken(ByVal ExistingTokenHandle As IntPtr, ByVal ImpersonationLevel As Integer, ByRef DuplicateTokenHandle As IntPtr) As Integer
        Return 0
    End Function
End Module
