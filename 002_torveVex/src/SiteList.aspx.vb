Option Compare Text
Public Class SiteList
    Inherits info

    Protected myList As pageControls.ItemList
    Protected UrlList As pageControls.ItemList
    Protected PageList As pageControls.ItemList


    Private _site_id As String = ""

    ''' <summary>
    ''' Takes the site id from the second-to-last "/" segment of the original URL and the serial
    ''' from the segment before it. For example, "/a/7/3/x.aspx" gives serial 7 and site 3. The URL
    ''' needs at least three segments or the index goes out of range.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Dim originalUrl As String = Context.Items("OriginalURL")
        Dim LinkArray, serial
        LinkArray = Split(originalUrl, "/")
        _site_id = LinkArray(UBound(LinkArray) - 1)
        serial = LinkArray(UBound(LinkArray) - 2)

        If Not IsNumeric(_site_id) Then _site_id = "0"
        If Not IsNumeric(serial) Then serial = "0"

        ' PageContent URLs show only PageList, filtered by site and serial. URLs without
        ' LinksDirectory list sites, which forces the site id to 0 and hides UrlList. All other
        ' URLs hide myList.
        If originalUrl.IndexOf("PageContent") <> -1 Then 'Page Content
            PageList.Query = "Select * from drarario_km_results where site_id=" & site_id & " and serial=" & serial
            UrlList.Visible = False
            UrlList.Enabled = False

            myList.Visible = False
            myList.Enabled = False
        ElseIf originalUrl.IndexOf("LinksDirectory") = -1 Then 'Sites list
            _site_id = 0

            UrlList.Visible = False
            UrlList.Enabled = False
        Else 'Pages
            myList.Visible = False
            myList.Enabled = False
        End If

        ' Set in every mode after the branch, so in sites-list mode this query uses site_id 0.
        UrlList.Query = "Select * from drarario_km_results where site_id=" & site_id

        InitializeComponent()
    End Sub


    'Required by the Web Form Designer
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    '*******************

    Protected Property site_id() As String
        Get
            Return _site_id
        End Get
        Set(ByVal Value As String)
            _site_id = Value
        End Set
    End Property

End Class
