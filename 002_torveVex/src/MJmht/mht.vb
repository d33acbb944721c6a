Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Namespace MJmht
	''' <summary>
	''' Saves a web page, with the images it shows, as one MHTML document (multipart/related).
	''' </summary>
	Public Class mht
		Private Const Boundary As String = "----=_NextPart_000_mht"

		' Fetches the page and each image of its img tags; the page goes in as it came, the images base64-encoded.
		Public Function convertWebPageToMHTString(ByVal url As String) As String
			Dim client As New WebClient
			client.Encoding = Encoding.UTF8
			Dim html As String = client.DownloadString(url)
			Dim images As New mhtImageCollection
			Dim seen As New ArrayList
			For Each m As Match In Regex.Matches(html, "<img\s[^>]*?src\s*=\s*[""']?([^""'\s>\\]+)", RegexOptions.IgnoreCase)
				Dim location As String = New Uri(New Uri(url), WebUtility.HtmlDecode(m.Groups(1).Value)).AbsoluteUri
				If Not seen.Contains(location) Then
					seen.Add(location)
					Try
						Dim img As Image = Image.FromStream(New MemoryStream(client.DownloadData(location)))
						images.add(New mhtImage(img, location, img.RawFormat))
					Catch ex As Exception
						' an image that cannot be fetched or read stays out of the snapshot
					End Try
				End If
			Next

			Dim doc As New StringBuilder
			doc.Append("MIME-Version: 1.0" & vbCrLf & "Content-Type: multipart/related; boundary=""" & Boundary & """; type=""text/html""" & vbCrLf & vbCrLf)
			doc.Append(PartHeader("text/html; charset=""utf-8""", "8bit", url) & html & vbCrLf)
			For i As Integer = 0 To images.Count - 1
				Dim data As New MemoryStream
				images(i).Image.Save(data, images(i).ImageFormat)
				Dim mime As String = "application/octet-stream"
				For Each codec As ImageCodecInfo In ImageCodecInfo.GetImageEncoders()
					If codec.FormatID.Equals(images(i).ImageFormat.Guid) Then mime = codec.MimeType
				Next
				doc.Append(PartHeader(mime, "base64", images(i).ContentLocation) & Convert.ToBase64String(data.ToArray(), Base64FormattingOptions.InsertLineBreaks) & vbCrLf)
				images(i).Image.Dispose()
			Next
			doc.Append("--" & Boundary & "--" & vbCrLf)
			Return doc.ToString()
		End Function

		Private Function PartHeader(ByVal contentType As String, ByVal encoding As String, ByVal location As String) As String
			Return "--" & Boundary & vbCrLf & "Content-Type: " & contentType & vbCrLf & "Content-Transfer-Encoding: " & encoding & vbCrLf & "Content-Location: " & location & vbCrLf & vbCrLf
		End Function

		' Writes the document as <name>.mht in the mht_folder setting's folder of the site.
		Public Sub saveMHTFile(ByVal mht As String, ByVal name As String)
			Dim c As HttpContext = HttpContext.Current
			Dim folder As String = c.Server.MapPath(c.Application("approot") & "/" & c.Application("mht_folder"))
			Directory.CreateDirectory(folder)
			System.IO.File.WriteAllText(Path.Combine(folder, name & ".mht"), mht)
		End Sub
	End Class
End Namespace
