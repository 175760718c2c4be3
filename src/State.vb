''' <summary>
''' A value pair of pressed and hover flags, set together by the constructor.
''' </summary>
Friend Structure State

  Public Pressed As Boolean
  Public Over As Boolean



  Sub New(ByVal Pressed As Boolean, ByVal Over As Boolean)

    Me.Pressed = Pressed
    Me.Over = Over

  End Sub

End Structure
