Namespace CheckComboBox
    ''' <summary>
    ''' ComboBox whose items carry a check mark. Opening it shows the items in a CheckedListBox
    ''' instead of the own list; the text shows the checked items joined by ValueSeparator.
    ''' </summary>
    Public Class CheckedComboBox
        Inherits ComboBox

        ''' <summary>Raised before an item's check state changes, as CheckedListBox does.</summary>
        Public Event ItemCheck(sender As Object, e As ItemCheckEventArgs)
        Public Event DropDownClosing(sender As Object, e As CCBoxEventArgs)

        Public Property CheckOnClick As Boolean
        ''' <summary>With item 0 checked the text shows item 0 alone (e.g. "Alle").</summary>
        Public Property FirstItemIsSelectAll As Boolean
        Public Property ValueSeparator As String = ", "

        ' The check states by item index; the list only shows them while it is open.
        Private mChecked As New List(Of Boolean)
        Private mCheckedAtOpen As New List(Of Boolean)
        Private WithEvents mList As New CheckedListBox
        Private mHost As New ToolStripControlHost(mList) With {.AutoSize = False, .ControlAlign = ContentAlignment.TopLeft, .Margin = Padding.Empty, .Padding = Padding.Empty}
        Private WithEvents mPopup As New ToolStripDropDown With {.Padding = Padding.Empty}
        ' Set while the list is changed from here, so its ItemCheck is not passed on again.
        Private mfSync As Boolean

        Public Sub New()
            mPopup.Items.Add(mHost)
        End Sub

        ''' <summary>True when the check states differ from those at the last opening of the list.</summary>
        Public ReadOnly Property ValueChanged As Boolean
            Get
                Return Not mChecked.SequenceEqual(mCheckedAtOpen)
            End Get
        End Property

        Public ReadOnly Property CheckedItems As List(Of Object)
            Get
                Dim ItemList As New List(Of Object)
                For i As Integer = 0 To Items.Count - 1
                    If GetItemChecked(i) Then ItemList.Add(Items(i))
                Next
                Return ItemList
            End Get
        End Property

        Public Function GetItemChecked(ByVal Index As Integer) As Boolean
            Return Index < mChecked.Count AndAlso mChecked(Index)
        End Function

        Public Sub SetItemChecked(ByVal Index As Integer, ByVal Value As Boolean)
            If GetItemChecked(Index) = Value Then Exit Sub
            ChangeCheck(New ItemCheckEventArgs(Index, If(Value, CheckState.Checked, CheckState.Unchecked), If(Value, CheckState.Unchecked, CheckState.Checked)))
            If mPopup.Visible Then
                mfSync = True
                mList.SetItemChecked(Index, Value)
                mfSync = False
            End If
        End Sub

        Public Sub RefreshCaption()
            If FirstItemIsSelectAll AndAlso GetItemChecked(0) Then
                Text = GetItemText(Items(0))
            Else
                Text = String.Join(ValueSeparator, CheckedItems.Select(Function(Item) GetItemText(Item)))
            End If
        End Sub

        Private Sub ChangeCheck(ByVal e As ItemCheckEventArgs)
            RaiseEvent ItemCheck(Me, e)
            Do While mChecked.Count <= e.Index
                mChecked.Add(False)
            Loop
            mChecked(e.Index) = (e.NewValue = CheckState.Checked)
        End Sub

        Protected Overrides Sub OnDropDown(e As EventArgs)
            MyBase.OnDropDown(e)
            ' The own list (1 pixel high in the designer) is closed once its opening is done.
            BeginInvoke(New MethodInvoker(AddressOf ShowList))
        End Sub

        Private Sub ShowList()
            DroppedDown = False
            mfSync = True
            mList.Items.Clear()
            For i As Integer = 0 To Items.Count - 1
                mList.Items.Add(GetItemText(Items(i)), GetItemChecked(i))
            Next
            mfSync = False
            mList.CheckOnClick = CheckOnClick
            ' Hosted in the drop-down, the list would take the larger menu font.
            mList.Font = Font
            mHost.Size = New Size(Math.Max(Width, mList.PreferredSize.Width), mList.ItemHeight * Math.Min(Items.Count, MaxDropDownItems) + 4)
            mCheckedAtOpen = New List(Of Boolean)(mChecked)
            mPopup.Show(Me, 0, Height)
        End Sub

        Private Sub mList_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles mList.ItemCheck
            If Not mfSync Then ChangeCheck(e)
        End Sub

        Private Sub mPopup_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles mPopup.Closed
            RefreshCaption()
            RaiseEvent DropDownClosing(Me, New CCBoxEventArgs)
        End Sub
    End Class

    Public Class CCBoxEventArgs
        Inherits EventArgs
    End Class
End Namespace
