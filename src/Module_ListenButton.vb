''' <summary>
''' Carries a sidebar mouse event's button or group, mouse buttons and coordinates as read-only
''' values set at construction, and defines a scroll button that paints itself from embedded images.
''' Its image name comes from the Collapsed flag plus the pressed or hover state, and its size is
''' fixed whatever bounds are assigned.
''' </summary>
Public Class SideBarEventArgs
	Inherits EventArgs
	Private mSideButton As SideButton
	Private mMouseButtons As MouseButtons
	Private mX, mY As Integer
	Public Sub New(ByVal e As SideButton, ByVal m As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
		mSideButton = e
		mMouseButtons = m
		mX = X
		mY = Y
	End Sub
	<System.ComponentModel.Description("Ruft die Y-Koordinate der Mouse ab.")>
	Public ReadOnly Property Y() As Integer
		Get
			Return mY
		End Get
	End Property
	<System.ComponentModel.Description("Ruft die X-Koordinate der Mouse ab.")>
	Public ReadOnly Property X() As Integer
		Get
			Return mX
		End Get
	End Property
	<System.ComponentModel.Description("Ruft ab, welche Maustaste gedrückt ist.")>
	Public ReadOnly Property MouseButtons() As MouseButtons
		Get
			Return mMouseButtons
		End Get
	End Property
	<System.ComponentModel.Description("Ruft ab, welcher Button oder Gruppe gedrückt ist.")>
	Public ReadOnly Property Button() As SideButton
		Get
			Return mSideButton
		End Get
	End Property
End Class

Class SideScrollButton
	Inherits SideButton

	Friend Collapsed As Boolean
	Dim mfInit As Boolean
	Sub New(Group As SideGroup, Collapsed As Boolean)
		Me.mGroup = Group
		Me.Collapsed = Collapsed
	End Sub

	Public Event ButtonClicked()
	''' <summary>
	''' Only raises ButtonClicked; callers decide when a click has happened.
	''' </summary>
	Sub Click()
		RaiseEvent ButtonClicked()
	End Sub

	Overloads Sub Paint(e As PaintEventArgs)
		Dim name = ""
		If Collapsed Then
			name = "ButtonUp"
		Else
			name = "ButtonDown"
		End If

		' The suffix is added only when enabled, so a collapsed, enabled, pressed button draws
		' ButtonUpPressed.png, while a disabled one draws plain ButtonUp.png.
		If Me.Enabled Then
			If ButtonPressed Then
				name &= "Pressed"
			ElseIf ButtonOver Then
				name &= "Over"
			End If
		End If

		Using bmp As New Bitmap(GetType(SideBar), name & ".png")
			e.Graphics.DrawImage(bmp, Me.Bounds)
		End Using

	End Sub

	''' <summary>
	''' The font, scrolling and enabled arguments are ignored; painting uses the button's own
	''' Enabled property.
	''' </summary>
	Friend Overrides Sub Paint(e As System.Windows.Forms.PaintEventArgs, font As System.Drawing.Font, Scrolling As Boolean, Optional Enabled As Boolean = True)
		Paint(e)
	End Sub

	Public Overrides Property Bounds As Rectangle
		Get
			Return MyBase.Bounds
		End Get
		Set(value As Rectangle)
			' Only the location is kept, so assigning (5, 5, 100, 100) stores (5, 5, 18, 19).
			MyBase.Bounds = New Rectangle(value.Location, New Size(18, 19))
		End Set
	End Property
End Class
