''' <summary>
''' Shared layout values: a sliding time constant and default group and button heights.
''' </summary>
Module DefValue

  Public Const SLIDING_TIME As Integer = 50

  Friend ReadOnly Property DefaultGroupHeight() As Integer
    Get
      ' Height is read late-bound from the resource object, so that object must expose a Height
      ' member.
      Return My.Resources.ResourceManager.GetObject("Menuehead-hover-links").Height
    End Get
  End Property


  Friend ReadOnly Property DefaultButtonHeight() As Integer
    Get
      Return 30
    End Get
  End Property

End Module
