' Builds and runs the main window of an archive browser over a SQLite database, with three grids
' (main files, C64 files, chronicle) that share one split panel, plus a sidebar, search fields and
' a preview list. The constructor wires the controls and fills the sidebar from Config, and Load
' then restores the splitter positions. Shown opens the database once, after Load has set mfStart,
' and clearing mfStart there is what allows ToggleView to act. SetButtons and ShowListCaptions
' rebuild the menu state and the list captions from SelectedItem, the search fields and the grids'
' load state. FormClosing writes the layout and the grid columns back into Config, and FormClosed
' saves the config file and removes the temporary data.
Imports System.Text
Imports C64Archiv.CheckComboBox
Imports System.Timers
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports System.Diagnostics

Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend FileManager As New clsImport
    ''' <summary>
    ''' When this is empty and new-file mode is off, GetDataCount shows the list's overall total
    ''' rather than the limited count.
    ''' </summary>
    Private mtLastWhere As New StringBuilder
    Friend TypeManager As New FileExtension
    ''' <summary>
    ''' ShowListCaptions stops this watch and uses its elapsed seconds as the query time shown in a
    ''' caption.
    ''' </summary>
    Private ListTimer As New Stopwatch
    Private ActSidPlayer As New SidPlayerSettings
    ''' <summary>
    ''' Used in pairs by index with SearchCompareText: the operator at index 0 goes with the first
    ''' caption, and the one at index 1 with the second.
    ''' </summary>
    Private SearchCompare() As String = {">", "()"}
    Private SearchCompareText() As String = {"beginnt mit", "enthält"}
    Private myDelegate As New UpdateTextBoxDelg(AddressOf UpdateTextBox)
    Private myDelegateErr As New UpdateLabelDlg(AddressOf UpdateLabel)
    ' The sidebar's distance to the form's right and bottom edges, as designed.
    Private mSidebarMargin As Size

    Public Sub New()

        ' Holds the index of the newest item in cboFileTypes, so that each added type can be
        ' checked right after it is added.
        Dim iType As Integer = 0
        Dim sItem As String
        Dim ActType As KeyValuePair(Of FileType, FileProperty)
        Dim ImportDropDown As ToolStripDropDown
        Dim ViewValues As Array
        Dim sFilterView As String
        Dim ActFilter As clsFilter

        ' Stays set until the end of frmMain_Load.
        mfLoad = True

        InitializeComponent()

        Me.DoubleBuffered = True
        splitSidebar.Visible = False
        ' Taken before anything else is resized; frmMain_Load subtracts it from the final
        ' ClientSize to size the sidebar.
        mSidebarMargin = ClientSize - splitSidebar.Size

        ' Showing and then closing the menu at zero opacity lets it appear once without being
        ' seen, and its opacity is restored afterwards.
        popMenu.Opacity = 0
        popMenu.Show()
        popMenu.Close()
        popMenu.Opacity = 1

        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        ' Adding a control to a panel's Controls takes it out of the form's collection, so each
        ' grid ends up parented only by its split panel.
        Me.Controls.Add(MainFileList)
        splitMainLists.Panel1.Controls.Add(MainFileList)
        Me.Controls.Add(C64FileList)
        splitMainLists.Panel2.Controls.Add(C64FileList)
        Me.Controls.Add(ChronicList)
        splitMainLists.Panel1.Controls.Add(ChronicList)

        With MainFileList
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .ColumnHeadersHeight = 21
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' DoubleBuffered is a protected property, so it has to be set through reflection here
            ' and for the panels below.
            .GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, MainFileList, New Object() {True})
            ' The cache limit is applied only when UseCacheLimit is on; otherwise the grid keeps
            ' its own default.
            If CBool(Config("UseCacheLimit").Value) Then
                .CacheLimit = CInt(Config("CacheLimit").Value)
            End If
            .Location = New Point(0, 18)
            .ImageContainer = imgMain
            .Name = "MainFileList"
            .Multiselect = True
            .Size = New Size(splitMainLists.Panel1.ClientSize.Width, splitMainLists.Panel1.ClientSize.Height - 16)
            .Tag = ""
        End With

        With ChronicList
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .ColumnHeadersHeight = 21
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, ChronicList, New Object() {True})
            .Location = New Point(0, 18)
            .ImageContainer = imgMain
            .Name = "ChronicList"
            .Multiselect = True
            .Size = New Size(splitMainLists.Panel1.ClientSize.Width, splitMainLists.Panel1.ClientSize.Height - 16)
            .Tag = ""
            ' ChronicList shares Panel1 with MainFileList and starts hidden, so at first only the
            ' main list is visible in that panel.
            .Visible = False
        End With

        With C64FileList
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .ColumnHeadersHeight = 21
            .GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, C64FileList, New Object() {True})
            If CBool(Config("UseCacheLimit").Value) Then
                .CacheLimit = CInt(Config("CacheLimit").Value)
            End If
            .Location = New Point(0, 18)
            .ImageContainer = imgMain
            .Name = "C64FileList"
            .Multiselect = True
            .Size = New Size(splitMainLists.Panel2.ClientSize.Width, splitMainLists.Panel2.ClientSize.Height - 16)
            .Tag = ""
        End With

        splitSidebar.Panel2.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, splitSidebar.Panel2, New Object() {True})
        splitMainLists.Panel1.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, splitMainLists.Panel1, New Object() {True})
        splitMainLists.Panel2.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, splitMainLists.Panel2, New Object() {True})
        splitPreview.Panel1.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, splitPreview.Panel1, New Object() {True})
        lvPreview.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, lvPreview, New Object() {True})
        lvProfils.GetType().InvokeMember("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.SetProperty, Nothing, lvProfils, New Object() {True})

        ' One dropdown serves both import buttons; what happens on a click depends on which button
        ' owns it at that moment.
        ImportDropDown = New ToolStripDropDown
        tbImportFile.DropDown = ImportDropDown
        tbImportFolder.DropDown = ImportDropDown
        ' Mono neither gives the dropdown to the button opening it nor hands its clicks on to that
        ' button's DropDownItemClicked, as Windows does; here both are done by hand.
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
            AddHandler tbImportFile.DropDownOpening, Sub() ImportDropDown.OwnerItem = tbImportFile
            AddHandler tbImportFolder.DropDownOpening, Sub() ImportDropDown.OwnerItem = tbImportFolder
            AddHandler ImportDropDown.ItemClicked, Sub(s, e) If ImportDropDown.OwnerItem Is tbImportFile Then tbImportFile_DropDownItemClicked(s, e) Else tbImportFolder_DropDownItemClicked(s, e)
        End If

        Me.SideBar.BeginUpdate()

        ' Adds one sidebar entry for each configured database.
        For Each sItem In Config.Databases.Values
            MakeDBEntry(sItem)
        Next
        Me.SideBar.Groups("Database").Tag = "0"

        For iFolder = 0 To Config.Folders.Count - 1
            MakeNewFolderButton(Config.Folders(iFolder).ToString)
        Next
        Me.SideBar.Groups("Folder").Tag = "0"
        FillFolderButtons()
        Me.SideBar.Refresh()

        For Each ActFilter In Config.Filters.Values
            MakeFilterButton(ActFilter)
        Next
        FillFilterCombo()
        DirectCast(cboFilter, ComboBox).SelectedIndex = 0

        ViewValues = [Enum].GetValues(GetType(View))
        ' SetView is called once for each member of the View enum, using its text key, so each
        ' view starts from its configured state.
        For Each sItem In ViewValues
            SetView(GetViewText(CType(sItem, View)))
        Next

        sFilterView = GetViewText(View.Filter)
        ' The open state of the filter group comes from the "<view>_Opened" key, which FormClosing
        ' writes back.
        Me.SideBar.Groups(sFilterView)(False) = CBool(Config(sFilterView & "_Opened").Value)
        Me.SideBar.Groups(sFilterView).Buttons("NoFilter").Checked = True

        Me.SideBar.EndUpdate()

        With cboFileTypes
            ' Item 0 is the "all" entry and is followed by one item for each file type, all of
            ' them checked; ShowListCaptions reads an unchecked item 0 as an active type filter.
            .FirstItemIsSelectAll = True
            .Items.Add(TranslateText("Alle"))
            .SetItemChecked(0, True)
            For Each ActType In TypeManager.Types
                iType += 1
                .Items.Add(ActType.Value.Extension.ToUpper)
                .SetItemChecked(iType, True)
            Next
            .RefreshCaption()
        End With

    End Sub

    Private Sub SetButtons()

        ' A non-empty ConnectionPath counts as an open database, and it is what enables the
        ' import, check, compact and filter commands.
        Dim mfDBOpen As Boolean = (ConnectionPath <> "")
        Dim HasMainID As Boolean = (SelectedItem.Mainfile_ID <> 0)
        Dim HasC64ID As Boolean = (SelectedItem.C64Files_ID <> 0)

        mnuCheckDB.Enabled = mfDBOpen
        mnuCompactDB.Enabled = mfDBOpen
        mnuImportFile.Enabled = mfDBOpen
        tbImportFile.Enabled = mfDBOpen
        mnuImportFolder.Enabled = mfDBOpen
        tbImportFolder.Enabled = mfDBOpen
        tbFilter.Enabled = mfDBOpen

        ' Deleting needs a main-file ID and is never offered from the preview list.
        mnuDelete.Enabled = HasMainID AndAlso SelectedItem.SelectedList <> SelectedLists.PreviewList
        tbDelete.Enabled = mnuDelete.Enabled

        mnuDetails.Enabled = If(HasMainID, True, HasC64ID)
        tbDetails.Enabled = mnuDetails.Enabled

        ' AndAlso binds tighter than OrElse, so this reads as (details enabled AndAlso a
        ' main-file-only item of C64 category) OrElse (a C64 file that is a disk type, PRG or
        ' P00).
        mnuBasHex.Enabled = (mnuDetails.Enabled AndAlso (HasMainID AndAlso Not HasC64ID AndAlso TypeManager.GetFileProperty(SelectedItem.Type).Category = FileCategory.C64) OrElse
                                                    (HasC64ID AndAlso (IsDiscTyp(SelectedItem.Type) OrElse SelectedItem.Type = FileType.PRG OrElse SelectedItem.Type = FileType.P00)))
        tbBasHex.Enabled = mnuBasHex.Enabled

        ' Extraction is offered only where Basic/hex viewing is allowed and the item is not
        ' already a PRG.
        mnuExtractPrg.Enabled = (mnuBasHex.Enabled AndAlso SelectedItem.Type <> FileType.PRG)

        ' Comparing needs exactly two selected rows in the C64 list, and the selected type has to
        ' be a disk type or PRG.
        mnuCompare.Enabled = (SelectedItem.SelectedList = SelectedLists.C64Files AndAlso C64FileList.SelectedRows.Count = 2 AndAlso (IsDiscTyp(SelectedItem.Type) OrElse SelectedItem.Type = FileType.PRG))

        mnuCopy.Enabled = HasMainID AndAlso (SelectedItem.SelectedList = SelectedLists.MainFiles OrElse SelectedItem.SelectedList = SelectedLists.C64Files)

        mnuMove.Enabled = mnuCopy.Enabled
        mnuRefreshFile.Enabled = mnuCopy.Enabled
        mnuOpenPath.Enabled = HasMainID
        mnuClipboard.Enabled = mnuRefreshFile.Enabled

        mnuStart.Enabled = HasMainID
        tbStart.Enabled = HasMainID

        Dim newbackColor As Color = If(HasMainID, Color.White, Color.LightGray)
        ' The colour is compared first so that lvProfils is repainted only when it actually
        ' changes.
        If lvProfils.BackColor <> newbackColor Then
            lvProfils.BackColor = newbackColor
            lvProfils.Refresh()
        End If

    End Sub

    Private Sub ShowDBName(ByVal tDB As String)

        Me.Text = "C64-Archiv " & GetVersion() & " - " & tDB

    End Sub

    Private Sub ShowListCaptions()

        ' Nothing turns into the enum's zero value, and ShowListCaptions treats zero as "update
        ' every visible list".
        ShowListCaptions(Nothing)

    End Sub

    Private Sub ShowListCaptions(ByVal sSelectedList As SelectedLists)

        Dim FilterInfo As clsFilter
        Dim mfMarks As Boolean
        Dim C64Classic As String = ""
        Dim mtLastFilterText = ""
        Dim mtNewFiles As String = ""

        Dim strFilterInfo As New StringBuilder

        ' Each non-empty search field adds " - <label>"<text>"" to the suffix, and the same suffix
        ' is appended to both captions.
        If cboC64.Text <> "" Then
            strFilterInfo.Append(" - " & lblC64.Text & Chr(34) & cboC64.Text & Chr(34))
        End If
        If cboMainFile.Text <> "" Then
            strFilterInfo.Append(" - " & lblMainFile.Text & Chr(34) & cboMainFile.Text & Chr(34))
        End If
        If cboPath.Text <> "" Then
            strFilterInfo.Append(" - " & lblPath.Text & Chr(34) & cboPath.Text & Chr(34))
        End If
        If cboImage.Text <> "" Then
            strFilterInfo.Append(" - " & lblImage.Text & Chr(34) & cboImage.Text & Chr(34))
        End If
        If Not cboFileTypes.GetItemChecked(0) Then
            strFilterInfo.Append(" - " & lblFileTypes.Text & Chr(34) & cboFileTypes.Text & Chr(34))
        End If
        If lblFavorites.Checked = True Then
            strFilterInfo.Append(" - " & Chr(34) & lblFavorites.Text & Chr(34))
        End If

        ' A stored filter adds its name to the caption, and its full text is added only to the
        ' tooltip.
        If miLastFilterID <> 0 Then
            strFilterInfo.Append(" - " & lblFilter.Text & Chr(34) & cboFilter.SelectedItem.ToString & Chr(34))
            FilterInfo = Config.Filters(miLastFilterID)
            mtLastFilterText = "-> " & MakeFilterText(FilterInfo)
        End If

        ' Any filter text at all, or new-file mode, marks the captions with the pale colour
        ' instead of orange.
        If strFilterInfo.Length Then mfMarks = True

        If mnuNewFiles.Checked Then
            mtNewFiles = TranslateText("Neue Dateien: ")
            mfMarks = True
        End If

        ' The main list is updated when it is visible and either every list or the main list was
        ' asked for.
        If IsViewActive(View.Mainlist) AndAlso (sSelectedList = 0 OrElse sSelectedList = SelectedLists.MainFiles) Then

            mtNewFiles &= TranslateText("Disks, Tapes,...")
            ' No time is shown while the C64 list is still loading.
            If Not C64FileList.IsLoading Then
                ' If the watch is running, this branch stops it and uses its time. When both lists
                ' are updated, the C64 branch below then finds the watch stopped and uses
                ' C64FileList.Tag, while this branch uses MainFileList.Tag when it finds the watch
                ' already stopped.
                If ListTimer.IsRunning Then
                    ListTimer.Stop()
                    C64Classic = " (" & String.Format("{0:0.00}", ListTimer.Elapsed.TotalSeconds) & "s)"
                Else
                    'Wurde ein Listentimer angehalten muss dessen Abfragezeit eingesetzt werden
                    C64Classic = " (" & MainFileList.Tag.ToString & "s)"
                End If
            End If
            ' The result looks like "Disks, Tapes,... (500 / 12000) (0.42s) - <filters>", with the
            ' count part built by GetDataCount.
            Me.lblMainList.Text = TranslateText(mtNewFiles) & " (" & GetDataCount(MainFileList, FileManager.MainFilesCount) & ")" & C64Classic & strFilterInfo.ToString()
            If mfMarks Then
                Me.lblMainList.GradientColorTwo = Color.PaleGoldenrod
            Else
                Me.lblMainList.GradientColorTwo = Color.Orange
            End If
            ToolTip1.SetToolTip(lblMainList, lblMainList.Text & mtLastFilterText)

        ElseIf IsViewActive(View.Chronic) Then

            ' The chronicle caption shows the raw DataCount and no load time, because C64Classic
            ' is still empty in this branch.
            Me.lblMainList.Text = mtNewFiles & mnuChronic.Text & " (" & ChronicList.DataCount & ")" & C64Classic & strFilterInfo.ToString()
            ToolTip1.SetToolTip(lblMainList, lblMainList.Text & mtLastFilterText)

        End If

        If IsViewActive(View.C64list) AndAlso (sSelectedList = 0 OrElse sSelectedList = SelectedLists.C64Files) Then

            If mnuNewFiles.Checked Then
                ' Both texts are translated when the caption is built below.
                mtNewFiles = "Neue C64-Dateien"
            Else
                mtNewFiles = "C64-Dateien"
            End If
            If ListTimer.IsRunning Then
                ListTimer.Stop()
                C64Classic = String.Format("{0:0.00}", ListTimer.Elapsed.TotalSeconds)
            Else
                'Wurde ein Listentimer angehalten muss dessen Abfragezeit eingesetzt werden
                C64Classic = C64FileList.Tag.ToString
            End If
            ' Here the time always appears, in its own parentheses followed by "s".
            Me.lblC64List.Text = TranslateText(mtNewFiles) & " (" & GetDataCount(C64FileList, FileManager.C64Count) & ") (" & C64Classic & "s)" & strFilterInfo.ToString
            If mfMarks Then
                Me.lblC64List.GradientColorTwo = Color.PaleGoldenrod
            Else
                Me.lblC64List.GradientColorTwo = Color.Orange
            End If
            ToolTip1.SetToolTip(lblC64List, lblC64List.Text & mtLastFilterText)
        End If


    End Sub

    ''' <summary>
    ''' Builds the count text, for example DataCount 500 gives "500", or "Cache: 500" when the grid
    ''' was loaded from cache. When only part of the table was loaded, " / total" is added:
    ''' iMaxCount when no where clause and no new-file mode apply, otherwise the grid's
    ''' CacheLimitMaxCount. An example is "500 / 12000".
    ''' </summary>
    Private Function GetDataCount(ByVal ActGrid As SQLDataGrid, ByVal iMaxCount As Integer) As String

        GetDataCount = IIf(ActGrid.CachLoad, "Cache: ", "") & ActGrid.DataCount.ToString
        If ActGrid.ActTableState = TableStates.LIMITEDLOADED Then
            'Ist mtLastWhere gesetzt zeigen wir lieber die Gesamtzahl der Datensätze an

            If mtLastWhere.Length = 0 AndAlso Not mnuNewFiles.Checked Then
                GetDataCount &= " / " & iMaxCount
            Else
                GetDataCount &= " / " & ActGrid.CacheLimitMaxCount

            End If
        End If

    End Function

    Private Sub StartSearch()

        ' The static flag keeps the method from starting again while a search is still running.
        Static mfInSearch As Boolean
        Dim mtSearch As String

        ' The timer is switched off before any early exit, so it stays off even when no search is
        ' run.
        SearchTimer.Enabled = False

        If mfNoRequery OrElse mfInSearch Then Exit Sub

        ' Every search input is joined with "@@" into one key; if the key matches the previous
        ' search, nothing is queried again.
        mtSearch = cboC64.Text & "@@" & cboMainFile.Text & "@@" & cboImage.Text & "@@" & cboPath.Text & "@@" & cboFileTypes.Text & "@@" & lblFavorites.Checked.ToString & "@@" & chkNewFiles.Checked.ToString & "@@" & btnC64.Text & "@@" & btnMainFile.Text & "@@" & btnPath.Text & "@@" & btnImage.Text
        If miLastFilterID <> 0 Then
            mtSearch &= "@@" & cboFilter.SelectedItem.ToString
        End If

        If mtSearch = mtLastSearch Then Exit Sub
        mfInSearch = True
        mtLastSearch = mtSearch
        ' Each new non-empty search text is added to its combo box's history, and duplicates are
        ' skipped.
        If cboC64.Text <> "" AndAlso Not cboC64.Items.Contains(cboC64.Text) Then
            cboC64.Items.Add(cboC64.Text)
        End If
        If cboMainFile.Text <> "" AndAlso Not cboMainFile.Items.Contains(cboMainFile.Text) Then
            cboMainFile.Items.Add(cboMainFile.Text)
        End If
        If cboPath.Text <> "" AndAlso Not cboPath.Items.Contains(cboPath.Text) Then
            cboPath.Items.Add(cboPath.Text)
        End If
        If cboImage.Text <> "" AndAlso Not cboImage.Items.Contains(cboImage.Text) Then
            cboImage.Items.Add(cboImage.Text)
        End If

        cmdStopSearch.Enabled = True
        cmdStopSearch.BackColor = Color.White

        Me.Cursor = Cursors.WaitCursor
        BuildMainFileList(7)
        ' Any selection from before the search is cleared before the buttons are enabled again.
        SelectedItem.Clear()
        SetButtons()
        Me.Cursor = Cursors.Default

        mfInSearch = False

    End Sub

    Private Sub ToggleView(ByVal Key As String)

        ' Toggling is ignored until frmMain_Shown has finished its first-start work.
        If mfStart = True Then Return

        Select Case Key
            'Haupldateilite
            Case GetViewText(View.Mainlist)
                ' The main list is not hidden while the C64 list is configured as inactive.
                If IsViewActive(Key) AndAlso Config("Active_" & GetViewText(View.C64list)).Value = "0" Then Return
                'wieder ausblenden, aber wenn C64Liste verborgen ist nicht erlauben
            Case GetViewText(View.C64list)
                ' The C64 list is not hidden while neither the main list nor the chronicle is
                ' visible.
                If IsViewActive(Key) AndAlso Not IsViewActive(View.Mainlist) AndAlso Not IsViewActive(View.Chronic) Then Return
                'wieder ausblenden, aber wenn C64Liste verborgen ist nicht erlauben
            Case GetViewText(View.Chronic)
                ' The chronicle is not hidden while the C64 list is not visible.
                If IsViewActive(Key) AndAlso Not IsViewActive(View.C64list) Then Return
        End Select

        ' The stored state is flipped between "1" and "0" before SetView applies it.
        Config("Active_" & Key).Value = IIf(IsViewActive(Key) = False, "1", "0").ToString
        SetView(Key)


    End Sub

    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown

        ' The static flag makes sure the startup work runs only once, even when Shown is raised
        ' again.
        Static mfSearchDB As Boolean

        If mfSearchDB = False And mfStart = True Then

            mfSearchDB = True

            CreateTempPath(Config("TempPath").Value)

            ' The welcome wizard is shown only when neither a database path nor any emulator is
            ' configured.
            If Config("DBPath").Value = "" AndAlso gEmulList.Count = 0 Then
                Me.frmWizard = New frmWelcome
                Me.frmWizard.ShowDialog()
                Me.frmWizard.Dispose()

            Else
                Me.Refresh()
                ' If the database fails to open, the path is cleared from Config and the title
                ' shows no database name.
                If Not OpenDatabase(Config("DBPath").Value) Then
                    Config("DBPath").Value = ""
                    ShowDBName("")
                End If
            End If
            SetButtons()
            ShowProfiles()
            mfStart = False
        End If

    End Sub

    ''' <summary>
    ''' Runs after FormClosing has written the layout into Config, so the saved file includes that
    ''' layout.
    ''' </summary>
    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        SaveXMlFile()
        ClearImage()
        CloseSidPlayerProcess()
        DeleteTempPath(Config("TempPath").Value)

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        Dim sSQLGrid As SQLDataGrid
        Dim sKey As String

        Config.Windows(Me.Name).SavePos(Me)
        Config("SplitPosSidebar").Value = Me.splitSidebar.SplitterDistance.ToString
        Config("SplitPosMainLists").Value = Me.splitMainLists.SplitterDistance.ToString
        Config("SplitOrientMainLists").Value = CInt(Me.splitMainLists.Orientation).ToString
        Config("SplitPosListsPreview").Value = Me.splitFilesPreview.SplitterDistance.ToString
        Config("SplitPosPreview").Value = CInt(Me.splitPreview.SplitterDistance).ToString

        Config(GetViewText(View.Filter) & "_Opened").Value = Me.SideBar.Groups(GetViewText(View.Filter))(True).ToString()

        ' The loop index picks the grid: 0 is the main list, 1 is the C64 list and 2 is the
        ' chronicle.
        For i = 0 To 2
            sKey = ""
            If i = 0 Then
                sSQLGrid = MainFileList
                ' The stored layout is cleared and rewritten only for a grid that has columns, so
                ' a grid that was never filled keeps its earlier layout.
                If MainFileList.Columns.Count > 0 Then
                    Config.MainList.Clear()
                    sKey = "MainListSort"
                End If
            ElseIf i = 1 Then
                sSQLGrid = C64FileList
                If C64FileList.Columns.Count > 0 Then
                    Config.C64FileList.Clear()
                    sKey = "C64FileListSort"
                End If
            Else
                sSQLGrid = ChronicList
                If ChronicList.Columns.Count > 0 Then
                    Config.ChronicList.Clear()
                    sKey = "ChronicListSort"
                End If
            End If

            If sKey <> "" Then

                Config(sKey).Value = sSQLGrid.SortColumn
                ' The sort order is stored as "0" for ascending and "1" for anything else.
                Config(sKey & "Order").Value = IIf(sSQLGrid.SortOrder = SortOrder.Ascending, "0", "1").ToString

                For Each ActColumn As DataGridViewColumn In sSQLGrid.Columns
                    Dim ActField = sSQLGrid.FieldsCol(ActColumn.Name)
                    ' Columns marked as always hidden are left out of the saved layout. The other
                    ' columns are saved with their display order and width, and as None or
                    ' Currently depending on whether they are visible.
                    If ActField.Hidden <> HiddenMode.Allways Then
                        Dim NewField As New SQLDataGrid.SqlField(ActColumn.Name, ActColumn.Width, ActField.Hidden)
                        NewField.Order = ActColumn.DisplayIndex
                        NewField.Width = ActColumn.Width
                        If ActColumn.Visible = True Then
                            NewField.Hidden = HiddenMode.None
                        Else
                            NewField.Hidden = HiddenMode.Currently
                        End If
                        If i = 0 Then
                            Config.MainList.Add(ActColumn.Name, NewField)
                        ElseIf i = 1 Then
                            Config.C64FileList.Add(ActColumn.Name, NewField)
                        Else
                            Config.ChronicList.Add(ActColumn.Name, NewField)
                        End If

                    End If
                Next
            End If
        Next

        ' CloseSidPlayerProcess is also called in FormClosed, so it runs on both events.
        CloseSidPlayerProcess()

    End Sub

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' The sidebar is sized from the margin taken in the constructor before any splitter
        ' distance is set.
        Call ArrangeSearchControls()
        ' Mono lays out no hidden control, so the sidebar missed the form's sizing by SetWindowPos.
        ' It is sized before the splitter positions, which Mono would otherwise scale with it.
        splitSidebar.Size = ClientSize - mSidebarMargin

        ' The config values are strings that are converted on assignment; a bad value or a
        ' distance out of range stops the remaining assignments and shows a message.
        Try
            splitSidebar.SplitterDistance = Config("SplitPosSidebar").Value
            splitFilesPreview.SplitterDistance = Config("SplitPosListsPreview").Value
            ' The lists fill the preview split's first panel, so their divider follows its width.
            splitMainLists.Orientation = Config("SplitOrientMainLists").Value
            splitMainLists.SplitterDistance = Config("SplitPosMainLists").Value
            splitPreview.SplitterDistance = Config("SplitPosPreview").Value
        Catch
            'in der IDE tritt wenn das Fenster offen ist ein Fehler auf, daher eine Behlemsloesung
            MsgBox("SplitterDistance: " & Err.Description)
        End Try
        ' The sidebar is made visible only after its size and splitters are set; the constructor
        ' had hidden it.
        splitSidebar.Visible = True

        ' Setting this flag allows frmMain_Shown to run its one-time startup and keeps ToggleView
        ' inactive until then.
        mfStart = True

        Call ChangeLanguage(Config("LanguageFile").Value)
        mfLoad = False

    End Sub

    Private Sub btToggleFont_Click(sender As Object, e As System.EventArgs) Handles btToggleFont.Click

        Dim sText As String

        ' Mode "0" becomes "1", while "1" and "2" both become "0".
        Select Case Config("FontMode").Value
            Case "0"
                Config("FontMode").Value = "1"
            Case "1"
                Config("FontMode").Value = "0"
            Case "2"
                Config("FontMode").Value = "0"
        End Select

        For Each ActItem As ListViewItem In lvPreview.Items
            ' Only rows whose first column is not "0" are rewritten, and the first row always is.
            If ActItem.SubItems(0).Text <> "0" OrElse ActItem.Index = 0 Then
                ' The text comes from column 4 and is written into column 2 in quotes: upper case
                ' in mode "1", lower case in mode "2", and unchanged in mode "0".
                sText = ActItem.SubItems(4).Text
                Select Case Config("FontMode").Value
                    Case "1"
                        sText = sText.ToUpper
                    Case "2"
                        sText = sText.ToLower
                End Select
                ActItem.SubItems(2).Text = Chr(34) & sText & Chr(34)
            End If
        Next

    End Sub

End Class
