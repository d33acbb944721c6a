Option Compare Text

Public Class iChangeGlobal
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    'Required by the Web Form Designer
    Private components As System.ComponentModel.IContainer

    Private _context As System.Web.HttpContext = System.Web.HttpContext.Current
    Public _manager_id As String = ""
    Private _info_id As String
    Public _site_id

    Private _license_validation As Boolean
    Private _Culture As String
    Private Shared _iChangePages As Hashtable = Hashtable.Synchronized(New Hashtable)

#Region "PagesCache"
    Public Shared Property iChangePages(ByVal key As String) As String
        Set(ByVal value As String)
            SyncLock _iChangePages.SyncRoot
                If Not _iChangePages.Contains(key) Then
                    _iChangePages.Add(key, value)
                Else
                    _iChangePages.Item(key) = value
                End If
            End SyncLock
        End Set
        Get
            Return CType(_iChangePages.Item(key), String)
        End Get
    End Property

    Public Shared Function PageExists(ByVal key As String) As Boolean
        Return _iChangePages.ContainsKey(key)
    End Function

    Public Shared Sub ClearCache(ByVal key As String)
        _iChangePages.Remove(key)
    End Sub

    Public Shared Sub ClearCache()
        _iChangePages.Clear()
    End Sub

#End Region

#Region "DomainAuthrization"
    Public ReadOnly Property license_validation() As Boolean
        Get
            Return _license_validation
        End Get
    End Property
    Public ReadOnly Property active_domain() As Boolean
        Get
            Return _license_validation
        End Get
    End Property
#End Region

#End Region

