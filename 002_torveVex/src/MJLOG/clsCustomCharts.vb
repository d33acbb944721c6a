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
	''' One chart entry with its label, value, color, and start and sweep positions. The private
	''' constructor makes every field go through the full constructor.
	''' </summary>
	Public Class ChartItem
		Private Sub New()
		End Sub
		''' <summary>
		''' start and sweep are stored as given and not derived from data, so the caller keeps them
		''' consistent.
		''' </summary>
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
	''' A typed list of ChartItem over CollectionBase. CollectionBase rejects null items with
	''' ArgumentNullException.
	''' </summary>
	Public Class ChartItemsCollection
		Inherits CollectionBase
		''' <summary>
		''' An index outside 0 to Count-1 throws ArgumentOutOfRangeException.
		''' </summary>
		Default Public Property Item(ByVal index As Integer) As ChartItem
			Get
				Return CType(List(index), ChartItem)
			End Get
			Set(ByVal Value As ChartItem)
				List(index) = Value
			End Set
		End Property

		''' <summary>
		''' Returns the index of the new item.
		''' </summary>
		Public Function Add(ByVal value As ChartItem) As Integer
			Return (List.Add(value))
		End Function


		''' <summary>
		''' Returns -1 when the item is absent. The lookup uses Equals, which ChartItem does not
		''' override, so matching is by reference.
		''' </summary>
		Public Function IndexOf(ByVal value As ChartItem) As Integer
			Return (List.IndexOf(value))
		End Function

		Public Function Contains(ByVal value As ChartItem) As Boolean
			Return (List.Contains(value))
		End Function

		''' <summary>
		''' CollectionBase throws ArgumentException when the item is not in the list.
		''' </summary>
		Public Sub Remove(ByVal value As ChartItem)
			List.Remove(value)
		End Sub

	End Class

#End Region

End Namespace
