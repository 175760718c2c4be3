''' <summary>
''' Holds a name, an integer size and a type text, which the constructor sets to empty text or zero.
''' </summary>
Public Structure strC64Entry
    Dim sName As String
    Dim iSize As Integer
    Dim tTyp As String
    Sub New(ByVal tName As String)
        sName = ""
        iSize = 0
        tTyp = ""
    End Sub

End Structure
