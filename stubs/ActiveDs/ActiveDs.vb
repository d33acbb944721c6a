' A stand-in for the Windows ADSI COM types (ActiveDs) the installer calls: ADsSecurityUtility keeps each path's
' access list in memory, so a second grant to the same account is seen; no file's rights change.
Namespace Global.ActiveDs

    Public Enum ADS_PATHTYPE_ENUM
        ADS_PATH_FILE = 1
    End Enum

    Public Enum ADS_SD_FORMAT_ENUM
        ADS_SD_FORMAT_IID = 1
    End Enum

    Public Enum ADS_ACETYPE_ENUM
        ADS_ACETYPE_ACCESS_ALLOWED = 0
    End Enum

    Public Enum ADS_FLAGTYPE_ENUM
        ADS_FLAG_OBJECT_TYPE_PRESENT = 1
        ADS_FLAG_INHERITED_OBJECT_TYPE_PRESENT = 2
    End Enum

    Public Class AccessControlEntry
        Public Trustee As String
        Public AccessMask, AceType, AceFlags As Integer
    End Class

    Public Class AccessControlEntryClass
        Inherits AccessControlEntry
    End Class

    Public Class IADsAccessControlList
        Inherits Generic.List(Of AccessControlEntry)
        Public Sub AddAce(ByVal ace As AccessControlEntry)
            Add(ace)
        End Sub
    End Class

    Public Class IADsSecurityDescriptor
        Public DiscretionaryAcl As New IADsAccessControlList
    End Class

    Public Class ADsSecurityUtility
        Private Shared ReadOnly Descriptors As New Generic.Dictionary(Of String, IADsSecurityDescriptor)

        Public Function GetSecurityDescriptor(ByVal path As String, ByVal pathType As Integer, ByVal format As Integer) As IADsSecurityDescriptor
            If Not Descriptors.ContainsKey(path) Then Descriptors(path) = New IADsSecurityDescriptor
            Return Descriptors(path)
        End Function

        Public Sub SetSecurityDescriptor(ByVal path As String, ByVal pathType As Integer, ByVal sd As IADsSecurityDescriptor, ByVal format As Integer)
            Descriptors(path) = sd
        End Sub
    End Class

End Namespace

' Releasing a COM object: the stand-in's objects are no COM objects (Marshal.ReleaseComObject would refuse them).
Public Module ComRelease
    Public Function ReleaseComObject(ByVal o As Object) As Integer
        Return 0
    End Function
End Module
