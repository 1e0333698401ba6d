''' <summary>
''' Holds one card's grade, name, suit and two bitmaps, plus two separate flags, Status (Opened or
''' Closed) and SubStatus (Active or NotActive). The constructor stores the values directly but sets
''' the flags through their properties. Every card therefore starts Closed and NotActive.
''' </summary>
Public Class ClassCard
	Private iGrade As Integer
	Private iName As String
	Private iSuit As ClassSuit
	Private iStatus As State
	Private iSubStatus As SubState
	Private iPic As Bitmap
	''' <summary>
	''' The second bitmap is only stored and returned; nothing in this class picks between Pic and
	''' Pic_r.
	''' </summary>
	Private iPic_r As Bitmap

	Public Sub New(ByVal wGrade As Integer, ByVal wName As String, ByVal wSuit As ClassSuit, ByVal wPic As Bitmap, ByVal wPic_r As Bitmap)
		iGrade = wGrade
		iName = wName
		iSuit = wSuit
		iPic = wPic
		iPic_r = wPic_r
		' Callers change these starting flags later only through the Status and SubStatus setters.
		SubStatus = SubState.NotActive
		Status = State.Closed
	End Sub

	Public Property Pic() As Bitmap
		Set(ByVal Value As Bitmap)
			iPic = Value
		End Set
		Get
			Return iPic
		End Get
	End Property

	Public Property Pic_r() As Bitmap
		Set(ByVal Value As Bitmap)
			iPic_r = Value
		End Set
		Get
			Return iPic_r
		End Get
	End Property

	Public Property Grade() As Integer

		Set(ByVal Value As Integer)
			iGrade = Value
		End Set
		Get
			Return iGrade
		End Get
	End Property

	Public Property Name() As String

		Set(ByVal Value As String)
			iName = Value
		End Set
		Get
			Return iName
		End Get
	End Property

	Public Property Suit() As ClassSuit

		Set(ByVal Value As ClassSuit)
			iSuit = Value
		End Set
		Get
			Return iSuit
		End Get
	End Property

	Public Enum State
		Opened
		Closed
	End Enum

	Public Property Status() As State

		Set(ByVal Value As State)
			iStatus = Value
		End Set
		Get
			Return iStatus
		End Get
	End Property

	''' <summary>
	''' Any pairing with State is allowed, because neither setter checks the other flag.
	''' </summary>
	Public Enum SubState
		Active
		NotActive
	End Enum

	Public Property SubStatus() As SubState

		Set(ByVal Value As SubState)
			iSubStatus = Value
		End Set
		Get
			Return iSubStatus
		End Get
	End Property

End Class
