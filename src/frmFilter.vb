''' <summary>
''' A dialog for editing named filters, each a list of conditions joined by and/or. On load,
''' CopyFilter deep-copies Config.Filters into TempFilter and puts those same copied objects into
''' cboFilter, so picking a filter and editing it changes TempFilter, not the configuration.
''' ShowFilter turns the chosen filter's items into grid rows, and CboFieldsChanged rebuilds each
''' row's compare and value lists to suit its field. Edits set FilterChanged or FilterNamesChanged,
''' except while fInitForm is set. Apply and OK call MakeChanges, which rebuilds ActFilter's items
''' from the rows, copies TempFilter back into Config.Filters and raises OptionsChanged.
''' </summary>
Public Class frmFilter
    Public Event OptionsChanged(ByVal sender As Object, ByVal e As OptionChangedArgs)

    ''' <summary>
    ''' The caller may set this before load, and only its ID is used to find the matching copy in
    ''' TempFilter. Once a filter is selected, this holds that copy from cboFilter, and every edit,
    ''' rename or delete acts on it.
    ''' </summary>
    Public ActFilter As clsFilter

    ''' <summary>
    ''' Set when a filter is added, renamed or deleted. MakeChanges reports it as OptionParam.
    ''' </summary>
    Private FilterNamesChanged As Boolean
    ''' <summary>
    ''' Set when any row of the shown filter changes. Only then does MakeChanges rewrite ActFilter's
    ''' items from the grid.
    ''' </summary>
    Private FilterChanged As Boolean

    ''' <summary>
    ''' Working copy of the filters, keyed by filter ID. It holds the same objects as cboFilter's
    ''' items.
    ''' </summary>
    Private TempFilter As SortedList

    ''' <summary>
    ''' Must match the grid's column order, because the values are used directly as cell and column
    ''' indices.
    ''' </summary>
    Private Enum FILTER_COL
        ID
        JOIN
        FIELD
        COMPARE
        VALUE
    End Enum

    ''' <summary>
    ''' Returns False and shows a message if any filter in TempFilter already has this name,
    ''' otherwise True. The title is translated before it is shown.
    ''' </summary>
    Private Function CheckFilterName(ByVal tName As String, ByVal tTitle As String) As Boolean
        Dim tItem As clsFilter

        For Each tItem In TempFilter.Values
            If tItem.Name = tName Then
                MsgBox(TranslateText("Dieser Name besteht schon!"), MsgBoxStyle.Information, TranslateText(tTitle))
                CheckFilterName = False
                Exit Function
            End If
        Next
        CheckFilterName = True
    End Function

    ''' <summary>
    ''' Commits even when no flag is set, then clears both flags and disables Apply until the next
    ''' edit.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        MakeChanges()
        FilterChanged = False
        FilterNamesChanged = False
        cmdApply.Enabled = False
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        ' Commits only when something changed. MakeChanges always returns True, so the form then
        ' closes either way.
        If (Not (FilterNamesChanged Or FilterChanged)) OrElse MakeChanges() Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds the compare and value choices for one row's field. Filetyp gets only "=" and
    ''' "&lt;&gt;" plus the upper-cased extensions of FileTypes.Types. Größe gets FilterCompare
    ''' without "()" and only the numeric ValueCol entries. Any other field gets all of
    ''' FilterCompare and every ValueCol entry.
    ''' </summary>
    Private Function CboFieldsChanged(ByVal FieldName As String, ByVal ActRow As Integer) As Boolean
        Dim tString() As String
        Dim tValueList() As String
        Dim tCount As Integer

        ' The field is mapped back to its German name so the cases match whatever UI language is
        ' shown.
        Select Case TranslateToGerman(FieldName).ToUpper
            Case "FILETYP"
                tString = {"=", "<>"}
                ReDim tValueList(FileTypes.Types.Count - 1)
                For Each tType In FileTypes.Types
                    tValueList(tCount) = tType.Value.Extension.ToUpper
                    tCount += 1
                Next
            Case "GRÖßE"
                ' One slot shorter than FilterCompare, leaving room for every entry except "()".
                ReDim tString(FilterCompare.Length - 2)
                ReDim tValueList(-1)
                For tCount = 0 To FilterCompare.Length - 1
                    If FilterCompare(tCount) <> "()" Then
                        tString(tCount) = FilterCompare(tCount)
                    End If
                Next
                For Each tStr As KeyValuePair(Of String, String) In ValueCol
                    If IsNumeric(tStr.Value) Then
                        ' Grows by one per numeric entry, in ValueCol's key order. For example,
                        ' {"10","5","abc"} gives {"10","5"}.
                        ReDim Preserve tValueList(tValueList.Length)
                        tValueList(tValueList.Length - 1) = tStr.Value
                    End If
                Next
            Case Else
                tString = FilterCompare
                ReDim tValueList(ValueCol.Count - 1)
                For Each tStr As KeyValuePair(Of String, String) In ValueCol
                    tValueList(tCount) = tStr.Value
                    tCount += 1
                Next
        End Select

        ' Each row's cells get their own item list, because the choices depend on that row's
        ' field. Index 3 is COMPARE and index 4 is VALUE. The cells are emptied, not replaced:
        ' Mono's cell indexer inserts a cell instead of replacing it.
        dvFilter.Item(3, ActRow).Value = Nothing
        With CType(dvFilter.Item(3, ActRow), DataGridViewComboBoxCell)
            .FlatStyle = FlatStyle.Popup
            .Items.Clear()
            .Items.AddRange(tString)
        End With

        dvFilter.Item(4, ActRow).Value = Nothing
        With CType(dvFilter.Item(4, ActRow), DataGridViewComboBoxCell)
            .FlatStyle = FlatStyle.Popup
            .Items.Clear()
            .Items.AddRange(tValueList)
        End With
    End Function

    ''' <summary>
    ''' Attached to the field column's editing combo. When the user commits a new field, it rebuilds
    ''' the row's lists and then tries to keep the row's old compare and value.
    ''' </summary>
    Private Sub FieldComboChanged(ByVal sender As Object, ByVal e As EventArgs)
        With dvFilter
            If .CurrentCell.ColumnIndex = FILTER_COL.FIELD Then
                ' Read before CboFieldsChanged empties these cells.
                Dim tCompare As String = .CurrentRow.Cells(FILTER_COL.COMPARE).Value.ToString
                Dim tValue As String = ""
                If Not (IsNothing(.CurrentRow.Cells(FILTER_COL.VALUE).Value)) Then
                    tValue = .CurrentRow.Cells(FILTER_COL.VALUE).Value.ToString
                End If

                Dim tFilter = CType(sender, ComboBox)
                Dim tFieldName As String = tFilter.SelectedItem.ToString
                CboFieldsChanged(tFieldName, .CurrentRow.Index)

                Dim tItem As DataGridViewComboBoxCell = CType(.Item(FILTER_COL.COMPARE, .CurrentRow.Index), DataGridViewComboBoxCell)
                If tItem.Items.Contains(tCompare) Then
                    tItem.Value = tCompare
                Else
                    ' The old condition is not offered for the new field, so the first one is
                    ' used, e.g. "=" for Filetyp.
                    tItem.Value = tItem.Items(0)
                End If
                tItem = Nothing

                tItem = CType(.Item(FILTER_COL.VALUE, .CurrentRow.Index), DataGridViewComboBoxCell)

                If tItem.Items.Contains(tValue) Then
                    tItem.Value = tValue
                Else
                    ' Filetyp values come only from the fixed extension list, so the first
                    ' extension is taken.
                    If tFieldName = TranslateText("Filetyp") Then
                        tItem.Value = tItem.Items(0)
                    Else
                        ' A size must be numeric, so an unmatched value falls back to "0".
                        If tFieldName = TranslateText("Größe") Then
                            tValue = "0"
                        End If
                        ' The value is added to ValueCol and to this cell's items so the combo
                        ' cell holds a value that is in its list.
                        If Not (ValueCol.ContainsKey(tValue)) Then
                            ValueCol.Add(tValue, tValue)
                        End If
                        CType(dvFilter.Item(FILTER_COL.VALUE, dvFilter.CurrentRow.Index), DataGridViewComboBoxCell).Items.Add(tValue)
                        tItem.Value = tValue
                    End If
                End If
                tItem = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the OptionsChanged arguments. OptionParam tells whether names changed. Value is
    ''' "NoFilter" when names changed and nothing is selected, and the selected filter's ID when
    ''' rows changed, which overrides "NoFilter".
    ''' </summary>
    Private Function MakeChanges() As Boolean
        Dim tArgs As New OptionChangedArgs

        tArgs.OptionTyp = Options.Filter
        tArgs.Value = Nothing
        If FilterNamesChanged Then
            tArgs.OptionParam = True
            If IsNothing(cboFilter.SelectedItem) Then
                tArgs.Value = "NoFilter"
            End If
        Else
            tArgs.OptionParam = False
        End If

        If FilterChanged Then
            With cboFilter
                tArgs.Value = CType(.SelectedItem, clsFilter).ID
            End With

            ' The items are rebuilt from scratch in row order. Each new item goes to
            ' AddItemToFilter with ActFilter before its fields are filled in.
            ActFilter.Items.Clear()
            For Each tRow As DataGridViewRow In dvFilter.Rows
                Dim tNewItem As New clsFilterItem
                AddItemToFilter(ActFilter, tNewItem)

                'Falls Join einen Fehlerwert enthält...
                If tRow.Index = 0 Then
                    tNewItem.Join = ""
                Else
                    ' Any join other than "oder" in its German form is stored as "and".
                    tNewItem.Join = tRow.Cells(FILTER_COL.JOIN).Value.ToString
                    If TranslateToGerman(tNewItem.Join) = "oder" Then
                        tNewItem.Join = "or"
                    Else
                        tNewItem.Join = "and"
                    End If
                End If

                tNewItem.Field = tRow.Cells(FILTER_COL.FIELD).Value.ToString
                ' The shown field text is mapped to its German name, then by index in
                ' FilterFieldsText to the same position in FilterFieldsDBFields. ShowFilter does
                ' the reverse.
                tNewItem.Field = FilterFieldsDBFields(Array.IndexOf(FilterFieldsText, TranslateToGerman(tNewItem.Field)))
                tNewItem.Compare = tRow.Cells(FILTER_COL.COMPARE).Value.ToString
                tNewItem.Value = tRow.Cells(FILTER_COL.VALUE).Value.ToString
            Next
        End If

        ' A fresh copy, so the configuration and the dialog's working set never share objects.
        ' False leaves cboFilter unchanged.
        Config.Filters = CopyFilter(TempFilter, False)

        RaiseEvent OptionsChanged(Me, tArgs)

        ' Always True, so callers cannot tell success from failure.
        MakeChanges = True
    End Function

    ''' <summary>
    ''' Deep-copies a filter list, keeping filter and item IDs. With AddToCombo, each new filter
    ''' object is also put into cboFilter, so the combo and the returned list share objects.
    ''' Non-empty values of fields other than iFiletype are gathered into ValueCol as value-list
    ''' choices.
    ''' </summary>
    Private Function CopyFilter(ByVal ActFilterCol As SortedList, ByVal AddToCombo As Boolean) As SortedList
        Dim NewItem As SortedList = New SortedList
        For Each tFilter As clsFilter In ActFilterCol.Values
            Dim newFilter As New clsFilter
            newFilter.ID = tFilter.ID
            newFilter.Name = tFilter.Name
            If AddToCombo Then
                cboFilter.Items.Add(newFilter)
            End If
            For Each tFilterItem In tFilter.Items
                Dim tNewFilterItem As New clsFilterItem
                With tFilterItem.Value
                    tNewFilterItem.ID = .ID
                    tNewFilterItem.Field = .Field
                    tNewFilterItem.Join = .Join
                    tNewFilterItem.Compare = .Compare
                    tNewFilterItem.Value = .Value
                End With
                newFilter.Items.Add(tNewFilterItem.ID, tNewFilterItem)

                ' Key and value are the same text in ValueCol, so testing ContainsValue keeps keys
                ' unique.
                If tNewFilterItem.Field <> "iFiletype" AndAlso tNewFilterItem.Value <> "" AndAlso Not (ValueCol.ContainsValue(tNewFilterItem.Value)) Then
                    ValueCol.Add(tNewFilterItem.Value, tNewFilterItem.Value)
                End If
            Next
            ' Keyed by ID, so two filters with the same ID make SortedList.Add throw.
            NewItem.Add(newFilter.ID, newFilter)
        Next
        CopyFilter = NewItem
    End Function

    Private Sub frmFilter_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
    End Sub

    ''' <summary>
    ''' fInitForm is set during setup so filling cboFilter and configuring the grid mark nothing as
    ''' changed and show no filter.
    ''' </summary>
    Private Sub frmFilter_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Call SetWindowPos(Me, False)
        Call TranslateForm(Me, True, False)

        ToolTip1.SetToolTip(cmdNew, TranslateText("Neuer Filter"))
        ToolTip1.SetToolTip(cmdEdit, TranslateText("Bearbeiten"))
        ToolTip1.SetToolTip(cmdDel, TranslateText("Filter löschen"))
        ToolTip1.SetToolTip(cmdNewPos, TranslateText("Neu"))
        ToolTip1.SetToolTip(cmdDelPos, TranslateText("Löschen"))

        fInitForm = True

        TempFilter = CopyFilter(Config.Filters, True)

        With dvFilter
            .Columns.Item(FILTER_COL.JOIN).HeaderText = TranslateText("Verknüpfung")
            ' The join column gets combo cells offering the translated "und" and "oder".
            .Columns.Item(FILTER_COL.JOIN).CellTemplate = New DataGridViewComboBoxCell
            With CType(.Columns.Item(FILTER_COL.JOIN).CellTemplate, DataGridViewComboBoxCell)
                .FlatStyle = FlatStyle.Flat
                Dim tString() As String = {TranslateText("und"), TranslateText("oder")}
                .Items.AddRange(tString)
            End With

            .Columns.Item(FILTER_COL.FIELD).HeaderText = TranslateText("Feld")
            .Columns.Item(FILTER_COL.FIELD).CellTemplate = New DataGridViewComboBoxCell
            With CType(.Columns.Item(FILTER_COL.FIELD).CellTemplate, DataGridViewComboBoxCell)
                ' The field choices are FilterFieldsText translated, in the same order that
                ' MakeChanges uses to map back.
                Dim tString(FilterFieldsText.Length - 1) As String
                For tCount = 0 To tString.Length - 1
                    tString(tCount) = TranslateText(FilterFieldsText(tCount))
                Next
                .FlatStyle = FlatStyle.Popup
                .Items.AddRange(tString)
            End With

            .Columns.Item(FILTER_COL.COMPARE).HeaderText = TranslateText("Bedingung")
            .Columns.Item(FILTER_COL.VALUE).HeaderText = TranslateText("Wert")

            ' With no filters there is nothing to edit, so the grid is disabled.
            .Enabled = (TempFilter.Count > 0)

            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With

        fInitForm = False

        ' Done after fInitForm is cleared, so the selection change replaces ActFilter with its
        ' copy and shows its rows.
        If Not (IsNothing(ActFilter)) Then
            cboFilter.SelectedIndex = cboFilter.Items.IndexOf(TempFilter.Item(ActFilter.ID))
        End If
    End Sub

    ''' <summary>
    ''' Row 0 has no row before it, so its join cell is emptied, hidden and made read-only.
    ''' </summary>
    Private Sub MakeFirstCellReadOnly()
        With dvFilter
            If .RowCount > 0 Then
                .Item(FILTER_COL.JOIN, 0).Value = Nothing
                With CType(.Item(FILTER_COL.JOIN, 0), DataGridViewComboBoxCell)
                    .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                    .Items.Clear()
                    .FlatStyle = FlatStyle.Popup
                    .ReadOnly = True
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds a condition row that copies the last row's join and field. The first row defaults to
    ''' Filetyp with an empty join, and the second row gets "und" because row 0's join is empty. ID
    ''' 0 marks a row that is not yet stored in the filter.
    ''' </summary>
    Private Sub MakeNewFilterPos()
        Dim tJoin As String = ""
        Dim tFeld As String = TranslateText("Filetyp")

        If dvFilter.RowCount = 1 Then
            tJoin = TranslateText("und")

        ElseIf dvFilter.RowCount > 1 Then
            tJoin = dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.JOIN).Value.ToString
        End If

        If dvFilter.RowCount <> 0 Then
            tFeld = dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.FIELD).Value.ToString
        End If

        dvFilter.Rows.Add(0, tJoin, tFeld)
        CboFieldsChanged(tFeld, dvFilter.RowCount - 1)
        ' Every new row starts with the first FilterCompare entry.
        dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.COMPARE).Value = FilterCompare(0)
        ' Only a first row gets a default value: "D64" for Filetyp or "0" for Größe. Later rows
        ' copy the value of the row above.
        If dvFilter.RowCount = 1 Then
            If tFeld = TranslateText("Filetyp") Then
                dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.VALUE).Value = FileType.D64.ToString.ToUpper
            ElseIf tFeld = TranslateText("Größe") Then
                dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.VALUE).Value = "0"
            End If
        Else
            dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.VALUE).Value = dvFilter.Rows(dvFilter.RowCount - 2).Cells(FILTER_COL.VALUE).Value
        End If
        MakeFirstCellReadOnly()
        Call SetDGVButtons()
        ' Adding a row counts as an edit. This includes the starting row that ShowFilter adds to
        ' an empty filter, unless fInitForm is set.
        Call FilterPosChange()
    End Sub

    ''' <summary>
    ''' Changes made by code during setup or a rename are ignored. Only user edits enable Apply.
    ''' </summary>
    Private Sub FilterPosChange()
        If Not fInitForm Then
            cmdApply.Enabled = True
            FilterChanged = True
        End If
    End Sub

    Private Sub FilterNamesChange()
        If Not fInitForm Then
            cmdApply.Enabled = True
            FilterNamesChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from a filter's items in their stored order. An empty filter gets one
    ''' starting row, so the grid is never empty for a selected filter.
    ''' </summary>
    Private Sub ShowFilter(ByVal ActFilter As clsFilter)
        With dvFilter
            .Rows.Clear()
            If ActFilter.Items.Count = 0 Then
                MakeNewFilterPos()
            Else
                For Each tFilterPos As KeyValuePair(Of Int32, clsFilterItem) In ActFilter.Items
                    Dim tJoin As String = tFilterPos.Value.Join
                    ' The first row keeps its stored join, which MakeFirstCellReadOnly then
                    ' clears. Later rows map "or" to "oder" and anything else to "und".
                    If .Rows.Count > 0 Then
                        If tJoin = "or" Then
                            tJoin = TranslateText("oder")
                        Else
                            tJoin = TranslateText("und")
                        End If
                    End If
                    ' The stored database field is looked up in FilterFieldsDBFields and shown as
                    ' the translated text at the same index.
                    Dim tFeld As String = TranslateText(FilterFieldsText(Array.IndexOf(FilterFieldsDBFields, tFilterPos.Value.Field)))
                    dvFilter.Rows.Add(tFilterPos.Value.ID, tJoin, tFeld)
                    CboFieldsChanged(tFeld, dvFilter.RowCount - 1)
                    dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.COMPARE).Value = tFilterPos.Value.Compare
                    dvFilter.Rows(dvFilter.RowCount - 1).Cells(FILTER_COL.VALUE).Value = tFilterPos.Value.Value
                    ' Runs for every row, but it only ever acts on row 0.
                    MakeFirstCellReadOnly()
                Next
            End If
            cmdEdit.Enabled = True
            cmdDel.Enabled = True
        End With

        Call SetDGVButtons()
    End Sub

    ''' <summary>
    ''' Keeps free text typed into a value cell. Empty text clears the cell, and a size that is not
    ''' numeric becomes "0". A value new to ValueCol or to this cell is added to ValueCol and to both
    ''' item lists so the cell can keep it.
    ''' </summary>
    Private Sub dvFilter_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dvFilter.CellLeave
        If e.ColumnIndex = FILTER_COL.VALUE Then
            If Not cboDGV Is Nothing Then
                ' Mono has ended the edit and emptied the editing control by now; the cell holds the text.
                Dim tText As String = If(dvFilter.IsCurrentCellInEditMode, cboDGV.Text, CStr(dvFilter.Item(e.ColumnIndex, e.RowIndex).Value))
                If String.IsNullOrWhiteSpace(tText) Then
                    dvFilter.Item(e.ColumnIndex, e.RowIndex).Value = ""
                Else
                    Dim tString As String
                    tString = tText
                    ' Filetyp values come only from the fixed list, so nothing is added for them.
                    ' For Größe, text such as "abc" becomes "0".
                    Select Case TranslateToGerman(dvFilter(FILTER_COL.FIELD, e.RowIndex).Value.ToString).ToUpper
                        Case "FILETYP"
                            Exit Sub
                        Case "GRÖßE"
                            If Not (IsNumeric(tString)) Then
                                tString = "0"
                            Else
                                Dim tInt As Integer
                                Integer.TryParse(tString, tInt)
                            End If
                    End Select
                    If Not (ValueCol.ContainsKey(tString)) OrElse Not CType(dvFilter(e.ColumnIndex, e.RowIndex), DataGridViewComboBoxCell).Items.Contains(tString) Then
                        ' Assigning through the indexer adds the key or overwrites it, so this
                        ' never throws on a duplicate.
                        ValueCol(tString) = tString
                        With CType(dvFilter(e.ColumnIndex, e.RowIndex), DataGridViewComboBoxCell)
                            .Items.Add(tString)
                            cboDGV.Items.Add(tString)
                            Dim tItem As Integer = .Items.IndexOf(tString)
                            cboDGV.SelectedIndex = tItem
                        End With
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any pending edit in the current cell marks the filter as changed.
    ''' </summary>
    Private Sub dvFilter_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dvFilter.CurrentCellDirtyStateChanged
        FilterPosChange()
    End Sub

    ''' <summary>
    ''' Mono's combo box cells raise no CurrentCellDirtyStateChanged: a condition edited by the user
    ''' is seen when it is committed to the current cell. Row 0's hidden join is left out.
    ''' </summary>
    Private Sub dvFilter_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dvFilter.CellValueChanged
        If dvFilter.CurrentCell IsNot Nothing AndAlso dvFilter.CurrentCell.RowIndex = e.RowIndex AndAlso dvFilter.CurrentCell.ColumnIndex = e.ColumnIndex AndAlso (e.RowIndex > 0 OrElse e.ColumnIndex > FILTER_COL.JOIN) Then FilterPosChange()
    End Sub


    ''' <summary>
    ''' The latest editing combo of the field or value column. CellLeave reads it to get typed text
    ''' and to add new items.
    ''' </summary>
    Private cboDGV As ComboBox

    ''' <summary>
    ''' Value cells accept free text with autocomplete, except Filetyp, which is limited to its
    ''' list. Field cells get the handler that rebuilds the row when the field changes.
    ''' </summary>
    Private Sub dvFilter_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dvFilter.EditingControlShowing
        If dvFilter.CurrentCell.ColumnIndex = FILTER_COL.VALUE OrElse dvFilter.CurrentCell.ColumnIndex = FILTER_COL.FIELD Then
            cboDGV = TryCast(e.Control, ComboBox)
            If Not cboDGV Is Nothing Then
                If dvFilter.CurrentCell.ColumnIndex = FILTER_COL.VALUE Then
                    Dim tAuto As ComboBoxStyle = ComboBoxStyle.DropDown
                    Select Case TranslateToGerman(dvFilter(FILTER_COL.FIELD, dvFilter.CurrentRow.Index).Value.ToString).ToUpper
                        Case "FILETYP"
                            tAuto = ComboBoxStyle.DropDownList
                    End Select
                    cboDGV.DropDownStyle = tAuto
                    If tAuto = ComboBoxStyle.DropDown Then
                        cboDGV.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                        cboDGV.AutoCompleteSource = AutoCompleteSource.ListItems
                    End If
                Else
                    ' The editing control is reused between edits, so removing the handler first
                    ' keeps it attached only once.
                    RemoveHandler cboDGV.SelectionChangeCommitted, AddressOf FieldComboChanged
                    AddHandler cboDGV.SelectionChangeCommitted, AddressOf FieldComboChanged
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for a name until it is unique or the box is left empty. An empty answer, which also
    ''' comes from Cancel, adds nothing.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        Dim tText As String = TranslateText("Neue Selektion")
        Do
            tText = InputBox(TranslateText("Bitte geben Sie eine Filter-Bezeichnung an:"), tText)
            If tText <> "" Then
                If Not (CheckFilterName(tText, "Neue Selektion")) AndAlso tText <> "" Then
                    Continue Do
                End If
                If tText <> "" Then
                    ' The new filter starts with ID 0 and no items. Selecting it below shows it,
                    ' which adds one starting row.
                    Dim tFilter As New clsFilter(tText, 0)
                    AddFilterToCol(TempFilter, tFilter)
                    cboFilter.Items.Add(tFilter)
                    cboFilter.SelectedItem = tFilter
                    SetDGVButtons()
                    FilterNamesChange()
                End If
            End If
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Renames the selected filter. Keeping the same name or leaving the box empty changes nothing.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        Dim tText As String = cboFilter.Text
        Do
            tText = InputBox(TranslateText("Selektion ändern:"), TranslateText("Filter"), tText)
            If tText <> "" Then
                If tText <> cboFilter.Text Then
                    If Not (CheckFilterName(tText, "Selektion ändern")) AndAlso tText <> "" Then
                        Continue Do
                    End If
                    If tText <> "" Then
                        ActFilter.Name = tText
                        ' Reassigning the combo item refreshes its shown text. fInitForm stops the
                        ' selection event from reloading the grid and from flagging the change at
                        ' that moment.
                        fInitForm = True
                        cboFilter.Items.Item(cboFilter.SelectedIndex) = ActFilter
                        fInitForm = False
                        FilterNamesChange()
                    End If
                End If
            End If
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Removes the selected filter from TempFilter and cboFilter. FilterChanged is cleared so
    ''' MakeChanges does not write grid rows back. If nothing is left selected, MakeChanges reports
    ''' "NoFilter".
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDel.Click
        TempFilter.Remove(ActFilter.ID)
        cboFilter.Items.Remove(ActFilter)
        cmdEdit.Enabled = Not (cboFilter.SelectedIndex = -1)
        cmdDel.Enabled = cmdEdit.Enabled
        dvFilter.Rows.Clear()
        SetDGVButtons()
        FilterNamesChange()
        FilterChanged = False
    End Sub

    ''' <summary>
    ''' Ignored during setup and during a rename, and when no filter is left selected (Mono
    ''' raises it when cmdDel removes the selected filter).
    ''' </summary>
    Private Sub cboFilter_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFilter.SelectedValueChanged
        If Not fInitForm AndAlso Not IsNothing(cboFilter.SelectedItem) Then
            ActFilter = CType(cboFilter.SelectedItem, clsFilter)
            Call ShowFilter(ActFilter)
        End If
    End Sub

    ''' <summary>
    ''' Values seen in filters or typed by the user, with key equal to value, sorted, and shared
    ''' across all filters as value-list choices.
    ''' </summary>
    Private ValueCol As New SortedList(Of String, String)

    ''' <summary>
    ''' After adding, the new row's field cell becomes current so it can be edited at once.
    ''' </summary>
    Private Sub cmdNewPos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNewPos.Click
        Call MakeNewFilterPos()
        dvFilter.CurrentCell = dvFilter.Item(FILTER_COL.FIELD, dvFilter.RowCount - 1)
    End Sub

    ''' <summary>
    ''' True while code fills controls. FilterPosChange, FilterNamesChange and the selection handler
    ''' then do nothing.
    ''' </summary>
    Private fInitForm As Boolean
    Private Sub SetDGVButtons()
        dvFilter.Enabled = dvFilter.Rows.Count > 0
        ' A filter holds at most 20 condition rows.
        cmdNewPos.Enabled = (dvFilter.Enabled And dvFilter.Rows.Count < 20)
        cmdDelPos.Enabled = dvFilter.Enabled
    End Sub

    Private Sub cmdDelPos_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelPos.Click
        With dvFilter
            If Not (IsNothing(.CurrentRow)) Then
                Dim tActRow As Integer = .CurrentRow.Index
                ' ID "0" marks a row not yet stored in the filter, so only rows with a real ID are
                ' removed from ActFilter.Items.
                If .CurrentRow.Cells(FILTER_COL.ID).Value.ToString <> "0" Then
                    ActFilter.Items.Remove(CType(.CurrentRow.Cells(FILTER_COL.ID).Value, Integer))
                End If
                .Rows.Remove(.CurrentRow)
                ' When row 0 is deleted, the row that moves up to first place has its join hidden.
                If .RowCount > 0 AndAlso tActRow = 0 Then
                    MakeFirstCellReadOnly()
                End If
                Call SetDGVButtons()
                FilterPosChange()
            End If
        End With
    End Sub
End Class
