''' <summary>
''' Records a placement rectangle as a left-top point, a width and a height, beside a public
''' collection of cards; the class itself never fills that collection or checks the rectangle.
''' </summary>
Public Class ClassDepot

	Private iLeftTop As Point
	Private iWidth As Integer
	Private iHeight As Integer
	''' <summary>
	''' This is a one-based Visual Basic Collection, created anew for each depot whichever
	''' constructor runs.
	''' </summary>
	Public Cards As New Collection

	''' <summary>
	''' With this constructor, LeftTop stays at (0,0) and Width and Height stay zero until their
	''' setters are called.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(ByVal wLeftTop As Point, ByVal wWidth As Integer, ByVal wHeight As Integer)
		iLeftTop = wLeftTop
		iWidth = wWidth
		iHeight = wHeight
	End Sub

	Public Property LeftTop() As Point
		Set(ByVal Value As Point)
			iLeftTop = Value
		End Set
		Get
			Return iLeftTop
		End Get
	End Property

	Public Property Width() As Integer
		Set(ByVal Value As Integer)
			iWidth = Value
		End Set
		Get
			Return iWidth
		End Get
	End Property

	Public Property Height() As Integer
		Set(ByVal Value As Integer)
			iHeight = Value
		End Set
		Get
			Return iHeight
		End Get
	End Property

End Class
