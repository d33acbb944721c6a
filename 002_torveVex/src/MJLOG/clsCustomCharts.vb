' Draws bar and pie charts into bitmaps with System.Drawing. A caller passes labels and numeric
' strings to CollectDataPoints, which rebuilds the ChartItemsCollection with each item's value, a
' palette colour and its pie start and sweep angles. Draw then returns a new Bitmap: BarGraph
' scales its bars to the largest value, while PieChart uses the precomputed angles. Both draw
' their legend through the shared DrawLegend.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Drawing2D

Namespace MJLOG

#Region "Chart item classes"

	''' <summary>
	''' One data point. The private parameterless constructor means an item is only created with all
	''' six values; start and sweep are pie angles in degrees.
	''' </summary>
	Public Class ChartItem
		Private Sub New()
		End Sub
		Public Sub New(ByVal label As String, ByVal desc As String, ByVal data As Single, ByVal start As Single, ByVal sweep As Single, ByVal clr As Color)
			_label = label
			_description = desc
			_value = data
			_startPos = start
			_sweepSize = sweep
			_color = clr
		End Sub
		Private _label As String
		Public Property Label() As String
			Get
				Return _label
			End Get
			Set(ByVal Value As String)
				_label = value
			End Set
		End Property

		Private _description As String
		Public Property Description() As String
			Get
				Return _description
			End Get
			Set(ByVal Value As String)
				_description = value
			End Set
		End Property


		Private _value As Single
		Public Property Value() As Single
			Get
				Return _value
			End Get
			Set(ByVal Value As Single)
				_value = value
			End Set
		End Property


		Private _color As Color
		Public Property ItemColor() As Color
			Get
				Return _color
			End Get
			Set(ByVal Value As Color)
				_color = value
			End Set
		End Property

		Private _startPos As Single
		Public Property StartPos() As Single
			Get
				Return _startPos
			End Get
			Set(ByVal Value As Single)
				_startPos = value
			End Set
		End Property


		Private _sweepSize As Single
		Public Property SweepSize() As Single
			Get
				Return _sweepSize
			End Get
			Set(ByVal Value As Single)
				_sweepSize = value
			End Set
		End Property


	End Class

	''' <summary>
	''' Typed list over CollectionBase; the indexer casts each stored object back to ChartItem.
	''' </summary>
	Public Class ChartItemsCollection
		Inherits CollectionBase
		Default Public Property Item(ByVal index As Integer) As ChartItem
			Get
				Return CType(List(index), ChartItem)
			End Get
			Set(ByVal Value As ChartItem)
				List(index) = Value
			End Set
		End Property

		Public Function Add(ByVal value As ChartItem) As Integer
			Return (List.Add(value))
		End Function


		Public Function IndexOf(ByVal value As ChartItem) As Integer
			Return (List.IndexOf(value))
		End Function

		Public Function Contains(ByVal value As ChartItem) As Boolean
			Return (List.Contains(value))
		End Function

		Public Sub Remove(ByVal value As ChartItem)
			List.Remove(value)
		End Sub

	End Class

#End Region

#Region "Chart classes"

	''' <summary>
	''' What the bar and pie charts share: the data points as ChartItems (value, colour, and the pie's start
	''' and sweep in degrees) and the background colour. A value that is no number counts as 0.
	''' </summary>
	Public MustInherit Class CustomChart
		Protected _items As New ChartItemsCollection
		Protected _bgColor As Color
		''' <summary>
		''' Colours are assigned by position and repeat every eight items, so the ninth item (index
		''' 8) gets the first colour again.
		''' </summary>
		Protected Shared ReadOnly Palette() As Color = {Color.FromArgb(&H33, &HFF, &H66), Color.FromArgb(&HFF, &H66, 0), Color.FromArgb(&H33, &H99, &HFF), Color.FromArgb(0, &H99, &H66), Color.FromArgb(&HCC, &H33, &H99), Color.FromArgb(&HFF, &HCC, &H33), Color.FromArgb(&H66, &H99, &HCC), Color.FromArgb(&HCC, &H33, &H66)}
		Protected ReadOnly TextFont As New Font(FontFamily.GenericSansSerif, 8)

		Public Sub New(ByVal bgColor As Color)
			_bgColor = bgColor
		End Sub

		''' <summary>
		''' Clears earlier items and uses each x value as both label and description. For y values
		''' "1" and "3", total is 4, giving sweeps of 90 and 270 degrees starting at 0 and 90.
		''' </summary>
		Public Sub CollectDataPoints(ByVal xValues() As String, ByVal yValues() As String)
			_items.Clear()
			Dim values(xValues.Length - 1) As Single
			Dim total As Single = 0
			For i As Integer = 0 To xValues.Length - 1
				' A missing or unparsable y value stays 0, since TryParse writes 0 on failure; the
				' invariant culture makes '.' the decimal mark whatever the server culture.
				If i < yValues.Length Then Single.TryParse(yValues(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, values(i))
				total += values(i)
			Next
			Dim start As Single = 0
			For i As Integer = 0 To xValues.Length - 1
				Dim sweep As Single = 0
				' With a total of 0, every sweep stays 0, so PieChart draws no slice.
				If total > 0 Then sweep = values(i) / total * 360
				_items.Add(New ChartItem(xValues(i), xValues(i), values(i), start, sweep, Palette(i Mod Palette.Length)))
				' The running start keeps the slices contiguous, and with a positive total the
				' last slice ends at 360.
				start += sweep
			Next
		End Sub

		' Draws the legend from (x, y) down: a colour box and "label: value" per item.
		Protected Sub DrawLegend(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal sign As String)
			For i As Integer = 0 To _items.Count - 1
				g.FillRectangle(New SolidBrush(_items(i).ItemColor), x, y + i * 18, 12, 12)
				g.DrawString(_items(i).Label & ": " & _items(i).Value.ToString() & sign, TextFont, Brushes.Black, x + 16, y + i * 18)
			Next
		End Sub
	End Class

	''' <summary>
	''' A bar chart of Width x Height: a value axis with VerticalTickCount steps and VerticalLabel, one bar per
	''' data point (its value above it when ShowData), the legend at the right when ShowLegend.
	''' </summary>
	Public Class BarGraph
		Inherits CustomChart
		Public VerticalLabel As String = ""
		Public VerticalTickCount As Integer = 5
		Public ShowLegend As Boolean = True
		Public ShowData As Boolean = True
		Public Height As Integer = 400
		Public Width As Integer = 700

		Public Sub New(ByVal bgColor As Color)
			MyBase.New(bgColor)
		End Sub

		Public Function Draw() As Bitmap
			Dim b As New Bitmap(Width, Height)
			Dim g As Graphics = Graphics.FromImage(b)
			g.Clear(_bgColor)
			' Plot area margins; the legend reserves 180 px, so a width of 700 puts the right edge
			' at 520 and the legend at x 540.
			Dim left As Integer = 60, top As Integer = 30, bottom As Integer = Height - 30
			Dim right As Integer = Width - 20
			If ShowLegend Then right = Width - 180
			Dim max As Single = 0
			For i As Integer = 0 To _items.Count - 1
				max = Math.Max(max, _items(i).Value)
			Next
			' Forcing max to 1 when no value is positive keeps the divisions below from dividing
			' by zero, and the axis then runs from 0 to 1.
			If max <= 0 Then max = 1
			Dim ticks As Integer = Math.Max(VerticalTickCount, 1)
			' Draws ticks+1 gridlines from bottom to top, labelled max*t/ticks: max 50 with 5
			' ticks gives 0, 10, 20, 30, 40 and 50.
			For t As Integer = 0 To ticks
				Dim y As Integer = CInt(bottom - (bottom - top) * t / ticks)
				g.DrawLine(Pens.LightGray, left, y, right, y)
				g.DrawString((max * t / ticks).ToString("0.##"), TextFont, Brushes.Black, 5, y - 6)
			Next
			g.DrawLine(Pens.Black, left, top, left, bottom)
			g.DrawLine(Pens.Black, left, bottom, right, bottom)
			If VerticalLabel <> "" Then g.DrawString(VerticalLabel, TextFont, Brushes.Black, 5, 2)
			If _items.Count > 0 Then
				' Each item gets an equal slot, and its bar fills two thirds of it, inset by a
				' sixth: 4 items over 460 px give a slot of 115, a bar about 76.7 wide and an
				' inset of about 19.2.
				Dim slot As Single = CSng((right - left) / _items.Count)
				For i As Integer = 0 To _items.Count - 1
					Dim h As Single = (bottom - top) * _items(i).Value / max
					Dim x As Single = left + slot * i + slot / 6
					g.FillRectangle(New SolidBrush(_items(i).ItemColor), x, bottom - h, slot * 2 / 3, h)
					g.DrawString(_items(i).Label, TextFont, Brushes.Black, x, bottom + 4)
					If ShowData Then g.DrawString(_items(i).Value.ToString(), TextFont, Brushes.Black, x, bottom - h - 14)
				Next
			End If
			If ShowLegend Then DrawLegend(g, right + 20, top, "")
			' Only the Graphics object is released here; the returned bitmap belongs to the
			' caller.
			g.Dispose()
			Return b
		End Function
	End Class

	''' <summary>
	''' A pie chart with its legend beside it; sign follows each value in the legend (e.g. "%").
	''' </summary>
	Public Class PieChart
		Inherits CustomChart
		Public sign As String = ""

		Public Sub New(ByVal bgColor As Color)
			MyBase.New(bgColor)
		End Sub

		Public Function Draw() As Bitmap
			' Fixed 500x300 image: the pie fills a 260 px square at (20, 20) and the legend starts
			' at x 300.
			Dim b As New Bitmap(500, 300)
			Dim g As Graphics = Graphics.FromImage(b)
			g.Clear(_bgColor)
			g.SmoothingMode = SmoothingMode.AntiAlias
			For i As Integer = 0 To _items.Count - 1
				' Items with no sweep are skipped; GDI+ measures the angles clockwise from the
				' positive x-axis.
				If _items(i).SweepSize > 0 Then g.FillPie(New SolidBrush(_items(i).ItemColor), 20, 20, 260, 260, _items(i).StartPos, _items(i).SweepSize)
			Next
			DrawLegend(g, 300, 20, sign)
			g.Dispose()
			Return b
		End Function
	End Class

#End Region

End Namespace
