''' <summary>
''' A dialog that lets the user choose which SQLDataGrid columns are shown and in what order.
''' Assigning dgv fills a checked list from the grid's current display order and visibility. Reset
''' refills it from the field definitions instead. OK writes the checked states and list order back
''' to the grid, and Cancel closes without changes. The ItemCheck handler keeps at least one item
''' checked.
''' </summary>
Public Class frmSelectColumns
    Private mDGV As SQLDataGrid
    ''' <summary>
    ''' Set only by Reset; it makes OK also reapply the grid's column autosize settings.
    ''' </summary>
    Private fResetLayout As Boolean = False

    ''' <summary>
    ''' True while items are filled in by code, so the ItemCheck guard stays inactive then.
    ''' </summary>
    Private mfInit As Boolean
    Public WriteOnly Property dgv() As SQLDataGrid
        Set(ByVal Value As SQLDataGrid)
            If Value Is Nothing Then Return

            mDGV = Value
            mfInit = True

            ' The outer loop walks display positions and the inner loop finds the column at that
            ' position, so the list follows on-screen order. Columns whose field is hidden Allways
            ' are never listed.
            For iOrder As Integer = 0 To mDGV.Columns.Count - 1
                For iCol As Integer = 0 To mDGV.Columns.Count - 1
                    Dim Col As DataGridViewColumn = mDGV.Columns(iCol)
                    If mDGV.FieldsCol(Col.Name).Hidden <> HiddenMode.Allways Then
                        If Col.DisplayIndex = iOrder Then
                            chkListBox.Items.Add(Col.HeaderText, Col.Visible)
                            Exit For
                        End If
                    End If
                Next iCol
            Next iOrder
            mfInit = False
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim iOrder As Integer
        ' Items are matched to columns by header text. Checked columns get consecutive
        ' DisplayIndex values in list order, for example B, A gives B 0 and A 1. Unchecked columns
        ' keep their old index.
        For iList As Integer = 0 To chkListBox.Items.Count - 1
            For iCol As Integer = 0 To mDGV.Columns.Count - 1
                If mDGV.Columns(iCol).HeaderText = chkListBox.Items(iList).ToString Then
                    mDGV.Columns(iCol).Visible = chkListBox.GetItemChecked(iList)
                    If Not mDGV.Columns(iCol).Visible Then
                        Exit For
                    End If
                    mDGV.Columns(iCol).DisplayIndex = iOrder
                    iOrder += 1
                    Exit For
                End If
            Next iCol
        Next iList

        If fResetLayout Then
            'AutoSizeMode of last visible column to none 
            'avoids automatically reordering columns
            Dim iLast As Integer = mDGV.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible) _
                                                                .Max(Function(c) c.DisplayIndex)
            mDGV.Columns(iLast).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            mDGV.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        End If

        ' This loop picks the visible column with the highest DisplayIndex, so the rightmost
        ' visible column is set to fill the remaining width.
        Dim iFirstCol As Integer = -1
        For iCol As Integer = 0 To mDGV.Columns.Count - 1
            If mDGV.Columns(iCol).Visible Then
                If iFirstCol = -1 Then
                    iFirstCol = iCol
                Else
                    If mDGV.Columns(iCol).DisplayIndex > mDGV.Columns(iFirstCol).DisplayIndex Then
                        iFirstCol = iCol
                    End If
                End If
            End If
        Next iCol
        mDGV.Columns(iFirstCol).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub


    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click

        chkListBox.BeginUpdate()
        chkListBox.Items.Clear()
        ' The list is rebuilt from each field's Order and Caption, with every item checked. The
        ' grid changes only on OK, which matches these captions against HeaderText.
        For iOrder As Integer = 0 To mDGV.Columns.Count - 1
            For iCol As Integer = 0 To mDGV.Columns.Count - 1
                Dim mFld As SQLDataGrid.SqlField = mDGV.FieldsCol(mDGV.Columns(iCol).Name)
                If mFld.Hidden <> HiddenMode.Allways Then
                    If mFld.Order = iOrder Then
                        chkListBox.Items.Add(mFld.Caption, True)
                        Exit For
                    End If
                End If
            Next iCol
        Next iOrder
        chkListBox.EndUpdate()
        fResetLayout = True
    End Sub

    Private Sub frmSelectColumns_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TranslateForm(Me, True, False)
    End Sub


    Private Sub chkListBox_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkListBox.ItemCheck
        If Not mfInit Then 'Nicht beim Laden ausführen
            ' ItemCheck fires before the state changes, so a count of 1 with NewValue Unchecked
            ' means the last checked item is being cleared. It is forced back to Checked.
            If chkListBox.CheckedItems.Count = 1 Then
                If e.NewValue = CheckState.Unchecked Then
                    mfInit = True
                    e.NewValue = CheckState.Checked
                    mfInit = False
                End If
            End If
        End If
    End Sub

    Private Sub chkListBox_TabStopChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkListBox.TabStopChanged

    End Sub

End Class