#Region "Global Events"
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Form Designer.
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub
    ' Purpose: Global Sub for events
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Application("SiteUserCount") = 0
        '**************************
        'loading the data base mode defination
        '**************************
        Dim path As String
        Dim approot As String = System.Configuration.ConfigurationSettings.AppSettings("AppRoot")
        Application("approot") = approot
        path = Me.Server.MapPath(approot & "/")
        'Domain Auth.
        Application("activeDomain") = System.Configuration.ConfigurationSettings.AppSettings("activeDomain")
        ' SQL string
        Application("connectionString") = Replace(System.Configuration.ConfigurationSettings.AppSettings("connectionString"), "#path#", path)
        ' load the country file
        Application("connectionStringCountry") = Replace(System.Configuration.ConfigurationSettings.AppSettings("connectionStringCountry"), "#path#", path)
        ' SQL string of log
        Application("connectionStringLOG") = Replace(System.Configuration.ConfigurationSettings.AppSettings("connectionStringLOG"), "#path#", path)
        ' SQL Data Text file
        Application("application_data") = Replace(System.Configuration.ConfigurationSettings.AppSettings("application_data"), "#path#", path)
        '**************************
        'loading the ReseuceManager 
        '*************************
        Dim rm As New System.Resources.ResourceManager("torveVex.gui", System.Reflection.Assembly.GetExecutingAssembly)
        Application("rm") = rm
        '*************************
        ' load the default system values
        Dim rs As New torveVex.TaldaTo.Recordset
        Dim SQLSTR = "select * from drarario_sys"
        rs.open(SQLSTR)
        While Not rs.eof
            If rs.Item("systemvalue") <> "" Then Application.Item(rs.Item("need")) = rs.Item("systemvalue")
            rs.movenext()
        End While
        rs.close()
        SQLSTR = "select object_name,object_string from drarario_material_strings"
        rs.open(SQLSTR)
        While Not rs.eof
            Application.Item(rs.Item("object_name")) = rs.Item("object_string")
            rs.movenext()
        End While
        rs.close()
        rs = Nothing
        Application("images_folder") = System.Configuration.ConfigurationSettings.AppSettings("images_folder")
        Application("thumbs_folder") = System.Configuration.ConfigurationSettings.AppSettings("thumbs_folder")
        Application("temp_folder") = System.Configuration.ConfigurationSettings.AppSettings("temp_folder")
        Application("cache_folder") = Application("approot") & "/" & System.Configuration.ConfigurationSettings.AppSettings("cache_folder")
        Application("TplFolder") = System.Configuration.ConfigurationSettings.AppSettings("TplFolder")
        Application("DefualtChartFile") = System.Configuration.ConfigurationSettings.AppSettings("DefualtChartFile")
        Application("DefualtPieChartFile") = System.Configuration.ConfigurationSettings.AppSettings("DefualtPieChartFile")
        Application("mht_folder") = System.Configuration.ConfigurationSettings.AppSettings("mht_folder")
        'for New Global service  configuration place in web.config
        Application("AuthenticationMode") = System.Configuration.ConfigurationSettings.AppSettings("AuthenticationMode")
        Application("CreateMHT") = System.Configuration.ConfigurationSettings.AppSettings("CreateMHT")

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
        Application("SiteUserCount") = Application("SiteUserCount") - 1
    End Sub
    Public Sub Application_EndRequest(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (Context.Items("info_id") Is Nothing) AndAlso (IsNumeric(Context.Items("info_id")) And Not (Context.Request.Cookies("EditMode") Is Nothing)) Then
            Response.Write("<script language=""javascript"">try{")
            Response.Write("top.document.all(""current_info_id"").value=""" & Context.Items("info_id") & """;top.LeaveMessage('items','GetItemInTree();');")
            Response.Write("top.document.all(""current_info_type"").value=""" & Context.Items("info_type") & """;")
            If Not (Context.Items("DisableEndRequest") = "true") Then
                Response.Write("top.LeaveMessage('items','LoadProperties();');")
            End If
            Response.Write("}catch(e){}")
            Response.Write("try{top.RunMessage(""items"");}catch(e){}")
            Response.Write("<" + "/script>")
        End If
        Context.Response.End()
    End Sub

    Public Sub Application_BeginRequest(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not IsDBNull(Application("site_id")) Then
            _site_id = Application("site_id")
            If Context.Request("edit_mode") <> Nothing Then
                Context.Items("edit_mode") = Context.Request("edit_mode").ToString
            End If
            Dim Culture As String
            If Not Context.Request.Cookies("ManagerCulture") Is Nothing Then
                If Context.Request.Cookies("ManagerCulture").Value <> "" Then
                    Culture = Context.Server.HtmlEncode(Context.Request.Cookies("ManagerCulture").Value)
                Else
                    Culture = "en-GB"
                End If
            Else
                Culture = "en-GB"
            End If

            If Culture = "he-IL" Then
                Context.Items("DIR") = "dir='rtl'"
                Context.Items("GuiDirection") = "rtl"
                Context.Items("TextAlign") = "right"
            Else
                Context.Items("DIR") = ""
                Context.Items("GuiDirection") = "ltr"
                Context.Items("TextAlign") = "left"
            End If

            Context.Items("culture") = Culture


            Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(Culture)
            Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(Culture)
            Dim myproccessor As New MJgenerator.proccessor
            myproccessor.processRequest()
        End If


    End Sub
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("user_id") = 0
        Session("language_id") = 1
        Session("site_id") = Application("site_id")
        Session("connectionStringLOG") = Application("connectionStringLOG")
        Session("InterfaceEncoding") = Application("Encoding")
        ' Fires when the session is started
        Session("AuthenticatedPages") = New Hashtable
        Try
            Dim DebugMode As String = System.Configuration.ConfigurationSettings.AppSettings("DebugMode")
            If DebugMode = "On" Then
                Session("manager_id") = "1"
                Response.Cookies("ManagerCulture").Value = Session("culture")
                Response.Cookies("ManagerCulture").Expires = System.DateTime.Now.AddDays(365)
                Response.Cookies("EditMode").Value = True
                Response.Cookies("EditMode").Expires = System.DateTime.Now.AddDays(1)
            End If
        Catch
        End Try
        'Count the Sessions On the user site
        If Request.Headers("generator") <> "iChange" Then Application("SiteUserCount") = Application("SiteUserCount") + 1
    End Sub
#End Region
End Class
