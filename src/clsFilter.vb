''' <summary>
''' Holds a named filter whose conditions sit in Items keyed by integer; ToString returns the name
''' passed through TranslateText, so lists bound to filters show the current language.
''' </summary>
Public Class clsFilter
    Public ID As Integer
    Public Name As String
    Public Items As Dictionary(Of Integer, clsFilterItem)

    Public Sub New()
        Items = New Dictionary(Of Integer, clsFilterItem)
    End Sub

    Public Sub New(ByVal tName As String, Optional ByVal iID As Integer = 0)
        Items = New Dictionary(Of Integer, clsFilterItem)
        Name = tName
        ID = iID
    End Sub

    Public Function TranslatedName() As String
        TranslatedName = TranslateText(Name)
    End Function

    Public Overrides Function ToString() As String
        Return TranslatedName()
    End Function

End Class
''' <summary>
''' One condition: field, comparison, value and the Join text linking it to the others; the
''' four-argument constructor leaves ID at zero.
''' </summary>
Public Class clsFilterItem
    Public ID As Integer
    Public Field As String
    Public Join As String
    Public Value As String
    Public Compare As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal JoinOr As String, ByVal tField As String, ByVal CompareValue As String, ByVal NewValue As String)
        Join = JoinOr
        Field = tField
        Compare = CompareValue
        Value = NewValue
    End Sub

End Class
