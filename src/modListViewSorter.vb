Module modListViewSorter
    ''' <summary>
    ''' Sorts the items of a ListView by the text of one column.
    ''' </summary>
    Public Class ListViewSort
        Implements IComparer

        Private mListView As ListView
        Private mNumeric As Boolean
        Private mIgnoreCase As Boolean
        Private miColumn As Integer
        Private mOrder As SortOrder = SortOrder.Ascending

        ''' <param name="Numeric">Texts that are both numbers compare by value, so "9" comes before "10".</param>
        ''' <param name="IgnoreCase">Other texts compare without regard to case.</param>
        Public Sub New(ByVal ListView As ListView, ByVal Numeric As Boolean, ByVal IgnoreCase As Boolean)
            mListView = ListView
            mNumeric = Numeric
            mIgnoreCase = IgnoreCase
        End Sub

        Public Sub Sort(ByVal Column As Integer, ByVal Order As SortOrder)
            miColumn = Column
            mOrder = Order
            mListView.ListViewItemSorter = Me
            mListView.Sort()
        End Sub

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim tX As String = DirectCast(x, ListViewItem).SubItems(miColumn).Text
            Dim tY As String = DirectCast(y, ListViewItem).SubItems(miColumn).Text
            Dim dX, dY As Double
            Dim iResult As Integer

            If mNumeric AndAlso Double.TryParse(tX, dX) AndAlso Double.TryParse(tY, dY) Then
                iResult = dX.CompareTo(dY)
            Else
                iResult = String.Compare(tX, tY, mIgnoreCase)
            End If
            If mOrder = SortOrder.Descending Then iResult = -iResult
            Return iResult
        End Function
    End Class
End Module
