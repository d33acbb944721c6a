Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.Xml

' The SOAP services _Upload.asmx and getData.asmx, called as a SOAP 1.1 client calls them, with page snapshots on.
Public Class ServicesTests
    Implements IClassFixture(Of ServicesTests.Server)

    ''' <summary>
    ''' Shared by all tests in the class, with CreateMHT set to True so that AddSearchResults also
    ''' saves page snapshots.
    ''' </summary>
    Public Class Server
        Implements IDisposable
        Public ReadOnly Host As New SiteHost("CreateMHT", "True")
        Public Sub Dispose() Implements IDisposable.Dispose
            Host.Dispose()
        End Sub
    End Class

    Private ReadOnly host As SiteHost
    ''' <summary>
    ''' Appended to the parameters of every call that must pass the credential check.
    ''' </summary>
    Private Const Admin As String = "<email>admin@example.com</email><password>admin</password>"

    Public Sub New(ByVal fixture As Server)
        host = fixture.Host
    End Sub

    ' Posts a SOAP envelope and answers the method's Result element text (Nothing when the answer has none).
    Private Function Soap(ByVal service As String, ByVal method As String, ByVal params As String) As String
        ' Uses a bare HttpWebRequest on the host's port rather than Request, so no cookies are
        ' sent.
        Dim req As HttpWebRequest = CType(WebRequest.Create("http://127.0.0.1:" & host.Port & "/" & service), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "text/xml; charset=utf-8"
        req.Headers("SOAPAction") = """http://services.example/" & method & """"
        ' params is placed into the envelope unescaped, so callers must pass well-formed XML
        ' fragments.
        Dim data As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" &
            method & " xmlns=""http://services.example"">" & params & "</" & method & "></soap:Body></soap:Envelope>")
        Using stream = req.GetRequestStream()
            stream.Write(data, 0, data.Length)
        End Using
        Dim doc As New XmlDocument
        ' GetResponse throws on an error status such as a SOAP fault, so any fault fails the
        ' calling test instead of returning Nothing.
        Using resp = req.GetResponse()
            doc.Load(resp.GetResponseStream())
        End Using
        ' The answer element is the method name plus Result, in the service namespace. When it is
        ' absent, Item(0) is Nothing.
        Dim result As XmlNode = doc.GetElementsByTagName(method & "Result", "http://services.example").Item(0)
        Return If(result Is Nothing, Nothing, result.InnerText)
    End Function

    <Fact>
    Public Sub FoldersTreeAndNewFolderAnswerTheFoldersAsXmlAndBothServicesGiveWsdl()
        host.Scalar("insert into drarario_materials_folders (folder_id, folder_name, parent_id, site_id) values (1, 'Photos', 0, 1), (2, 'Logos', 1, 1), (3, 'Misc', 0, 1), (4, 'R&D', 3, 1)")
        ' The folders nest by parent_id, so 2 sits under 1 and 4 under 3. The name R&D must come
        ' back with its ampersand escaped.
        Dim tree As String = "<root><folder folder_id=""1"" name=""Photos""><folder folder_id=""2"" name=""Logos""></folder></folder><folder folder_id=""3"" name=""Misc""><folder folder_id=""4"" name=""R&amp;D""></folder></folder></root>"
        Assert.Equal(tree, Soap("_Upload.asmx", "foldersTree", ""))
        ' NewFolder with no parameters must answer the same tree.
        Assert.Equal(tree, Soap("_Upload.asmx", "NewFolder", ""))
        Assert.Contains("<s:element name=""SaveImage"">", host.Request("/_Upload.asmx?WSDL").Body)
        Assert.Contains("<s:element name=""AddSearchResults"">", host.Request("/getData.asmx?WSDL").Body)
    End Sub

    <Fact>
    Public Sub SaveImageStoresFileThumbnailAndRowUnderAFreeNameAndRefusesAWrongPassword()
        Dim gif As Byte()
        Using bmp As New Bitmap(120, 80), buffer As New MemoryStream
            bmp.Save(buffer, Imaging.ImageFormat.Gif)
            gif = buffer.ToArray()
        End Using
        Dim params As String = "<imgdata>" & Convert.ToBase64String(gif) & "</imgdata><filename>logo.gif</filename>"
        ' The two identical uploads both return no Result text. The test then expects one of them
        ' as logo[1].gif and two material rows.
        Assert.Null(Soap("_Upload.asmx", "SaveImage", params & Admin & "<folder_id>2</folder_id>"))
        Assert.Null(Soap("_Upload.asmx", "SaveImage", params & Admin & "<folder_id>2</folder_id>"))
        ' A wrong password must be refused with a message. The row count below stays 2, so nothing
        ' is stored.
        Assert.Equal("Invalid email or password", Soap("_Upload.asmx", "SaveImage", params & "<email>admin@example.com</email><password>wrong</password><folder_id>2</folder_id>"))
        ' An .aspx file name must be refused, and the assertion below checks that no such file was
        ' written.
        Assert.Equal("File type not allowed", Soap("_Upload.asmx", "SaveImage", "<imgdata>" & Convert.ToBase64String(Encoding.UTF8.GetBytes("notes")) & "</imgdata><filename>notes.aspx</filename>" & Admin & "<folder_id>2</folder_id>"))
        Dim images As String = Path.Combine(host.Site, "SiteImages")
        Assert.False(File.Exists(Path.Combine(images, "notes.aspx")))
        Assert.Equal(gif, File.ReadAllBytes(Path.Combine(images, "logo[1].gif")))
        Using thumb As Image = Image.FromFile(Path.Combine(images, "thumbs", "logo[1].gif"))
            ' The thumbnail of the 120 by 80 image must be 60 by 40, which is half size with the
            ' same proportions.
            Assert.Equal(New Size(60, 40), thumb.Size)
        End Using
        ' The same file name is used twice, yet both uploads must be kept as rows.
        Assert.Equal(2L, host.Scalar("select count(*) from drarario_editor_materials"))
        Assert.Equal("1,2", host.Scalar("select owner_id || ',' || folder_id from drarario_editor_materials where file_name = 'logo[1].gif'"))
    End Sub

    <Fact>
    Public Sub AddSearchResultsStoresPagesOfASiteWithSnapshotsAndRefusesAWrongPassword()
        Dim site As String = "http://127.0.0.1:" & host.Port
        Dim serial As String = Soap("getData.asmx", "AddSearchResults", "<content>Home</content><url>" & site & "/mainpage.aspx</url><keywords>home</keywords>" & Admin)
        ' The second and third posts share a URL. Only one row may remain for it, holding the
        ' later content and keywords, About us and us.
        Soap("getData.asmx", "AddSearchResults", "<content>About</content><url>" & site & "/pages/home/1/1/2.aspx</url><keywords>about</keywords>" & Admin)
        Soap("getData.asmx", "AddSearchResults", "<content>About us</content><url>" & site & "/pages/home/1/1/2.aspx</url><keywords>us</keywords>" & Admin)
        ' A wrong password must answer False, and the stored results below show it added no row.
        Assert.Equal("False", Soap("getData.asmx", "AddSearchResults", "<content>X</content><url>" & site & "/x.aspx</url><keywords></keywords><email>admin@example.com</email><password>wrong</password>"))
        ' Three accepted posts for one host must give a single site row, whose domain is the host
        ' and port.
        Assert.Equal("127.0.0.1:" & host.Port, host.Scalar("select group_concat(domainName) from drarario_km_sites"))
        Assert.Equal(site & "/mainpage.aspx|Home|home|1;" & site & "/pages/home/1/1/2.aspx|About us|us|1",
                     host.Scalar("select group_concat(url || '|' || content || '|' || keywords || '|' || site_id, ';') from (select * from drarario_km_results order by serial)"))
        ' Scalar returns a number, while the service returns text, hence ToString.
        Assert.Equal(host.Scalar("select serial from drarario_km_results where content = 'Home'").ToString(), serial)
        ' The snapshot is saved as mht/serial.mht, named by the serial that AddSearchResults
        ' returned.
        Dim snapshot As String = File.ReadAllText(Path.Combine(host.Site, "mht", serial & ".mht"))
        Assert.Contains("Content-Location: " & site & "/mainpage.aspx" & vbCrLf & vbCrLf & "<html>", snapshot)
        Assert.Contains("<p>Welcome to the demo site.</p>", snapshot)
        Dim part As String = "Content-Type: image/gif" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & "Content-Location: " & site & "/SiteImages/page1.gif" & vbCrLf & vbCrLf
        ' Takes what follows the image part's headers. Base64 text never contains '-', so the
        ' first "--" is the next boundary, which ends the image data.
        Dim data As String = snapshot.Substring(snapshot.IndexOf(part) + part.Length)
        Using img As Image = Image.FromStream(New MemoryStream(Convert.FromBase64String(data.Substring(0, data.IndexOf("--")))))
            Assert.Equal(Imaging.ImageFormat.Gif, img.RawFormat)
        End Using
    End Sub
End Class
