' Applies one named image effect in place to a temporary image file inside the current web
' request, then counts the step in the user's session. The apply method loads the file through the
' server path, copies it into an editable bitmap and releases the loaded image. It then changes
' pixels according to the filter name and writes the result back over the same file. Option
' Compare Text makes the Select Case name match ignore case, so "invert" and "Invert" pick the
' same branch.
Option Compare Text

Imports System.Drawing
Imports System.Web

Namespace MelvoLio
Public Class Filter
    ''' <summary>
    ''' Needs a live HttpContext with session state, because it resolves TempFileName against the
    ''' site root and updates a session counter; a name matching no Case still increments the
    ''' counter and rewrites the file unchanged.
    ''' </summary>
    Function apply(ByVal FilterName As String, ByVal TempFileName As String)
        Dim context As HttpContext = HttpContext.Current

        Dim myImage As Image = Image.FromFile(context.Server.MapPath(TempFileName))
        Dim myBitMap As New Bitmap(myImage)
        Dim g As Graphics = Graphics.FromImage(myBitMap)
        ' The loaded Image keeps its source file open, so it is released once copied, which lets
        ' Save at the end overwrite that same file.
        myImage.Dispose()
        Select Case FilterName
            ' Callers must send this exact spelling, in any letter case, for this branch to run.
            Case "Transperency"
                Dim colormap(0) As Imaging.ColorMap
                colormap(0) = New Imaging.ColorMap
                ' (0, Height - 1) is the bottom-left pixel of the bitmap.
                colormap(0).OldColor = myBitMap.GetPixel(0, myBitMap.Height - 1)
                colormap(0).NewColor = Color.Transparent
                Dim newImageAttributes As New Imaging.ImageAttributes
                newImageAttributes.SetRemapTable(colormap)
                myBitMap.MakeTransparent()
            Case "Invert"
                ' These untyped locals are Object, so PixelColor.r below is a late-bound lookup
                ' that resolves to the Color's R property regardless of letter case.
                Dim y
                Dim x
                Dim PixelColor

                For y = 0 To myBitMap.Height - 1
                    For x = 0 To myBitMap.Width - 1
                        PixelColor = myBitMap.GetPixel(x, y) 'Get a pixel from the bitmap
                        ' Each channel is mirrored within 0 to 255, e.g. (10, 200, 255) becomes
                        ' (245, 55, 0), and alpha is forced to 255, so any transparency is lost.
                        myBitMap.SetPixel(x, y, System.Drawing.Color.FromArgb(255, 255 - PixelColor.r, 255 - PixelColor.g, 255 - PixelColor.b)) 'set the pixel at that location to the inverted color

                    Next
                Next
            Case "Grayscale"
                Dim y
                Dim x
                Dim PixelColor
                Dim Colour As Integer = 0

                For y = 0 To myBitMap.Height - 1
                    For x = 0 To myBitMap.Width - 1
                        PixelColor = myBitMap.GetPixel(x, y) 'Get a pixel from the bitmap
                        Colour = PixelColor.r 'Add the red channel of the original
                        Colour = Colour + PixelColor.g 'Add the green channel of the original
                        Colour = Colour + PixelColor.b 'Add the blue channel of the original
                        ' The sum is divided as a floating value and rounded when stored in the
                        ' Integer, e.g. 10 + 20 + 31 = 61, and 61 / 3 gives 20.33, stored as 20.
                        Colour = Colour / 3 'Divide by three to get the average
                        'between the blue, green, and red
                        'channels
                        myBitMap.SetPixel(x, y, Color.FromArgb(Colour, Colour, Colour)) 'set the pixel at that location to the gray value
                    Next
                Next

            Case "Sharpen"
                Dim tR As Integer
                Dim tG As Integer
                Dim tB As Integer
                Dim y0
                Dim x0
                Dim value = 10
                ' Each pixel is worked out from the picture as it was, not from pixels already changed.
                Dim orgMap As New Bitmap(myBitMap)

                tR = 0
                tG = 0
                tB = 0

                ' Starting at 3 and ending at Height - 3 or Width - 3 keeps every neighbour at x0
                ' ± 1 and y0 ± 1 inside the bitmap. It leaves a border unchanged: three pixels at
                ' the top and left edges and two at the bottom and right edges. Images under 6
                ' pixels wide or high are not changed.
                For y0 = 3 To myBitMap.Height - 3
                    For x0 = 3 To myBitMap.Width - 3
                        tR = tR + -1 * orgMap.GetPixel(x0 - 1, y0 - 1).R
                        tR = tR + -2 * orgMap.GetPixel(x0, y0 - 1).R
                        tR = tR + -1 * orgMap.GetPixel(x0 + 1, y0 - 1).R
                        tR = tR + -2 * orgMap.GetPixel(x0 - 1, y0).R
                        tR = tR + 16 * orgMap.GetPixel(x0, y0).R
                        tR = tR + -2 * orgMap.GetPixel(x0 + 1, y0).R
                        tR = tR + -1 * orgMap.GetPixel(x0 - 1, y0 + 1).R
                        tR = tR + -2 * orgMap.GetPixel(x0, y0 + 1).R
                        tR = tR + -1 * orgMap.GetPixel(x0 + 1, y0 + 1).R
                        ' The 3x3 weights sum to 4, so dividing by 4 keeps flat areas unchanged
                        ' (nine pixels of 100 give 400 / 4 = 100) while edges are exaggerated and
                        ' then clamped to 0 to 255.
                        tR = tR / 4
                        If (tR > 255) Then tR = 255
                        If (tR < 0) Then tR = 0


                        tG = tG + -1 * orgMap.GetPixel(x0 - 1, y0 - 1).G
                        tG = tG + -2 * orgMap.GetPixel(x0, y0 - 1).G
                        tG = tG + -1 * orgMap.GetPixel(x0 + 1, y0 - 1).G
                        tG = tG + -2 * orgMap.GetPixel(x0 - 1, y0).G
                        tG = tG + 16 * orgMap.GetPixel(x0, y0).G
                        tG = tG + -2 * orgMap.GetPixel(x0 + 1, y0).G
                        tG = tG + -1 * orgMap.GetPixel(x0 - 1, y0 + 1).G
                        tG = tG + -2 * orgMap.GetPixel(x0, y0 + 1).G
                        tG = tG + -1 * orgMap.GetPixel(x0 + 1, y0 + 1).G
                        tG = tG / 4
                        If (tG > 255) Then tG = 255
                        If (tG < 0) Then tG = 0


                        tB = tB + -1 * orgMap.GetPixel(x0 - 1, y0 - 1).B
                        tB = tB + -2 * orgMap.GetPixel(x0, y0 - 1).B
                        tB = tB + -1 * orgMap.GetPixel(x0 + 1, y0 - 1).B
                        tB = tB + -2 * orgMap.GetPixel(x0 - 1, y0).B
                        tB = tB + 16 * orgMap.GetPixel(x0, y0).B
                        tB = tB + -2 * orgMap.GetPixel(x0 + 1, y0).B
                        tB = tB + -1 * orgMap.GetPixel(x0 - 1, y0 + 1).B
                        tB = tB + -2 * orgMap.GetPixel(x0, y0 + 1).B
                        tB = tB + -1 * orgMap.GetPixel(x0 + 1, y0 + 1).B
                        tB = tB / 4
                        If (tB > 255) Then tB = 255
                        If (tB < 0) Then tB = 0

                        myBitMap.SetPixel(x0, y0, Color.FromArgb(tR, tG, tB))

                        ' The sums are reset because each channel total is built by adding onto
                        ' its previous value.
                        tR = 0
                        tG = 0
                        tB = 0
                    Next
                Next
                orgMap.Dispose()

            Case "Blur"
                Dim value = 20
                ' A copy of the picture as it was is read from, so averages are not fed by pixels
                ' already blurred in this pass.
                Dim orgMap As New Bitmap(myBitMap)
                Dim tR As Integer
                Dim tG As Integer
                Dim tB As Integer
                Dim y0
                Dim x0

                tR = 0
                tG = 0
                tB = 0

                For y0 = 3 To myBitMap.Height - 3
                    For x0 = 3 To myBitMap.Width - 3
                        tR = orgMap.GetPixel(x0, y0 - 1).R
                        tR = tR + orgMap.GetPixel(x0, y0 + 1).R
                        tR = tR + orgMap.GetPixel(x0, y0).R
                        tR = tR + orgMap.GetPixel(x0 + 1, y0).R
                        tR = tR + orgMap.GetPixel(x0 - 1, y0).R
                        ' Averages the pixel with its four direct neighbours, e.g. centre 100 with
                        ' 50, 50, 150 and 150 gives 500 / 5 = 100; the result cannot leave 0 to
                        ' 255, so no clamping is needed.
                        tR = tR / 5

                        tG = orgMap.GetPixel(x0, y0 - 1).G
                        tG = tG + orgMap.GetPixel(x0, y0 + 1).G
                        tG = tG + orgMap.GetPixel(x0, y0).G
                        tG = tG + orgMap.GetPixel(x0 + 1, y0).G
                        tG = tG + orgMap.GetPixel(x0 - 1, y0).G
                        tG = tG / 5

                        tB = orgMap.GetPixel(x0, y0 - 1).B
                        tB = tB + orgMap.GetPixel(x0, y0 + 1).B
                        tB = tB + orgMap.GetPixel(x0, y0).B
                        tB = tB + orgMap.GetPixel(x0 + 1, y0).B
                        tB = tB + orgMap.GetPixel(x0 - 1, y0).B
                        tB = tB / 5

                        myBitMap.SetPixel(x0, y0, Color.FromArgb(tR, tG, tB))

                        tR = 0
                        tG = 0
                        tB = 0

                    Next
                Next
                orgMap.Dispose()


        End Select

        ' The session value is an Object, so += is a late-bound addition on whatever number the
        ' session already holds.
        context.Session("PhotoWorkStage") += 1

        ' Overwrites the original temporary file, so each applied filter builds on the result of
        ' the previous one.
        myBitMap.Save(context.Server.MapPath(TempFileName))
        myBitMap.Dispose()

    End Function


End Class
End Namespace
