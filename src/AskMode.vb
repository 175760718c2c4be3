''' <summary>
''' Three modes numbered 0 to 2: extract, test and skip.
''' </summary>
Enum AskMode
  kExtract = 0
  kTest
  kSkip
End Enum
