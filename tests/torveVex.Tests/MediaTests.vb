Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

' The image bank, the photo editor and the colour palette, through the admin pages under /IC/.
Public Class MediaTests
    Implements IClassFixture(Of ManagerHost)

    ''' <summary>
    ''' The fixture host is shared by all MediaTests, so each test makes its own folder and file
    ''' names.
    ''' </summary>
    Private ReadOnly host As SiteHost

    Public Sub New(ByVal fixture As ManagerHost)
        host = fixture
    End Sub

    ' An image of one colour; a black square in the top right corner when corner is set.
    Private Shared Function MakeImage(ByVal w As Integer, ByVal h As Integer, ByVal c As Color, Optional ByVal jpeg As Boolean = False, Optional ByVal corner As Integer = 0) As Byte()
        ' With corner 0 the black rectangle has no size and nothing is drawn; for w 40 and corner
        ' 10 it covers x 30 to 39 and y 0 to 9.
        Using b As New Bitmap(w, h), g As Graphics = Graphics.FromImage(b), s As New MemoryStream
            g.Clear(c)
            g.FillRectangle(Brushes.Black, w - corner, 0, corner, corner)
            b.Save(s, If(jpeg, Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png))
            Return s.ToArray()
        End Using
    End Function

    Private Function Img(ByVal name As String) As Bitmap
        ' A Bitmap opened from a file holds that file until disposed, so callers wrap it in Using.
        Return New Bitmap(Path.Combine(host.Site, "SiteImages", name))
    End Function

    Private Function LastId(ByVal table As String, ByVal where As String) As Integer
        ' The folder table's key is folder_id and the other tables use material_id; max gives the
        ' newest row matching where.
        Return CInt(host.Scalar("select max(" & If(table = "drarario_materials_folders", "folder_id", "material_id") & ") from " & table & " where " & where))
    End Function

    Private Function NewFolder(ByVal name As String) As Integer
        ' The name goes into the query string without encoding, so the names used here are plain
        ' words.
        host.Request("/IC/folder_new.aspx?validate=1&folder_id=0&folder_name=" & name)
        Return LastId("drarario_materials_folders", "folder_name='" & name & "'")
    End Function

    ' A browser's multipart post of the page's form: its view state, the given file fields and the button.
    Private Function Upload(ByVal url As String, ByVal button As String, ByVal files As List(Of Object())) As String
        ' A new GUID per post keeps the boundary from appearing inside the image bytes.
        Dim boundary As String = "tvx" & Guid.NewGuid().ToString("N")
        Dim body As New MemoryStream
        ' Each part is the boundary line, the Content-Disposition header (name, plus filename and
        ' Content-Type for files), a blank line, the data and a closing CRLF.
        Dim part = Sub(head As String, data As Byte())
                       Dim h As Byte() = Encoding.UTF8.GetBytes("--" & boundary & vbCrLf & "Content-Disposition: form-data; name=" & head & vbCrLf & vbCrLf)
                       body.Write(h, 0, h.Length)
                       body.Write(data, 0, data.Length)
                       body.Write(New Byte() {13, 10}, 0, 2)
                   End Sub
        ' The page is fetched first for its __VIEWSTATE, which the postback needs; the attribute
        ' value is HTML-encoded, so it is decoded before sending.
        Dim state As String = Regex.Match(host.Request(url).Body, "name=""__VIEWSTATE""[^>]*value=""([^""]*)""").Groups(1).Value
        part("""__VIEWSTATE""", Encoding.UTF8.GetBytes(WebUtility.HtmlDecode(state)))
        For Each f In files
            ' Each entry holds the field name, the file name and the bytes.
            part("""" & f(0) & """; filename=""" & f(1) & """" & vbCrLf & "Content-Type: application/octet-stream", f(2))
        Next
        ' btnUpload carries the button's text, "Upload" or "Replace", which decides the action.
        part("""btnUpload""", Encoding.UTF8.GetBytes(button))
        ' The closing boundary ends with "--".
        Dim last As Byte() = Encoding.UTF8.GetBytes("--" & boundary & "--" & vbCrLf)
        body.Write(last, 0, last.Length)
        Dim req As HttpWebRequest = CType(WebRequest.Create("http://127.0.0.1:" & host.Port & url), HttpWebRequest)
        req.Method = "POST"
        ' Sharing the host's cookies keeps this post in the same session as the host's other
        ' requests.
        req.CookieContainer = host.Cookies
        req.ContentType = "multipart/form-data; boundary=" & boundary
        Using s = req.GetRequestStream()
            body.WriteTo(s)
        End Using
        Using resp = req.GetResponse(), r As New StreamReader(resp.GetResponseStream())
            Return r.ReadToEnd()
        End Using
    End Function

    ' uploadwindow's ten file fields, the unused ones empty as a browser sends them; pairs of name and bytes.
    Private Function UploadImages(ByVal folder As Integer, ByVal ParamArray pairs() As Object) As String
        Dim files As New List(Of Object())
        For i As Integer = 0 To 9
            ' For example, three pairs fill File0 to File2, and File3 to File9 go out with an
            ' empty filename and no bytes.
            If i * 2 < pairs.Length Then files.Add({"File" & i, pairs(i * 2), pairs(i * 2 + 1)}) Else files.Add({"File" & i, "", New Byte() {}})
        Next
        Return Upload("/IC/uploadwindow.aspx?folder_id=" & folder, "Upload", files)
    End Function

    <Fact>
    Public Sub FoldersAreCreatedMovedAndDeleted()
        Dim trips As Integer = NewFolder("Trips")
        Dim rome As Integer = NewFolder("Rome")
        ' Moving Rome under Trips must set its parent_id and show it after Trips' item in the
        ' returned tree.
        Dim tree As String = host.Request("/IC/image_bank_folders.aspx?mode=move_folder&folder_id=" & rome & "&new_folder_id=" & trips).Body
        Assert.Equal(trips, CInt(host.Scalar("select parent_id from drarario_materials_folders where folder_id=" & rome)))
        Assert.Matches("id=""item_" & trips & """.*>Rome</a>", tree)
        tree = host.Request("/IC/image_bank_folders.aspx?mode=delete_folder&folder_id=" & trips).Body
        Assert.DoesNotContain(">Trips</a>", tree)
    End Sub

    <Fact>
    Public Sub UploadedImagesAreSavedUnderFreeNamesThumbedAndListed()
        Dim folder As Integer = NewFolder("Uploads")
        ' The empty middle pair is a blank field between two filled ones.
        Dim result As String = UploadImages(folder, "sea.png", MakeImage(120, 80, Color.Blue), "", New Byte() {}, "hill.jpg", MakeImage(30, 90, Color.Green, True))
        Assert.Contains("top.Image_bank.imagesPanel", result)
        Assert.Contains("name=""imagesPanel""", host.Request("/IC/image_bank.aspx").Body)
        ' A second sea.png does not overwrite the first; it is saved as sea[1].png, making three
        ' rows in the folder.
        UploadImages(folder, "sea.png", MakeImage(10, 10, Color.Red))
        Assert.Equal(3L, host.Scalar("select count(*) from drarario_editor_materials where owner_id=1 and site_id=1 and folder_id=" & folder))
        Using t = Img("thumbs/sea.png"), u = Img("thumbs/hill.jpg"), s = Img("sea[1].png")
            ' Each thumbnail here has its longer side scaled to 60: 120x80 gives 60x40 and 30x90
            ' gives 20x60.
            Assert.Equal(New Size(60, 40), t.Size)
            Assert.Equal(New Size(20, 60), u.Size)
            Assert.Equal(10, s.Width)
        End Using
        Dim list As String = host.Request("/IC/images_panel.aspx?folder_id=" & folder).Body
        Assert.Contains("src='/SiteImages/thumbs/hill.jpg'", list)
        Assert.Contains("src='/SiteImages/sea[1].png' width='10'", list)
    End Sub

    <Fact>
    Public Sub OnlyTheOwnersImagesAreMovedAndDeleted()
        Dim folder As Integer = NewFolder("Moves")
        UploadImages(folder, "m1.png", MakeImage(8, 8, Color.Red), "m2.png", MakeImage(8, 8, Color.Red), "m3.png", MakeImage(8, 8, Color.Red))
        ' A row owned by user 2 is added straight to the table to check that the pages leave it
        ' alone.
        host.Scalar("insert into drarario_editor_materials (file_name, site_id, owner_id, folder_id) values ('m4.png', 1, 2, " & folder & ")")
        Dim m1 = LastId("drarario_editor_materials", "file_name='m1.png'"), m2 = LastId("drarario_editor_materials", "file_name='m2.png'")
        Dim m3 = LastId("drarario_editor_materials", "file_name='m3.png'"), m4 = LastId("drarario_editor_materials", "file_name='m4.png'")
        host.Request("/IC/images_panel.aspx?mode=move&folder_id=0&material_id=" & m1)
        ' Of the two comma-separated ids, only m2 moves; m4 belongs to another owner and stays in
        ' the folder.
        host.Request("/IC/images_panel.aspx?mode=move&folder_id=0&material_id=" & m2 & "," & m4)
        Assert.Equal(2L, host.Scalar("select count(*) from drarario_editor_materials where folder_id=0 and material_id in (" & m1 & "," & m2 & ")"))
        Assert.Equal(CLng(folder), host.Scalar("select folder_id from drarario_editor_materials where material_id=" & m4))
        host.Request("/IC/images_panel.aspx?mode=delete&material_id=" & m3)
        host.Request("/IC/images_panel.aspx?mode=delete&material_id=" & m4)
        ' Only m4's row survives the two deletes.
        Assert.Equal(1L, host.Scalar("select count(*) from drarario_editor_materials where material_id in (" & m3 & "," & m4 & ")"))
        ' Deleting m3 also removes its file and its thumbnail.
        Assert.False(File.Exists(Path.Combine(host.Site, "SiteImages", "m3.png")) OrElse File.Exists(Path.Combine(host.Site, "SiteImages", "thumbs", "m3.png")))
    End Sub

    <Fact>
    Public Sub ReplacedFileGetsANewThumbnail()
        UploadImages(NewFolder("Replace"), "old.png", MakeImage(20, 20, Color.Red))
        Dim id As Integer = LastId("drarario_editor_materials", "file_name='old.png'")
        ' The replacement keeps the stored name old.png but takes the new 60x120 content, so the
        ' thumbnail becomes 30x60.
        Dim result As String = Upload("/IC/uploadwindowReplace.aspx?material_id=" & id, "Replace", New List(Of Object()) From {New Object() {"oFile", "new.png", MakeImage(60, 120, Color.Blue)}})
        Assert.Contains("image_properties_S.aspx?material_id=" & id, result)
        Using b = Img("old.png"), t = Img("thumbs/old.png")
            Assert.Equal(New Size(60, 120), b.Size)
            Assert.Equal(New Size(30, 60), t.Size)
        End Using
    End Sub

    <Fact>
    Public Sub PropertiesAndPreviewShowTheImage()
        UploadImages(NewFolder("Props"), "props.png", MakeImage(50, 30, Color.Red))
        Dim id As Integer = LastId("drarario_editor_materials", "file_name='props.png'")
        Dim props As String = host.Request("/IC/image_properties_S.aspx?material_id=" & id).Body
        Assert.Contains("src='/SiteImages/thumbs/props.png'", props)
        ' The size is shown as width x height.
        Assert.Contains("50 x 30", props)
        Assert.Contains("src='/SiteImages/props.png' width='50' height='30'", host.Request("/IC/IMGpreview.aspx?material_id=" & id).Body)
    End Sub

    <Fact>
    Public Sub PhotoIsRotatedCroppedLabelledUndoneAndSaved()
        ' A 40x20 white image with a black 10x10 square at x 30 to 39, y 0 to 9.
        UploadImages(NewFolder("Edit"), "edit.png", MakeImage(40, 20, Color.White, False, 10))
        Dim q As String = "?material_id=" & LastId("drarario_editor_materials", "file_name='edit.png'")
        Assert.Contains("photo.aspx" & q, host.Request("/IC/photoShop.aspx" & q).Body)
        ' Turning clockwise makes it 20x40 and moves the square to x 10 to 19, y 30 to 39.
        host.Request("/IC/RotatePhoto.aspx" & q & "&Rotation=90CW")
        Assert.Contains("20 x 40", host.Request("/IC/photo.aspx" & q).Body)
        ' left;height;top;width: the black corner, at the bottom right once turned
        host.Request("/IC/CropPhoto.aspx" & q & "&properties=10px;10px;30px;10px")
        Assert.Contains("10 x 10", host.Request("/IC/photo.aspx" & q).Body)
        ' The first option of the fontName select on PhotoActions is a font the server offers.
        Dim font As String = Regex.Match(host.Request("/IC/PhotoActions.aspx").Body, "fontName""[^>]*>\s*<option[^>]*value=""([^""]*)""").Groups(1).Value
        ' The text goes at left 4, white on a red background.
        host.Request("/IC/applyText.aspx" & q & "&ORGSTR=I&top=0px&left=4px&XFontSize=8&XfontColor=FFFFFF&XfontBGColor=FF0000&XfontName=" & Uri.EscapeDataString(font))
        ' Stage 3 follows rotate (1) and crop (2); pixel 5,9 lies under the red background, while
        ' pixel 0,9, left of the box, is still black.
        Using b = Img("temp/edit_3.png")
            Assert.Equal(255, b.GetPixel(5, 9).R)
            Assert.NotEqual(255, b.GetPixel(0, 9).R)
        End Using
        ' Stepping back one stage makes photo.aspx show stage 2 again.
        host.Request("/IC/history.aspx" & q & "&move=-1")
        Assert.Contains("/temp/edit_2.png", host.Request("/IC/photo.aspx" & q).Body)
        host.Request("/IC/SavePhoto.aspx" & q)
        Using b = Img("edit.png"), t = Img("thumbs/edit.png")
            ' The saved file is the cropped, all-black stage, which shows that the undone text
            ' stage was not saved; the thumbnail is rebuilt with width 60.
            Assert.Equal(New Size(10, 10), b.Size)
            Assert.Equal(0, b.GetPixel(5, 5).R)
            Assert.Equal(60, t.Width)
        End Using
    End Sub

    <Fact>
    Public Sub ResizeFiltersAndOverlayEachWriteTheNextStage()
        UploadImages(NewFolder("Tools"), "tools.png", MakeImage(20, 20, Color.White), "mark.png", MakeImage(4, 4, Color.Red))
        Dim q As String = "?material_id=" & LastId("drarario_editor_materials", "file_name='tools.png'")
        host.Request("/IC/photoShop.aspx" & q)
        ' properties gives width;height, so stage 1 is 30x10.
        host.Request("/IC/resizePhoto.aspx" & q & "&properties=30;10")
        ' The five filters write stages 2 to 6 and the overlay writes stage 7.
        For Each f In {"Invert", "Grayscale", "Sharpen", "Blur", "Transperency"}
            host.Request("/IC/FilterPhoto.aspx" & q & "&FilterName=" & f)
        Next
        host.Request("/IC/applyimage.aspx" & q & "&BackImage=mark.png&Left=1&Top=2")
        Using live = Img("tools.png"), resized = Img("temp/tools_1.png"), inverted = Img("temp/tools_2.png"), last = Img("temp/tools_7.png")
            ' The live file stays white until a save; the stages exist only under temp.
            Assert.Equal(255, live.GetPixel(5, 5).G)
            Assert.Equal(New Size(30, 10), resized.Size)
            Assert.Equal(0, inverted.GetPixel(5, 5).G)
            ' The red mark is placed at Left 1, Top 2 of stage 7.
            Assert.Equal(Color.Red.ToArgb(), last.GetPixel(1, 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub SharpenAndBlurWorkFromTheUnchangedPixels()
        Dim stripe As Byte()
        ' A grey image at 128 with a black column one pixel wide at x 10.
        Using b As New Bitmap(20, 20), g As Graphics = Graphics.FromImage(b), s As New MemoryStream
            g.Clear(Color.FromArgb(128, 128, 128))
            g.FillRectangle(Brushes.Black, 10, 0, 1, 20)
            b.Save(s, Imaging.ImageFormat.Png)
            stripe = s.ToArray()
        End Using
        UploadImages(NewFolder("Sharpen"), "stripe.png", stripe)
        Dim q As String = "?material_id=" & LastId("drarario_editor_materials", "file_name='stripe.png'")
        host.Request("/IC/photoShop.aspx" & q)
        host.Request("/IC/FilterPhoto.aspx" & q & "&FilterName=Sharpen")
        host.Request("/IC/FilterPhoto.aspx" & q & "&FilterName=Blur")
        Using sharp = Img("temp/stripe_1.png"), blur = Img("temp/stripe_2.png")
            ' Row 10, x 8 to 13, after Sharpen: the column's neighbours go to 255 and the column
            ' stays 0.
            Assert.Equal("128 255 0 255 128 128", String.Join(" ", Enumerable.Range(8, 6).Select(Function(x) sharp.GetPixel(x, 10).R)))
            ' The expected numbers fit horizontal weights of 0.2, 0.6 and 0.2: at x 10, 0.2×255 +
            ' 0.6×0 + 0.2×255 = 102. The equal 179 on both sides shows each pixel is computed from
            ' the input; had x 10 already been changed to 102, x 11 would come out as 199.
            Assert.Equal("153 179 102 179 153 128", String.Join(" ", Enumerable.Range(8, 6).Select(Function(x) blur.GetPixel(x, 10).R)))
        End Using
    End Sub

    <Fact>
    Public Sub NameWithSeveralDotsIsPreviewedAndLabelled()
        UploadImages(NewFolder("Dots"), "my.trip.png", MakeImage(60, 30, Color.White))
        Dim q As String = "?material_id=" & LastId("drarario_editor_materials", "file_name='my.trip.png'")
        ' The preview must keep the whole name, dots included.
        Assert.Contains("src='/SiteImages/my.trip.png' width='60' height='30'", host.Request("/IC/IMGpreview.aspx" & q).Body)
        host.Request("/IC/photoShop.aspx" & q)
        Dim font As String = Regex.Match(host.Request("/IC/PhotoActions.aspx").Body, "fontName""[^>]*>\s*<option[^>]*value=""([^""]*)""").Groups(1).Value
        ' Two lines of "I", placed at the top left.
        host.Request("/IC/applyText.aspx" & q & "&ORGSTR=" & Uri.EscapeDataString("I" & vbCrLf & "I") & "&top=0px&left=0px&XFontSize=8&XfontColor=FFFFFF&XfontBGColor=FF0000&XfontName=" & Uri.EscapeDataString(font))
        ' the text's box is as wide as its longest line
        Using b = Img("temp/my.trip_1.png")
            ' Pixel 3,20 lies under the red box, where green is 0; pixel 15,20 lies past the box
            ' and keeps the white image's 255.
            Assert.Equal(0, b.GetPixel(3, 20).G)
            Assert.Equal(255, b.GetPixel(15, 20).G)
        End Using
    End Sub

    <Fact>
    Public Sub FileRecordKeepsItsTextFields()
        Dim f As New torveVex.MelvoLio.Mfile
        f.file_name = "report.pdf"
        f.file_title = "Report"
        f.date_entered = "2024-05-01 10:00:00"
        f.password = "secret"
        ' Each text field reads back exactly the string assigned to it.
        Assert.Equal("report.pdf Report 2024-05-01 10:00:00 secret", f.file_name & " " & f.file_title & " " & f.date_entered & " " & f.password)
    End Sub

    <Fact>
    Public Sub UneditedPhotoIsSavedAsACopy()
        Dim folder As Integer = NewFolder("Copies")
        UploadImages(folder, "copyme.png", MakeImage(12, 12, Color.Red))
        Dim id As Integer = LastId("drarario_editor_materials", "file_name='copyme.png'")
        host.Request("/IC/photoShop.aspx?material_id=" & id)
        ' Saving an unedited photo with Copy=true makes a new row and file, copyme[1].png, in the
        ' same folder, and redirects to that copy's photo page.
        Dim saved = host.Request("/IC/SavePhoto.aspx?Copy=true&material_id=" & id)
        Dim copy As Integer = LastId("drarario_editor_materials", "file_name='copyme[1].png' and folder_id=" & folder)
        Assert.EndsWith("photo.aspx?material_id=" & copy, saved.Location)
        ' Opening the thumbnail proves it exists, since the Bitmap constructor throws for a
        ' missing file.
        Using b = Img("copyme[1].png"), t = Img("thumbs/copyme[1].png")
            Assert.Equal(12, b.Width)
        End Using
    End Sub

    <Fact>
    Public Sub PaletteColoursAreAddedListedAndDeleted()
        ' Requesting the page with a colour adds that colour to the palette.
        host.Request("/IC/select_color_inside.aspx?color=FF0000")
        Assert.Contains("View('00FF00')", host.Request("/IC/select_color_inside.aspx?color=00FF00").Body)
        Dim red As Object = host.Scalar("select color_id from drarario_colors_picker where color_hex='FF0000' and site_id=1")
        Dim list As String = host.Request("/IC/select_color_inside.aspx?mode=delete&color_id=" & red.ToString()).Body
        Assert.DoesNotContain("FF0000", list)
        ' The list is still drawn after the delete, with delete links for the colours that remain.
        Assert.Contains("deleteColor('", list)
    End Sub

    <Fact>
    Public Sub AServerPageIsNotSavedInTheImagesFolder()
        Dim folder As Integer = NewFolder("Pages")
        Dim result As String = UploadImages(folder, "notes.aspx", Encoding.UTF8.GetBytes("notes"), "pic.png", MakeImage(8, 8, Color.Red))
        ' The .aspx file is refused with a message, while the image sent alongside it is still
        ' saved, so it alone appears in the folder.
        Assert.Contains("notes.aspx: this file type cannot be uploaded", result)
        Assert.False(File.Exists(Path.Combine(host.Site, "SiteImages", "notes.aspx")))
        Assert.Equal("pic.png", host.Scalar("select group_concat(file_name) from drarario_editor_materials where folder_id=" & folder))
    End Sub
End Class
