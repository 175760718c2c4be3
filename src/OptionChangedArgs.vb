''' <summary>
''' Event data naming which option changed, plus a parameter and value.
''' </summary>
Public Class OptionChangedArgs
    Inherits EventArgs
    Public OptionTyp As Options
    Public OptionParam As Object
    Public Value As Object
End Class
