Option Compare Text
Imports System.Security
Imports System.Security.Permissions
Imports System.Collections
Imports System.ComponentModel
Imports System.IO
Imports System.Web
Imports System.Configuration.Install
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports ActiveDs

<RunInstaller(True)> Public Class Installer
    Inherits System.Configuration.Install.Installer

    Public Enum AdsRights As Integer
        int = 0&
        '
        ' Summary:
        '     Modifies the SACL in the object's security descriptor.
        AccessSystemSecurity = &H1000000
        '
        ' Summary:
        '     Lists the children of an object.
        ACtrlDsList = &H4
        '
        ' Summary:
        '     Deletes the object.
        RightDelete = &H10000
        '
        ' Summary:
        '     Performs a control-access right operation. This right can be given or denied
        '     only for objects on which this operation is validly applied.
        DsControlAccess = &H100
        '
        ' Summary:
        '     Creates a child object.
        DsCreateChild = &H1
        '
        ' Summary:
        '     Deletes a child object.
        DsDeleteChild = &H2
        '
        ' Summary:
        '     Deletes an object and its children.
        DsDeleteTree = &H40
        '
        ' Summary:
        '     Lists this object during name resolution.
        DsListObject = &H80
        '
        ' Summary:
        '     Reads data from the object as long as the object is accessible.
        DsReadProp = &H10
        '
        ' Summary:
        '     Performs an operation that is validly applied to the object. This right can
        '     be given or denied only for objects on which this operation is validly applied.
        DsSelf = &H8
        '
        ' Summary:
        '     Writes data to the object as long as the object is accessible.
        DsWriteProp = &H20
        '
        ' Summary:
        '     Grants all rights to the object.
        GenericAll = &H10000000
        '
        ' Summary:
        '     Grants execute rights to the object.
        GenericExecute = &H20000000
        '
        ' Summary:
        '     Grants read rights to the object.
        GenericRead = &H80000000
        '
        ' Summary:
        '     Grants write rights to the object.
        GenericWrite = &H40000000
        '
        ' Summary:
        '     Returns the current contents of the object's security descriptor.
        ReadControl = &H20000
        '
        ' Summary:
        '     Uses the object for synchronization.
        Synchronize = &H100000
        '
        ' Summary:
        '     Modifies the discretionary access control list (DACL) in the object's security
        '     descriptor.
        WriteDac = &H40000
        '
        ' Summary:
        '     Modifies the owner in the object's security descriptor.
        WriteOwner = &H80000
    End Enum

    Private components As IContainer 'Required by the Component Designer


    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        Me.CreateAppRoot()
        MyBase.Install(stateSaver)

    End Sub

    Public Overrides Sub Rollback(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Rollback(stateSaver)
    End Sub

    Public Overrides Sub Uninstall(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Uninstall(stateSaver)
    End Sub

    Public Overrides Sub Commit(ByVal stateSaver As System.Collections.IDictionary)

        Dim vDir As String = Context.Parameters("VDIR")
        Dim port As String = Context.Parameters("PORT")
        Dim Dir As String = Context.Parameters("Dir")
        Dim app_root As String = "/" & vDir
        Dim machine As String
        Dim os As String

        os = GetOSVersion()

        If os = "WinXP" Then
            machine = SystemInformation.ComputerName & "\ASPNET"
        Else
            machine = "NETWORK SERVICE"
        End If

        setPermissions(Dir + "SiteImages", machine, AdsRights.GenericAll)
        setPermissions(Dir + "SiteImages\thumbs", machine, AdsRights.GenericAll)
        setPermissions(Dir + "SiteImages\temp", machine, AdsRights.GenericAll)


        setPermissions(Dir + "application_data", machine, AdsRights.GenericAll)
        setPermissions(Dir + "application_data\db.mdb", machine, AdsRights.GenericAll)
        setPermissions(Dir + "application_data\log.mde", machine, AdsRights.GenericAll)


        Dim openAfterInstallProcess As New System.Diagnostics.Process
        openAfterInstallProcess.EnableRaisingEvents = False
        openAfterInstallProcess.StartInfo.FileName = "iexplore"
        openAfterInstallProcess.StartInfo.Arguments = "http://localhost" & IIf(port = "", "", ":" & port) & app_root & "/default.aspx"
        openAfterInstallProcess.Start()
        MyBase.Commit(stateSaver)

    End Sub

    Private Sub CreateAppRoot()

        Dim webContext As HttpContext
        Dim vDir As String = Context.Parameters("VDIR")
        Dim port As String = Context.Parameters("PORT")
        Dim Dir As String = Context.Parameters("Dir")

        Dim app_root As String = "/" & vDir
        webContext = HttpContext.Current

        Dim FileName As String = Dir + "web.config"
        Dim theReader As System.IO.StreamReader = System.IO.File.OpenText(FileName)
        Dim str_Content As String = theReader.ReadToEnd
        theReader.Close()

        Dim theWriter As System.IO.StreamWriter = New System.IO.StreamWriter(FileName)
        str_Content = str_Content.Replace("<add key=""AppRoot"" value=""""/>", "<add key=""AppRoot"" value=""" + app_root + """/>")
        str_Content = str_Content.Replace("""/SiteImages", """" + app_root + "/SiteImages")
        theWriter.Write(str_Content)
        theWriter.Close()

    End Sub


    Public Function GetOSVersion() As String

        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32NT
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        Return "NT 3.51"
                    Case 4
                        Return "NT 4.0"
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                Return "WinXP"
                            Case 1
                                Return "WinXP"
                            Case 2
                                Return "Win2003"
                        End Select
                    Case Else
                        Return "Unknown"
                End Select
        End Select

    End Function

    Sub setPermissions( _
        ByVal vPath As String, _
        ByVal UserName As String, _
        ByVal desiredRights As AdsRights)


        ' Obtain security descriptor.

        Dim Util As New ADsSecurityUtility()

        Try


            Dim sd As IADsSecurityDescriptor = Util.GetSecurityDescriptor(vPath, ADS_PATHTYPE_ENUM.ADS_PATH_FILE, ADS_SD_FORMAT_ENUM.ADS_SD_FORMAT_IID)
            Dim acl As IADsAccessControlList = sd.DiscretionaryAcl


            ' Check for existing ACE.

            For Each ACE As AccessControlEntry In acl
                If ACE.Trustee.ToLower() = UsERName.ToLower() Then Exit Sub
            Next ACE


            ' Add ACE.

            Dim newACE As AccessControlEntry = New AccessControlEntryClass()
            newACE.Trustee = UsERName
            newACE.AccessMask = desiredRights
            newACE.AceType = ADS_ACETYPE_ENUM.ADS_ACETYPE_ACCESS_ALLOWED
            newACE.AceFlags = ADS_FLAGTYPE_ENUM.ADS_FLAG_OBJECT_TYPE_PRESENT Or _
            ADS_FLAGTYPE_ENUM.ADS_FLAG_INHERITED_OBJECT_TYPE_PRESENT

            acl.AddAce(newACE)
            sd.DiscretionaryAcl = acl
            Util.SetSecurityDescriptor(vPath, ADS_PATHTYPE_ENUM.ADS_PATH_FILE, sd, ADS_SD_FORMAT_ENUM.ADS_SD_FORMAT_IID)
        Finally
            ' Release object from memory.
            [ReleaseComObject](Util)
        End Try

    End Sub


    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New Container
    End Sub

End Class
