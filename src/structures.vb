''' <summary>
''' ComboItem pairs a key with display text and shows only the text in list controls; ItemStructure
''' records which file entry is selected, and Clear resets every field to zero or empty.
''' </summary>
Public Structure ComboItem
    Dim Key As String, Text As String
    Public Overrides Function ToString() As String
        Return Text
    End Function

    Public Sub New(ByVal ItemKey As String, ByVal ItemText As String)
        Key = ItemKey : Text = ItemText
    End Sub
End Structure

Public Structure ItemStructure
    Dim Mainfile_ID As Integer
    Dim C64Files_ID As Integer
    Dim Index As Integer
    Dim SelectedList As SelectedLists
    Dim Path As String
    Dim Type As FileType

    Public Sub Clear()
        Mainfile_ID = 0
        C64Files_ID = 0
        Index = 0
        Path = ""
        SelectedList = 0
        Type = 0
    End Sub

End Structure
