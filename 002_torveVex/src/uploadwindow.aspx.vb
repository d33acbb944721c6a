Option Compare Text
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.WEb.UI.WebControls

Public Class uploadwindow
    Inherits iChangePage

    Protected WithEvents File2 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents btnUpload As System.Web.UI.WebControls.Button
    Protected WithEvents File8 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File9 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File3 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File1 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File4 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File5 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File6 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents File7 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents frmConfirmation As System.Web.UI.WebControls.Panel
    Protected WithEvents File0 As System.Web.UI.HtmlControls.HtmlInputFile
    Protected WithEvents lblUploadResult As System.Web.UI.WebControls.Label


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
    ''' Picks a name that is free in pstrPath, so an earlier upload is never overwritten. If "a.jpg"
    ''' exists, it tries "a[1].jpg", then "a[2].jpg", and so on, and returns the first one missing.
    ''' A name that is free comes back unchanged.
    ''' </summary>
    Function AvailableFileName(ByVal pstrPath, ByVal pstrFileName) As String
        'make sure theres no overwite at temp dir
        If System.IO.File.Exists(pstrPath & "\" & pstrFileName) = True Then
            Dim Ext, ret, retStr
            ret = pstrFileName
            Ext = Mid(ret, InStrRev(ret, "."))
            retStr = Replace(ret, Ext, "")

            Dim fileCounter = 0
            Dim santi As System.IO.File
            Do
                fileCounter += 1
            Loop Until System.IO.File.Exists(pstrPath & "\" & retStr & "[" & fileCounter & "]" & Ext) = False
            santi = Nothing
            Return retStr & "[" & fileCounter & "]" & Ext
        Else
            Return pstrFileName
        End If
    End Function
    ''' <summary>
    ''' This runs before btnUpload_Click on a postback, so folder_id is already read from the
    ''' request when the click handler writes it into each new row.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Prerender()
        folder_id = Request("folder_id")
        btnUpload.Text = Application("rm").getString("UPLOAD")
        Me.DataBind()
    End Sub
    Property folder_id As Integer
    ''' <summary>
    ''' Scales the longer side to 60 pixels and keeps the aspect ratio. For example, 800x600 gives
    ''' ratio 0.075 and 60x45. Small images are enlarged too: 30x20 gives 60x40. A side that rounds
    ''' to 0, such as 10 in a 10x2000 image, is raised to 1.
    ''' </summary>
    Function NewthumbSize(ByVal currentwidth, ByVal currentheight)
        'calculate the right size on thumbnail
        Dim ratio As Double
        If currentheight > currentwidth Then
            ratio = 60 / currentheight
        Else
            ratio = 60 / currentwidth
        End If
        Dim siz As System.Drawing.Size = New System.Drawing.Size(currentwidth * ratio, currentheight * ratio)
        If siz.Height < 1 Then
            siz.Height = 1
        End If
        If siz.Width < 1 Then
            siz.Width = 1
        End If

        Return siz
    End Function
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        'Create a folder for the pictures if it doesn't exist.
        Dim images_path As String
        images_path = MapPath(Application("images_folder"))
        Dim thumbs_path As String
        thumbs_path = MapPath(Application("thumbs_folder"))
        'upload the files and get the right info. 
        Dim sql As String
        ' The recordset is opened once before the loop. Each saved file then gets a new row added
        ' to it.
        sql = "SELECT *  FROM drarario_editor_materials WHERE (material_id=0)"
        Dim rs As New TaldaTo.Recordset
        rs.open(sql, False, False)
        Dim filectrl
        Dim i
        Dim refused As String = ""

        ' Walks the controls File0 through File9 by id. An input with no file chosen has an empty
        ' FileName and is skipped.
        For i = 0 To 9
            filectrl = Me.Page.FindControl("File" & i)
            Dim fileName As String = filectrl.PostedFile.FileName
            ' Files that upload.ServerRunsFile flags are not saved. Their name is blanked so the
            ' block below is skipped, and an alert script is collected to send back.
            If upload.ServerRunsFile(fileName) Then
                ' JavaScriptStringEncode escapes the name so it can sit inside the single-quoted
                ' alert text.
                refused &= "<script>alert('" & HttpUtility.JavaScriptStringEncode(Path.GetFileName(fileName)) & ": this file type cannot be uploaded');</script>"
                fileName = ""
            End If
            If fileName <> "" Then

                ' Only the last part of the client-supplied path is kept.
                fileName = Path.GetFileName(fileName)
                ' The free name is chosen before saving, and the thumbnail reuses it, so the image
                ' and its thumbnail share one name.
                fileName = AvailableFileName(images_path, fileName)
                Dim imgPath, imgPassPath As String
                If Not System.IO.Directory.Exists(images_path) Then
                    System.IO.Directory.CreateDirectory(images_path)
                End If
                ' The folder and name are joined with no separator, so the mapped images folder
                ' must already end with one.
                imgPath = images_path & fileName 'strip out the path just incase
                imgPassPath = thumbs_path & fileName
                filectrl.PostedFile.SaveAs(imgPath)
                Dim arr = Split(fileName, ".")
                Dim filextn As String
                ' Only the last three characters are checked. A name must end in one of the four
                ' listed extensions to get a thumbnail. Any other file is still saved and
                ' recorded, just without a thumbnail.
                filextn = Right(fileName, 3)
                Dim newImage As System.Drawing.Image
                Dim newBitmap As Bitmap
                ' Option Compare Text makes these comparisons case-insensitive, so "JPG" matches
                ' "jpg".
                If filextn = "gif" Or filextn = "jpg" Or filextn = "png" Or filextn = "bmp" Then
                    ' The thumbnail is made from the copy just saved to disk.
                    newImage = System.Drawing.Image.FromFile(imgPath)
                    Dim tmpTmbMaxSize As Size
                    tmpTmbMaxSize = New Size
                    'Maintain out the original aspect ratio.
                    tmpTmbMaxSize = NewthumbSize(newImage.Width, newImage.Height)
                    newBitmap = New Bitmap(newImage, tmpTmbMaxSize.Width, tmpTmbMaxSize.Height)
                    newBitmap.Save(imgPassPath)
                    ' Image.FromFile keeps the file locked until it is disposed.
                    newImage.Dispose()
                    newBitmap.Dispose()
                End If
                'uploading files complete. update the database the paths and info.
                rs.addnew()
                ' A row is added for every saved file, image or not. It holds the session's site
                ' and manager ids, the final name chosen on disk, and the folder.
                rs("site_id") = Session("site_id")
                rs("owner_id") = Session("manager_id")
                rs("file_name") = fileName
                rs("folder_id") = folder_id
                rs.update("")
            End If
        Next
        ' The recordset is closed once, after all ten inputs are handled.
        rs.close()
        rs = Nothing

        'paint the gallery with the new material
        lblUploadResult.Text = refused & "<script> top.Image_bank.imagesPanel.document.location.href=top.Image_bank.imagesPanel.document.location.href;</script>"
    End Sub

End Class
