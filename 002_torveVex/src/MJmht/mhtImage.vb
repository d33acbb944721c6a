' Pairs an image with a content location string and an image format. It keeps such pairs in an
' ArrayList subclass whose add, insert and indexer take and return mhtImage.
Imports System
Imports System.Drawing

Namespace MJmht
	Public Class mhtImage
		Private _Image As Image
		Private _ContentLocation As String
		Private _ImageFormat As System.Drawing.Imaging.ImageFormat

		Public Property Image() As Image
			Get
				Return _Image
			End Get
			Set(ByVal Value As Image)
				_Image = Value
			End Set
		End Property

		Public Property ContentLocation() As String
			Get
				Return _ContentLocation
			End Get
			Set(ByVal Value As String)
				_ContentLocation = Value
			End Set
		End Property

		Public Property ImageFormat() As System.Drawing.Imaging.ImageFormat
			Get
				Return _ImageFormat
			End Get
			Set(ByVal Value As System.Drawing.Imaging.ImageFormat)
				_ImageFormat = Value
			End Set
		End Property

		Public Sub New(ByVal Image As Image, ByVal ContentLocation As String, ByVal ImageFormat As System.Drawing.Imaging.ImageFormat)
			Me.Image = Image
			Me.ContentLocation = ContentLocation
			Me.ImageFormat = ImageFormat
		End Sub
	End Class

	''' <summary>
	''' Elements stay in the order in which add and insert place them, as in the base ArrayList.
	''' </summary>
	Public Class mhtImageCollection
		Inherits ArrayList

		Public Function add(ByVal value As mhtImage) As Integer
			MyBase.Add(value)
		End Function 'add

		Public Shadows Function insert(ByVal index As Integer, _
			ByVal value As mhtImage)
			MyBase.Insert(index, value)
		End Function 'insert

		''' <summary>
		''' The getter casts the stored element back to mhtImage. An element of another type, added
		''' through inherited ArrayList members, throws InvalidCastException here when read.
		''' </summary>
		Default Public Shadows Property Item(ByVal index As Integer) As mhtImage
			Get
				Item = CType(MyBase.Item(index), mhtImage)
			End Get
			Set(ByVal Value As mhtImage)
				MyBase.Item(index) = Value
			End Set
		End Property 'Item
	End Class
End Namespace
