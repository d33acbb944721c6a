Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Drawing.Imaging

Imports System.IO

Public Class ChartGenerator
    Inherits torveVex.iChangePage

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()

        ' Generates a chart, indicates the kind of chart, the Xvalues
        '      and the Yvalues in the query string to generate

        ' get this ready to pass back images.
        Response.ContentType = "image/png"

        Dim chartTypeString As String = Request.QueryString("chartType")
        Dim XvaluesString As String = Request.QueryString("xValues")
        Dim YvaluesString As String = Request.QueryString("yValues")
        Dim thePrint As String = Request.QueryString("Print")
        Dim sign As String = Request.QueryString("sign")

        If chartTypeString Is Nothing Then chartTypeString = ""


        If (Not XvaluesString Is Nothing) And (Not YvaluesString Is Nothing) Then
            ' if we have values to chart, let's chart them

            Dim bgColor As Color = Color.White
            Dim ms As New MemoryStream
            Dim b As Bitmap
            ' For fun, let's do bar charts and pie charts

            Select Case chartTypeString
                Case "bar"
                    Dim bg As MJLOG.BarGraph
                    ' let's do a bar chart
                    bg = New MJLOG.BarGraph(bgColor)
                    bg.VerticalLabel = sign
                    bg.VerticalTickCount = 5
                    bg.ShowLegend = True
                    bg.ShowData = False
                    bg.Height = 400
                    bg.Width = 700


                    bg.CollectDataPoints(XvaluesString.Split("|".ToCharArray), YvaluesString.Split("|".ToCharArray))
                    b = bg.Draw()


                Case Else
                    Dim pc As MJLOG.PieChart
                    pc = New MJLOG.PieChart(bgColor)
                    pc.sign = sign
                    pc.CollectDataPoints(XvaluesString.Split("|".ToCharArray), YvaluesString.Split("|".ToCharArray))
                    b = pc.Draw()
            End Select

            b.Save(ms, ImageFormat.Png)
            ms.WriteTo(Response.OutputStream)

        End If
    End Sub

End Class
