' Event handlers and helpers of the main window that run searches, feed the two SQL-backed grids
' and write favorites and program starts to the SQLite database. The search boxes either call
' StartSearch directly or restart SearchTimer, so that typing triggers a search once the user
' pauses. ClearSearchFields resets all of these controls while mfNoRequery is raised. MainFileList
' and C64FileList ask the form, through their Fetch events, for tables to join, row counts and
' display values. mtLastWhere and miLastFilterID, set by the search and filter code, decide
' whether a join or a cached count is used. Favorite checkboxes and MakeHistory each open a
' short-lived connection, write, and then requery the affected list.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.IO


Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub ClearImage()
        If Not IsNothing(picPreview.Image) Then picPreview.Image.Dispose()
        ' A disposed picture left in the box would fail at its next paint.
        picPreview.Image = Nothing
    End Sub
    ''' <summary>
    ''' Returns every search control, the file-type selection and the filter sidebar to the
    ''' unfiltered state, and stops both the pending timer and the stop button. mfNoRequery stays
    ''' raised until the very end, because the assignments below fire this file's change handlers.
    ''' </summary>
    Private Sub ClearSearchFields()
        mfNoRequery = True
        cboC64.Text = ""
        cboFilter.SelectedIndex = 0
        cboMainFile.Text = ""
        cboPath.Text = ""
        cboImage.Text = ""
        lblFavorites.Checked = False
        SetNewFileState(False, False)
        SearchTimer.Enabled = False
        cmdStopSearch.Enabled = False
        cmdStopSearch.BackColor = Me.BackColor
        ' An empty mtLastWhere, together with new-files mode off, lets both FetchRowCount handlers
        ' supply the cached totals.
        mtLastSearch = ""
        mtLastWhere.Clear()
        cboFileTypes.SetItemChecked(0, True)
        ' The handler is called by hand with index 0 going from Unchecked to Checked, so it takes
        ' its "all" branch and checks every sub-item as well.
        cboFileTypes_ItemCheck(cboFileTypes, New ItemCheckEventArgs(0, CheckState.Checked, CheckState.Unchecked))
        cboFileTypes.RefreshCaption()
        Me.cboFilter.SelectedIndex = 0
        ' Only a real filter, one with an ID above 0, has its own sidebar button, keyed by the ID
        ' text. That button is unchecked before NoFilter is checked and the ID is reset to 0.
        If miLastFilterID > 0 Then
            Me.SideBar.Groups(GetViewText(View.Filter)).Buttons(miLastFilterID.ToString).Checked = False
        End If
        Me.SideBar.Groups(GetViewText(View.Filter)).Buttons("NoFilter").Checked = True
        miLastFilterID = 0
        mfNoRequery = False
    End Sub
    Private Sub cmdAllC64_Click(sender As System.Object, e As System.EventArgs) Handles cmdAllC64.Click
        Me.Cursor = Cursors.WaitCursor
        BuildC64List(-1)
        SelectedItem.Clear()
        SetButtons()
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub cmdStopSearch_Click(sender As System.Object, e As System.EventArgs) Handles cmdStopSearch.Click
        ' Clearing the fields first means the main list rebuilt below runs with no WHERE text and
        ' no filter.
        ClearSearchFields()
        Me.Cursor = Cursors.WaitCursor
        BuildMainFileList(7)
        SelectedItem.Clear()
        SetButtons()
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub cboC64_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cboC64.KeyDown
        If e.KeyCode = Keys.Enter Then StartSearch()
    End Sub
    Private Sub cboC64_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles cboC64.SelectedValueChanged
        StartSearch()
    End Sub
    ''' <summary>
    ''' Shared by all four search boxes. Switching the timer off and on restarts its interval, so
    ''' each keystroke postpones the search until typing pauses. Text that fails
    ''' CheckMinSearchTextLength leaves the timer as it was.
    ''' </summary>
    Private Sub cboSearch_TextChanged(sender As Object, e As System.EventArgs) Handles cboC64.TextChanged, cboMainFile.TextChanged, cboPath.TextChanged, cboImage.TextChanged
        If CheckMinSearchTextLength(CType(sender, ComboBox).Text) Then
            SearchTimer.Enabled = False
            SearchTimer.Enabled = True
        End If
    End Sub
    Private Sub cboFileTypes_DropDownClosing(sender As Object, e As CheckComboBox.CCBoxEventArgs) Handles cboFileTypes.DropDownClosing
        ' The search is rerun only when the checked set changed while the drop-down was open.
        If cboFileTypes.ValueChanged Then StartSearch()
    End Sub
    ''' <summary>
    ''' ItemCheck is raised before the state changes, so e.CurrentValue is the old state. mfLoad
    ''' blocks re-entry, since each SetItemChecked below raises this event again.
    ''' </summary>
    Private Sub cboFileTypes_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles cboFileTypes.ItemCheck
        If mfLoad Then Exit Sub
        mfLoad = True
        With cboFileTypes
            If e.Index = 0 Then
                ' Item 0 is the "all" entry: if it was unchecked (0), every sub-item is checked,
                ' and if it was checked, all are unchecked. Unchecking a single type while "all"
                ' is checked unchecks "all" too, and mfLoad keeps that change from cascading to
                ' the other sub-items.
                Dim blValue As Boolean = e.CurrentValue = 0 'all Check ? -> subitems auf gleichen wert
                For n As Integer = 1 To .Items.Count - 1
                    .SetItemChecked(n, blValue)
                Next
            ElseIf e.NewValue = 0 AndAlso cboFileTypes.GetItemChecked(0) = True Then
                'subitem unchecked - all uncheck 
                cboFileTypes.SetItemChecked(0, False)
            End If
        End With
        mfLoad = False
    End Sub
    Private Sub cboFilter_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboFilter.SelectedIndexChanged
        ' The selected item's Key, not its index or text, is what DoFilter receives.
        DoFilter(CType(cboFilter.Items(cboFilter.SelectedIndex), ImageComboItem).Key)
    End Sub
    Private Sub cboImage_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cboImage.KeyDown
        If e.KeyCode = Keys.Enter Then StartSearch()
    End Sub
    Private Sub cboImage_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles cboImage.SelectedValueChanged
        If CheckMinSearchTextLength(cboImage.Text) Then StartSearch()
    End Sub
    ''' <summary>
    ''' Shared by all listed menu items. A command runs only when no other named, visible form is
    ''' open; otherwise nothing is run.
    ''' </summary>
    Private Sub Menu_Click(sender As Object, e As EventArgs) Handles mnuExit.Click, mnuCheckDB.Click, mnuCompactDB.Click, mnuOptions.Click, mnuDetails.Click, mnuDelete.Click, mnuOpenPath.Click, mnuRefreshFile.Click, mnuInfo.Click, mnuCopy.Click, mnuMove.Click, mnuExtractPrg.Click, mnuBasHex.Click, mnuPage.Click, mnuClipboard.Click, mnuSearchPRG.Click, mnuImportFile.Click, mnuImportFolder.Click, mnuNewDB.Click, mnuOpenDB.Click, mnuCompare.Click
        Dim NoOpenForm As Boolean = True
        Dim n As Integer

        'Prüfen ob irgendein Fenster bis auf mainForm offen ist
        With Application.OpenForms
            ' The loop stops at 1, so index 0 of OpenForms is never checked. Forms with an empty
            ' Name do not count.
            For n = .Count - 1 To 1 Step -1 'nicht mainform prüfen
                If Not .Item(n).Name = "" AndAlso .Item(n).Visible Then
                    NoOpenForm = False
                    Exit For
                End If
            Next
        End With
        If NoOpenForm Then
            ' The command name is the item name without its three-letter prefix, so mnuCompactDB
            ' sends "CompactDB".
            DoCommand(CType(sender, ToolStripMenuItem).Name.Substring(3))
        Else
            With CType(sender, ToolStripMenuItem)
                If .ShowShortcutKeys Then
                    Dim sKey As Keys = .ShortcutKeys
                End If
            End With
        End If
    End Sub
    Private Sub mnuNewFiles_Click(sender As Object, e As EventArgs) Handles mnuNewFiles.Click
        ' Flips new-files mode from the checkbox's current state. The second argument is True here
        ' and in the checkbox handler, but False when ClearSearchFields switches the mode off.
        SetNewFileState(Not chkNewFiles.Checked, True)
    End Sub
    Private Sub chkFavourites_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles lblFavorites.CheckedChanged
        StartSearch()
    End Sub
    Private Sub chkNewFiles_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkNewFiles.CheckedChanged
        SetNewFileState(chkNewFiles.Checked, True)
    End Sub
    Private Sub mnuSplitLists_Click(sender As Object, e As EventArgs) Handles mnuSplitLists.Click
        ' "0" becomes "1", and any other stored value becomes "0". The text is then converted to
        ' the WinForms Orientation, where 0 is Horizontal and 1 is Vertical.
        Config("SplitOrientMainLists").Value = IIf(Config("SplitOrientMainLists").Value = "0", "1", "0").ToString
        splitMainLists.Orientation = CType(Config("SplitOrientMainLists").Value, Orientation)
    End Sub
    Private Sub Panel_ClosedButtonClick(sender As Object) Handles lblC64List.ClosedButtonClick, lblMainList.ClosedButtonClick, lblEmulatoren.ClosedButtonClick, lblPreview.ClosedButtonClick
        ' Each panel label's Tag holds its view name. While the chronic view is active, the main
        ' list panel's close button toggles the chronic view instead of the main list.
        Dim strViewName As String = CType(sender, Label).Tag.ToString
        If strViewName = GetViewText(View.Mainlist) AndAlso IsViewActive(View.Chronic) Then strViewName = GetViewText(View.Chronic)
        ToggleView(strViewName)
    End Sub
    Private Sub picPreview_DoubleClick(sender As Object, e As EventArgs) Handles picPreview.DoubleClick
        StartSelectedFile()
    End Sub
    Private Sub SearchTimer_Tick(sender As Object, e As System.EventArgs) Handles SearchTimer.Tick
        StartSearch()
    End Sub
    ''' <summary>
    ''' Prepares an "Archiv-Temp" folder and stores its path in Config("TempPath"). An empty
    ''' argument falls back to the system temp folder, and the folder name is appended unless the
    ''' path already ends with it, with or without a trailing backslash.
    ''' </summary>
    Private Sub CreateTempPath(tPath As String)
        Try
            If tPath = "" Then tPath = Path.GetTempPath()

            If Not tPath.EndsWith("Archiv-Temp") AndAlso Not tPath.EndsWith("Archiv-Temp\") Then tPath = QualifyPath(tPath) + "Archiv-Temp"
            ' An existing folder is removed through DeleteTempPath and created again. If it still
            ' exists after the delete, it is kept as it is.
            If System.IO.Directory.Exists(tPath) Then DeleteTempPath(tPath)
            If Not System.IO.Directory.Exists(tPath) Then
                IO.Directory.CreateDirectory(tPath)
                If Not System.IO.Directory.Exists(tPath) Then
                    MessageBox.Show("Error to create temp path: " & tPath, AppName)
                    ' "0" marks a failure, yet it is still stored, passed through QualifyPath like
                    ' a real path.
                    tPath = "0"
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Create TempPath: " & ex.Message, AppName)
            tPath = "0"
        End Try
        Config("TempPath").Value = QualifyPath(tPath)
    End Sub
    ''' <summary>
    ''' Records a program start: it raises the start counters, appends a History row, then requeries
    ''' the lists that show them. A C64 file ID above 0 updates that C64Files row; otherwise only
    ''' the MainFiles row's last-start time is set.
    ''' </summary>
    Private Sub MakeHistory(iMainID As Integer, iC64FileID As Integer, iEmulID As Integer, tHistoryParam As String)
        Try
            Using cn As New SQLite.SQLiteConnection(ConnectionPath)
                cn.Open()

                Dim cmd As New SQLite.SQLiteCommand(cn)
                If iC64FileID > 0 Then
                    ' ifnull turns a NULL start count into 0 first, so the first start stores 1.
                    cmd.CommandText = "UPDATE C64Files SET iStartCount=ifnull(iStartCount,0)+1, tsLastStarted = @Date WHERE ID = @ID;"
                    With cmd.Parameters
                        .Add(New SQLite.SQLiteParameter("@Date", DateToSQL(Now)))
                        .Add(New SQLite.SQLiteParameter("@ID", iC64FileID))
                    End With
                    cmd.ExecuteNonQuery()
                Else
                    cmd.CommandText = "UPDATE MainFiles SET tsLastStarted = @Date WHERE ID = @ID;"
                    With cmd.Parameters
                        .Add(New SQLite.SQLiteParameter("@Date", DateToSQL(Now)))
                        .Add(New SQLite.SQLiteParameter("@ID", iMainID))
                    End With
                    cmd.ExecuteNonQuery()
                End If

                cmd.CommandText = "INSERT INTO History (ID,MainFiles_ID,C64Files_ID,tProg,tParam,tsStarted) " & _
                    "VALUES (@ID,@MainFiles_ID,@C64Files_ID,@tProg,@tParam,@tsStarted)"
                ' The new row's ID comes from the in-memory FileManager.MaxHistoryID, raised
                ' before the insert rather than read from the database. That counter therefore has
                ' to match the table's highest ID.
                FileManager.MaxHistoryID += 1
                With cmd.Parameters
                    .AddWithValue("@ID", FileManager.MaxHistoryID)
                    .AddWithValue("@MainFiles_ID", iMainID)
                    ' IDs of 0 are stored as NULL, as is an empty parameter string below.
                    If iC64FileID = 0 Then .AddWithValue("@C64Files_ID", DBNull.Value) Else .AddWithValue("@C64Files_ID", iC64FileID)
                    ' The program column joins, with backslashes, three values from gEmulList for
                    ' iEmulID: the emulator's type, its ID and the file name of its path.
                    If iEmulID = 0 Then .AddWithValue("@tProg", DBNull.Value) _
                    Else .AddWithValue("@tProg", CStr(gEmulList(iEmulID).EmulType) & "\" & gEmulList(iEmulID).ID & "\" & GetFileName(gEmulList(iEmulID).Path))
                    ' Only spaces are trimmed from the parameter string; tabs and other whitespace
                    ' stay.
                    If tHistoryParam = "" Then .AddWithValue("@tParam", DBNull.Value) Else .AddWithValue("@tParam", tHistoryParam.Trim(New Char() {Chr(32)}))
                    .AddWithValue("@tsStarted", DateToSQL(Now))
                End With
                cmd.ExecuteNonQuery()
                ' HistoryCount is raised by one here instead of being counted again from the
                ' table.
                FileManager.HistoryCount += 1 'Optimierung: wegen HistoryCount
                ' The C64 list is requeried only when it is showing and its start-count column is
                ' visible.
                If iC64FileID > 0 AndAlso IsViewActive(View.C64list) AndAlso C64FileList.Columns("iStartCount").Visible Then C64FileList.RequeryActView()
                ChronicList.Requery(True)
            End Using
        Catch ex As Exception
            ' A failure in any update or the insert lands here. The cursor is reset before the
            ' message, and statements that already ran are not undone.
            Me.Cursor = Cursors.Default
            MsgBox("Write History: " & Err.Description)
        End Try
    End Sub
    Private Sub RemoveDBEntry(tDBPath As String)
        ' The path must be present in Config.Databases. The sidebar button is found using the same
        ' path as its key.
        Config.Databases.RemoveAt(Config.Databases.IndexOfValue(tDBPath))
        Me.SideBar.Groups(GetViewText(View.Database)).Buttons.Remove(Me.SideBar.Groups(GetViewText(View.Database)).Buttons(tDBPath))
    End Sub
    ''' <summary>
    ''' Switching each grid to Fill and straight back to None sizes its columns to the grid width
    ''' once. Those widths then stay fixed until the user changes them.
    ''' </summary>
    Private Sub ResizeAllListFirstTime()
        Me.MainFileList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.MainFileList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Me.C64FileList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.C64FileList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Me.ChronicList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Me.ChronicList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
    End Sub
    ''' <summary>
    ''' The options form is created and positioned once, then reused on later calls. A non-empty
    ''' ProfilID is handed over before the modal dialog opens; an empty one leaves the previous
    ''' value.
    ''' </summary>
    Private Sub ShowOptions(ProfilID As String)
        If IsNothing(OptionsForm) Then
            OptionsForm = New frmOptions(Me.imgMain)
            SetWindowPos(OptionsForm)
        End If
        If ProfilID <> "" Then OptionsForm.EmuIDProfilID = ProfilID
        OptionsForm.ShowDialog()
    End Sub
    ''' <summary>
    ''' With no WHERE text and new-files mode off, the list holds every main file, so the cached
    ''' MainFilesCount is supplied. Otherwise RowCount is left as the grid passed it.
    ''' </summary>
    Private Sub MainFileList_FetchRowCount(sender As Object, ByRef RowCount As Integer) Handles MainFileList.FetchRowCount
        If mtLastWhere.Length = 0 AndAlso Not mnuNewFiles.Checked Then
            RowCount = FileManager.MainFilesCount
        End If
    End Sub
    ''' <summary>
    ''' Tells the grid which tables its temporary result is built from: MainFiles alone (alias F),
    ''' or MainFiles joined to C64Files through C64Files.MainFiles_ID.
    ''' </summary>
    Private Sub MainFileList_FetchSQLTempTable(sender As Object, e As FetchTempTableArgs) Handles MainFileList.FetchSQLTempTable
        Dim mfWithC64 As Boolean = False
        e.FirstTable = "Mainfiles"
        e.FirstTableAlias = "F"
        e.FirstTablePrimaryKey = "ID"
        e.FirstTablePrimaryKeyAlias = "FID"
        e.FirstTableKeyToSecond = "ID"
        ' Only the filter fields tProgram, iSize and tExtension need C64Files, and a single such
        ' field is enough to switch the join on.
        If miLastFilterID > 0 Then 'Filter C64Files Felder
            For Each FilterItem As KeyValuePair(Of Integer, clsFilterItem) In CType(Config.Filters(miLastFilterID), clsFilter).Items
                Select Case FilterItem.Value.Field
                    Case "tProgram", "iSize", "tExtension"
                        mfWithC64 = True
                        Exit For
                    Case Else
                End Select
            Next
        End If
        ' The join is used for C64 search text or for such a filter field. One main file can match
        ' several C64 files, so DISTINCT keeps each main file to one row.
        If cboC64.Text <> "" OrElse mfWithC64 Then
            e.UseDistinct = True
            e.SecondTable = "C64Files"
            e.SecondTablePrimaryKey = "ID"
            e.SecondTableKeyToFirst = "MainFiles_ID"
        End If
        ' Only the file name sort gets collate nocase, so "abc" and "ABC" sort together.
        If e.SortColumn = "tFilename" Then e.SortColumnCase = " collate nocase" 'Case-Insensitive
        e.SortColumnTable = ""
    End Sub
    Private Sub MainFileList_KeyDown(sender As Object, e As KeyEventArgs) Handles MainFileList.KeyDown
        ' Marking Ctrl+A as handled keeps the grid from selecting all rows.
        If e.Modifiers = Keys.Control AndAlso e.KeyValue = Keys.A Then e.Handled = True
    End Sub
    Private Sub MainFileList_FetchContent(sender As Object, e As FetchEventArgs) Handles MainFileList.FetchContent
        ' Every value this event delivers goes through CBool, so it must be a number or Boolean
        ' text: 0 gives False and any other number gives True.
        e.Value = CBool(e.Value)
    End Sub
    ''' <summary>
    ''' Saves a favorite checkbox click at once instead of waiting for the edit to end.
    ''' </summary>
    Private Sub MainFileList_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MainFileList.CellContentClick
        If e.RowIndex < 0 Then Exit Sub
        Select Case MainFileList.Columns(e.ColumnIndex).Name
            Case "F.iFavorite"
                ' When the content click arrives, the cell's Value still holds the old state, so
                ' the pending state is read from EditedFormattedValue.
                Dim nowValue As Boolean = CBool(CType(MainFileList.CurrentCell, DataGridViewCheckBoxCell).EditedFormattedValue)
                ' CInt(True) is -1 in Visual Basic, so MainFiles stores -1 for a favorite and 0
                ' otherwise.
                MainFileList.SetValue(e.RowIndex, e.ColumnIndex, CInt(nowValue).ToString)
                MainFileList.EndEdit()
                ' Moving the current cell to another visible column takes focus off the checkbox
                ' cell once the edit is committed.
                For n As Integer = 0 To MainFileList.ColumnCount - 1
                    If MainFileList.Columns(n).Visible AndAlso MainFileList.Columns(n).DisplayIndex <> e.ColumnIndex Then
                        MainFileList.CurrentCell = MainFileList.Rows(e.RowIndex).Cells(n)
                        Exit For
                    End If
                Next
                Try
                    Using cn As New SQLite.SQLiteConnection(ConnectionPath)
                        cn.Open()
                        Dim cmd As New SQLite.SQLiteCommand(cn)
                        cmd.CommandText = "UPDATE MainFiles SET iFavorite=@iFavorite WHERE ID = @ID"
                        With cmd.Parameters
                            .Add(New SQLite.SQLiteParameter("@iFavorite", CInt(nowValue)))
                            .Add(New SQLite.SQLiteParameter("@ID", CInt(MainFileList.Item("F.ID", e.RowIndex).Value)))
                        End With
                        cmd.ExecuteNonQuery()
                        cmd.Dispose()
                    End Using
                    MainFileList.RequeryColumn("")
                Catch ex As Exception
                    MessageBox.Show("Error " + ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
        End Select
    End Sub
    Private Sub MainFileList_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles MainFileList.CellClick
        If e.RowIndex < 0 OrElse C64FileList.IsLoading Then Exit Sub
        ' A click in the tPath column opens the stored path with OpenFilePath.
        If MainFileList.Columns(e.ColumnIndex).Name = "tPath" Then OpenFilePath(MainFileList.Item(e.ColumnIndex, e.RowIndex).Value.ToString)
    End Sub
    Private Sub MainFileList_DoubleClick(sender As Object, e As System.EventArgs) Handles MainFileList.DoubleClick
        ListDoubleClick()
    End Sub
    Private Sub MainFileList_LoadingTime(sender As Object, Seconds As Double, RowCount As Integer) Handles MainFileList.LoadingTime
        ' The load time is kept in the grid's Tag with two decimals in the current culture's
        ' format, so 1.236 seconds becomes "1.24" or "1,24". The captions are refreshed
        ' afterwards.
        MainFileList.Tag = String.Format("{0:0.00}", Seconds)
        ShowListCaptions(SelectedLists.MainFiles)
    End Sub
    Private Sub MainFileList_FetchFieldsProperties(Fields As Dictionary(Of String, SQLDataGrid.SqlField)) Handles MainFileList.FetchFieldsProperties
        Call SetListColumns(MainFileList, Fields)
    End Sub
    Private Sub MainFileList_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MainFileList.MouseUp
        ' Only clicks on a row or a column header are handled. A right click on a cell selects the
        ' row and opens the context menu, and a right click on a header opens the column dialog.
        ' Any other click on a cell loads that row through GetListItem.
        With MainFileList.HitTest(e.X, e.Y)
            If .RowIndex >= 0 OrElse .Type = DataGridViewHitTestType.ColumnHeader Then
                If e.Button = MouseButtons.Right Then
                    If .Type = DataGridViewHitTestType.Cell Then
                        Call SelectRow(MainFileList, .RowIndex)
                        popMenu.Show(MainFileList, New Point(e.X, e.Y))
                    ElseIf .Type = DataGridViewHitTestType.ColumnHeader Then
                        MainFileList.ShowColumnDialog(e.X, e.Y)
                    End If
                ElseIf .Type = DataGridViewHitTestType.Cell Then
                    GetListItem(MainFileList, .RowIndex)
                End If
            End If
        End With
    End Sub
    Private Sub MainFileList_SelectionChanged(sender As Object, e As System.EventArgs) Handles MainFileList.SelectionChanged
        ' Selection changes during loading are ignored. Afterwards the current row is loaded, so
        ' keyboard moves act like clicks.
        If MainFileList.IsLoading Then Exit Sub
        GetListItem(MainFileList, MainFileList.CurrentRow.Index)
    End Sub
    Private Sub C64FileList_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles C64FileList.CellClick
        If e.RowIndex < 0 OrElse C64FileList.IsLoading Then Exit Sub
        If C64FileList.Columns(e.ColumnIndex).Name = "tPath" Then OpenFilePath(C64FileList.Item(e.ColumnIndex, e.RowIndex).Value.ToString)
    End Sub
    Private Sub C64FileList_DoubleClick(sender As Object, e As System.EventArgs) Handles C64FileList.DoubleClick
        ListDoubleClick()
    End Sub
    Private Sub C64FileList_LoadingTime(sender As Object, Seconds As Double, RowCount As Integer) Handles C64FileList.LoadingTime
        C64FileList.Tag = String.Format("{0:0.00}", Seconds)
        ShowListCaptions(SelectedLists.C64Files)
    End Sub
    Private Sub C64FileList_FetchContent(sender As Object, e As FetchEventArgs) Handles C64FileList.FetchContent
        ' The row's file type is read from the grid cache, and it decides how the size and the
        ' program name are shown.
        Dim ftListFileType As FileType = CType(C64FileList.GetCacheValue(e.RowIndex, "iFiletype"), FileType)
        Select Case e.Column
            ' The stored size is formatted by GetFileSize according to the row's file type.
            Case "iSize" : e.Value = GetFileSize(CLng(e.Value), ftListFileType)
            Case "tProgram", "C.iFavorite"
                If e.Column <> "C.iFavorite" Then
                    ' Names of Unknown and the listed image and archive types are shown as stored.
                    ' Every other type jumps to SetIcon.
                    Select Case ftListFileType
                        Case FileType.Unknown, FileType.D64, FileType.T64, FileType.G64, FileType.D81, FileType.LNX, FileType.Z64, FileType.NIB, FileType.SFX, FileType.SDA, FileType.ARC 'gepackte Dateien
                        Case Else : GoTo SetIcon
                    End Select
                Else
                    ' Val turns the stored "-1" into -1, which CBool makes True, so the cell shows
                    ' as checked.
                    e.Value = CBool(Val(e.Value))
                End If
        End Select
        ' Ends here so that the SetIcon part runs only for program names reached through GoTo.
        Exit Sub
SetIcon:
        ' With the C64 font option on, names are shown in upper case.
        If CBool(Config("UseC64FontInList").Value) Then e.Value = e.Value.ToString.ToUpper 'Schriftzeichen Umsetzung
        ' PRG and P00 get no icon. Every other type gets the icon whose index equals its FileType
        ' value.
        If Not ftListFileType = FileType.PRG AndAlso Not ftListFileType = FileType.P00 Then e.IconIndex = CInt(ftListFileType) 'Icon
    End Sub
    Private Sub C64FileList_FetchFieldsProperties(Fields As Dictionary(Of String, SQLDataGrid.SqlField)) Handles C64FileList.FetchFieldsProperties
        Call SetListColumns(C64FileList, Fields)
    End Sub
    ''' <summary>
    ''' Same rule as the main list, using the cached C64Count.
    ''' </summary>
    Private Sub C64FileList_FetchRowCount(sender As Object, ByRef RowCount As Integer) Handles C64FileList.FetchRowCount
        If mtLastWhere.Length = 0 AndAlso Not mnuNewFiles.Checked Then
            RowCount = FileManager.C64Count
        End If
    End Sub
    ''' <summary>
    ''' C64Files (alias C) is the first table, joined to Mainfiles on MainFiles_ID = ID. By default
    ''' the sort uses a Mainfiles column.
    ''' </summary>
    Private Sub C64FileList_FetchSQLTempTable(sender As Object, e As FetchTempTableArgs) Handles C64FileList.FetchSQLTempTable
        e.FirstTable = "C64Files"
        e.FirstTableAlias = "C"
        e.FirstTablePrimaryKey = "ID"
        e.FirstTablePrimaryKeyAlias = "C64ID"
        e.FirstTableKeyToSecond = "MainFiles_ID"
        e.SecondTable = "Mainfiles"
        e.SecondTablePrimaryKey = "ID"
        e.SecondTableKeyToFirst = "ID"
        e.SortColumnTable = e.SecondTable
        Select Case e.SortColumn.ToUpper
            ' These sort columns live in C64Files, so the sort table is cleared for them.
            Case "ISIZE", "TPROGRAM", "TEXTENSION", "TMEMO", "ISTARTCOUNT", "C.IFAVORITE" 'Spalten in C64Files vorhanden?
                Dim mfFieldFilter As Boolean = False
                If miLastFilterID > 0 Then 'Filter C64Files Felder
                    For Each FilterItem As KeyValuePair(Of Integer, clsFilterItem) In CType(Config.Filters(miLastFilterID), clsFilter).Items
                        Select Case FilterItem.Value.Field
                            Case "tProgram", "iSize", "tExtension", "tMemo", "iStartcount", "C.iFavorite"
                            ' Any filter field outside this list sets mfFieldFilter and ends the
                            ' scan.
                            Case Else : mfFieldFilter = True : Exit For
                        End Select
                    Next
                End If
                e.SortColumnTable = ""
                ' The Mainfiles join is dropped when there is no WHERE text. It is also dropped
                ' when nothing else needs it: no main-file, path or image text, no other filter
                ' field, and every file type checked. The checked count includes the "all" entry,
                ' so with 10 types it must be 11.
                If mtLastWhere.Length = 0 OrElse (cboMainFile.Text = "" AndAlso cboPath.Text = "" AndAlso cboImage.Text = "" AndAlso Not mfFieldFilter AndAlso cboFileTypes.CheckedItems.Count = FileTypes.Types.Count + 1) Then
                    e.SecondTable = "" 'kein join nach C64Files
                End If
        End Select
        ' Program names sort case-insensitively only while the join stays in place.
        If e.SortColumn.ToUpper = "TPROGRAM" AndAlso e.SecondTable <> "" Then e.SortColumnCase = " collate nocase" 'Case-Insensitive
    End Sub
    Private Sub C64FileList_KeyDown(sender As Object, e As KeyEventArgs) Handles C64FileList.KeyDown
        If e.Modifiers = Keys.Control AndAlso e.KeyValue = Keys.A Then e.Handled = True
    End Sub
    Private Sub C64FileList_SelectionChanged(sender As Object, e As System.EventArgs) Handles C64FileList.SelectionChanged
        If C64FileList.IsLoading Then Exit Sub
        GetListItem(C64FileList, C64FileList.CurrentRow.Index)
    End Sub
    Private Sub C64FileList_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles C64FileList.MouseUp
        With C64FileList.HitTest(e.X, e.Y)
            ' Same routing as the main list's mouse-up, except that here the context menu is shown
            ' before the row is selected.
            If .RowIndex >= 0 OrElse .Type = DataGridViewHitTestType.ColumnHeader Then
                If e.Button = MouseButtons.Right Then
                    If .Type = DataGridViewHitTestType.Cell Then
                        popMenu.Show(C64FileList, New Point(e.X, e.Y))
                        Call SelectRow(C64FileList, .RowIndex)
                    ElseIf .Type = DataGridViewHitTestType.ColumnHeader Then
                        C64FileList.ShowColumnDialog(e.X, e.Y)
                    End If
                ElseIf .Type = DataGridViewHitTestType.Cell Then
                    GetListItem(C64FileList, .RowIndex)
                End If
            End If
        End With
    End Sub
    Private Sub C64FileList_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles C64FileList.CellContentClick
        If e.RowIndex < 0 Then Exit Sub
        Select Case C64FileList.Columns(e.ColumnIndex).Name
            Case "C.iFavorite"
                ' The pending checkbox state is read the same way as in the main list.
                Dim nowValue As Boolean = CBool(CType(C64FileList.CurrentCell, DataGridViewCheckBoxCell).EditedFormattedValue)
                C64FileList.SetValue(e.RowIndex, e.ColumnIndex, CInt(nowValue).ToString)
                C64FileList.EndEdit()
                For n As Integer = 0 To C64FileList.ColumnCount - 1
                    If C64FileList.Columns(n).Visible AndAlso C64FileList.Columns(n).DisplayIndex <> e.ColumnIndex Then
                        C64FileList.CurrentCell = C64FileList.Rows(e.RowIndex).Cells(n)
                        Exit For
                    End If
                Next
                Try
                    Using cn As New SQLite.SQLiteConnection(ConnectionPath)
                        cn.Open()
                        Dim cmd As New SQLite.SQLiteCommand(cn)
                        cmd.CommandText = "UPDATE C64Files SET iFavorite=@iFavorite WHERE ID = @ID"
                        With cmd.Parameters
                            ' Unlike MainFiles, C64Files gets the text "-1" for a favorite and
                            ' NULL otherwise. FetchContent turns this back into a checkbox state
                            ' through Val.
                            .Add(New SQLite.SQLiteParameter("@iFavorite", IIf(nowValue, "-1", DBNull.Value)))
                            .Add(New SQLite.SQLiteParameter("@ID", CInt(C64FileList.Item("C.ID", e.RowIndex).Value)))
                        End With
                        cmd.ExecuteNonQuery()
                        cmd.Dispose()
                    End Using
                    C64FileList.RequeryColumn("")
                Catch ex As Exception
                    MessageBox.Show("Error: " + ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
        End Select
    End Sub

End Class
