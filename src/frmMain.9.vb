' Drives the main window's preview pane, the emulator-profile start menu, the file-operation
' dialog and an external SID music player. ShowPreview reads the selected item's MainFiles and
' C64Files rows from the database and shows one of three things: a picture, the first lines of a
' text file, or a disk-style directory listing. It uses mfRefreshPreview and lvPreview.Tag to
' avoid re-entry and needless reloads. ShowProcess runs a clsProcess inside the modal frmProcess
' dialog, then decodes its result flags to requery the lists and force a fresh preview. The SID
' section builds command lines for the chosen player type and starts or kills its process; for
' Sidplay3 it also reads the redirected console output back on the UI thread to keep the
' play/pause button and song label in step.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports C64Archiv.ColumnSorter
Imports C64Archiv.SideBar
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Resources

Partial Friend Class frmMain
    Inherits Form

    ''' <summary>
    ''' Re-entry guard for ShowPreview. It is set after the entry checks pass and cleared at label
    ''' Ende, which every later path reaches through GoTo or by falling through.
    ''' </summary>
    Private mfRefreshPreview As Boolean
    ''' <summary>
    ''' Guard against a nested StartSidProcess call. It is reset in the Finally block, so an
    ''' exception during Process.Start cannot leave it stuck at True.
    ''' </summary>
    Private mfStartSidProcess As Boolean

    ''' <summary>
    ''' Fills lvPreview or picPreview for SelectedItem. Graphic and Text categories resolve a real
    ''' file path, unpacking from an archive if needed, and load that file. All other categories
    ''' list the C64Files rows of the main file. Any unresolved path ends as a "not found" message.
    ''' </summary>
    Private Sub ShowPreview()
        Dim mtDBPath As String = ""
        Dim mtResultPath As String
        Dim ds As DataSet
        Dim mtSize As String
        Dim Category As FileCategory
        Dim row As DataRow

        ' These checks exit before mfRefreshPreview is set, so an early exit leaves the flag
        ' untouched.
        If Not IsViewActive(View.Preview) OrElse mfRefreshPreview OrElse mfLoad Then Exit Sub

        mfRefreshPreview = True

        With SelectedItem
            ' Tag holds the ItemStructure shown last, so the same Mainfile_ID means nothing needs
            ' reloading. Callers that need a forced reload set Tag to Nothing first, as
            ' ShowProcess does.
            If Not IsNothing(lvPreview.Tag) AndAlso .Mainfile_ID = DirectCast(lvPreview.Tag, ItemStructure).Mainfile_ID Then GoTo Ende

            lblPreview.Text = TranslateText("Voransicht: ")

            ' A Mainfile_ID of 0 means no main file is selected. The list and image are emptied
            ' and Tag is not updated.
            If .Mainfile_ID = 0 Then
                btToggleFont.Visible = False
                lvPreview.Items.Clear()
                ClearImage()
                GoTo Ende
            End If

            Category = TypeManager.GetFileProperty(.Type).Category

            lvPreview.Visible = Not (Category = FileCategory.Grafic)

            ' Visibility is only set when picPreview is hidden or the list is visible. When the
            ' picture is already showing with the list hidden, nothing changes. Exceptions from
            ' the toggle are swallowed.
            If Not picPreview.Visible OrElse lvPreview.Visible Then
                Try
                    picPreview.Visible = Not lvPreview.Visible
                Catch
                End Try
            End If

            ' Tag is stored before loading. A later call for the same item therefore
            ' short-circuits even if loading below fails.
            lvPreview.Tag = SelectedItem
            lvPreview.BeginUpdate()
            lvPreview.Clear()

            If Category = FileCategory.Grafic OrElse Category = FileCategory.Text Then
                btToggleFont.Visible = False

                ' tPath is the file or archive on disk. tUnpackPath, when not null, names the
                ' entry inside it that must be extracted first.
                ds = GetDataSet("Select tPath,tUnpackPath From MainFiles where ID=" & .Mainfile_ID.ToString)

                If ds.Tables(0).Rows.Count > 0 Then
                    With ds.Tables(0).Rows(0)
                        mtResultPath = .Item("tPath").ToString
                        Dim mtDBPath2 As String = mtResultPath

                        ' There are three outcomes. A missing tPath is reported as not found. An
                        ' existing archive with an unpack path is extracted. An existing file with
                        ' a null unpack path is used as it is.
                        If Not FileExists(mtResultPath) Then
                            mtDBPath = mtResultPath
                        ElseIf Not IsDBNull(.Item("tUnpackPath")) Then
                            ' The first call tries for an already available unpacked path. An
                            ' empty result falls back to a full unzip, shown with a wait cursor
                            ' and the unpack tooltip.
                            mtResultPath = FileManager.UnpackFileOrD64CreatedTempPath(mtResultPath, .Item("tUnpackPath").ToString, FileType.NONE, False)

                            If mtResultPath = "" Then
                                ShowUnpackMessage(mtDBPath2 & "\" & .Item("tUnpackPath").ToString)

                                Me.Cursor = Cursors.WaitCursor
                                mtResultPath = FileManager.GetUnzipTempPath(mtDBPath2, .Item("tUnpackPath").ToString, SelectedItem.Type, lblPreview.Text)
                                Me.Cursor = Cursors.Default
                                StartToolTip.Hide()

                                If mtResultPath = "" Then
                                    ' When both extraction attempts return empty, the combined
                                    ' "archive\entry" path is what the not-found message shows.
                                    mtDBPath = .Item("tPath").ToString & "\" & .Item("tUnpackPath").ToString
                                End If
                            End If
                        End If
                    End With
                End If

                ds.Dispose()

                ' mtResultPath has no initializer. If the query returned no rows it is still
                ' Nothing and nothing is displayed.
                If Not IsNothing(mtResultPath) Then
                    lblPreview.Text = GetFileName(mtResultPath)

                    If mtDBPath = "" Then
                        ToolTip1.SetToolTip(lblPreview, lblPreview.Text)

                        If Category = FileCategory.Grafic Then
                            Try
                                ClearImage()
                                ' Backslashes in stored paths become the platform separator so
                                ' Image.FromFile can open them. ClearImage runs first so the
                                ' previous picture is removed before the new one loads.
                                picPreview.Image = Image.FromFile(mtResultPath.Replace("\", IO.Path.DirectorySeparatorChar))
                            Catch oEx As Exception
                                MessageBox.Show("Error: " & oEx.Message, "LoadPicture", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        Else
                            InitPreviewList(lvPreview, FileType.TXT)

                            Try
                                Dim file As System.IO.StreamReader = System.IO.File.OpenText(mtResultPath)
                                Dim line As String

                                ' The count is checked after each add, so at most 1001 lines are
                                ' loaded. Once the 1001st line is added the count is 1001, which
                                ' fails "<= 1000" and stops the loop.
                                Do
                                    line = file.ReadLine()

                                    If Not line Is Nothing Then
                                        lvPreview.Items.Add(line)
                                    End If
                                Loop While (Not line Is Nothing AndAlso lvPreview.Items.Count <= 1000)

                                file.Close()
                            Catch oEx As Exception
                                ' A read error becomes a list line instead of a dialog, unlike the
                                ' picture branch.
                                lvPreview.Items.Add("File error: " & oEx.Message)
                            End Try
                        End If
                    End If
                End If
            Else
                InitPreviewList(lvPreview, .Type)
                ' The left join returns one row even when the main file has no C64Files entries,
                ' with C.ID null. Rows are ordered by iIndex to keep the stored directory order.
                ' tImage, tFilename and iBlocksFree come from MainFiles and repeat on every row,
                ' so row 0 is read for them.
                ds = GetDataSet("Select C.ID,C.tProgram,C.tExtension,C.iSize,F.tImage,tFilename,iBlocksFree From MainFiles as F Left Join C64Files as C On F.ID=C.Mainfiles_ID where F.ID=" & .Mainfile_ID.ToString & " order by iIndex")

                If Not IsNothing(ds) AndAlso ds.Tables(0).Rows.Count > 0 Then
                    lblPreview.Text = GetFileName(ds.Tables(0).Rows(0).Item("tFilename").ToString)

                    ToolTip1.SetToolTip(lblPreview, lblPreview.Text)

                    ' Disk types get C64-style rendering: a quoted header row from tImage, raw
                    ' iSize values and a BLOCKS FREE footer.
                    Dim fCorrectFont As Boolean = IsDiscTyp(.Type)

                    btToggleFont.Visible = (Config("FontButtonVisible").Value AndAlso fCorrectFont)

                    ' SID files use a narrow Size and wide File column. Row key "0" holds the
                    ' quoted tImage title, then each C64Files row adds its quoted tProgram with
                    ' empty size and extension.
                    If .Type = FileType.SID Then
                        lvPreview.Columns("Size").Width = 30
                        lvPreview.Columns("File").Width = 250
                        lvPreview.Items.Add(New ListViewItem(New String() {"0", "", """" & ds.Tables(0).Rows(0).Item("tImage").ToString & """", "", ""}))

                        For Each row In ds.Tables(0).Rows
                            lvPreview.Items.Add(New ListViewItem(New String() {row.Item("ID").ToString, "", """" & row.Item("tProgram").ToString & """", "", ""}))
                        Next
                    Else
                        If fCorrectFont Then
                            Dim mtImage As String = ds.Tables(0).Rows(0).Item("tImage").ToString

                            'Im Prg.Manager nur 16 Zeichen anzeigen, damit der Text in die Listbox passt 
                            'und der Text von links gelesen werden kann ohne zu scrollen.
                            If mtImage.Length > 16 Then
                                mtImage = mtImage.Substring(0, 16)
                            End If

                            ' The unconverted name goes into the zero-width FileOrg column so the
                            ' original text survives the FontMode case change.
                            Dim mtImageOrg As String = mtImage

                            ' FontMode "1" upper-cases, "2" lower-cases, and any other value
                            ' leaves the text as stored.
                            Select Case Config("FontMode").Value
                                Case "1"
                                    mtImage = mtImage.ToUpper
                                Case "2"
                                    mtImage = mtImage.ToLower
                            End Select

                            ' Key "0" marks the header row; it is not a C64Files ID.
                            lvPreview.Items.Add(New ListViewItem(New String() {"0", "", """" & mtImage & """", "", mtImageOrg}))
                        End If

                        ' A null C.ID from the left join turns into an empty string through
                        ' ToString. In that case no file rows are added, but the header and footer
                        ' still appear.
                        If ds.Tables(0).Rows(0).Item("ID").ToString <> "" Then
                            For Each row In ds.Tables(0).Rows
                                mtSize = row.Item("iSize").ToString

                                ' Disk types show iSize exactly as stored. Other types pass it
                                ' through GetFileSize with the item's type.
                                If Not fCorrectFont Then
                                    mtSize = GetFileSize(mtSize, SelectedItem.Type)
                                End If

                                Dim mtFile As String = row.Item("tProgram").ToString
                                Dim mtFileOrg As String = mtFile

                                Select Case Config("FontMode").Value
                                    Case "1"
                                        mtFile = mtFile.ToUpper
                                    Case "2"
                                        mtFile = mtFile.ToLower
                                End Select

                                lvPreview.Items.Add(New ListViewItem(New String() {row.Item("ID").ToString, mtSize, """" & mtFile & """", row.Item("tExtension").ToString, mtFileOrg}))
                            Next
                        End If

                        ' The footer row has only three subitems, so its Ext and FileOrg columns
                        ' stay empty. T64 is a disk type here but gets no footer.
                        If fCorrectFont AndAlso SelectedItem.Type <> FileType.T64 Then
                            lvPreview.Items.Add(New ListViewItem(New String() {"0", ds.Tables(0).Rows(0).Item("iBlocksFree").ToString, "BLOCKS FREE."}))
                        End If
                    End If

                    ds.Dispose()
                Else
                    btToggleFont.Visible = False
                End If
            End If

            lvPreview.EndUpdate()

            ' A not-found path replaces the picture with a text list holding the message and the
            ' path.
            If mtDBPath <> "" Then
                lvPreview.Visible = True
                picPreview.Visible = False
                InitPreviewList(lvPreview, FileType.TXT)
                lvPreview.Items.Add(TranslateText("Datei nicht gefunden: "))
                lvPreview.Items.Add(mtDBPath)
            End If
        End With

' Every path after the entry checks lands here, so the guard is always released.
Ende:
        mfRefreshPreview = False
    End Sub

    ''' <summary>
    ''' Rebuilds the hidden lvProfils list from active profiles of active emulators, sorted by
    ''' display text. It then syncs mnuStart's dropdown to it by reusing existing items in order,
    ''' adding items when short and removing extras from the end.
    ''' </summary>
    Private Sub ShowProfiles()
        ' Profile in das  Startmenu anhengen

        Dim mtValue As String
        Dim EmulatorKey As Integer
        Dim ProfileKey As Integer
        Dim mnuEmul As ToolStripMenuItem
        Dim lvProfils As ListView = Me.lvProfils
        Dim n As Integer = 0
        Dim item As ListViewItem

        With lvProfils

            .BeginUpdate()
            .Clear()
            .HeaderStyle = ColumnHeaderStyle.None
            ' Ascending sort orders items by their text "Emulator - Profile", so the menu follows
            ' that alphabetical order, not dictionary order.
            .Sorting = SortOrder.Ascending
            .Columns.Add("Text", 250)
            ' The two zero-width columns carry the emulator and profile keys beside the visible
            ' text.
            .Columns.Add("Emul", 0)
            .Columns.Add("Profil", 0)

            For Each EmulatorKey In gEmulList.Keys

                ' Nur Aktive Emulatoren
                If gEmulList(EmulatorKey).Aktiv Then
                    ' Emulatoren mit einbinden
                    mtValue = gEmulList(EmulatorKey).Name

                    'Profiles von jedem Emulator mit einbinden
                    For Each ProfileKey In gEmulList(EmulatorKey).Profils.Keys
                        If gEmulList(EmulatorKey).Profils(ProfileKey).Aktiv Then
                            .Items.Add(New ListViewItem(New String() {mtValue & " - " & gEmulList(EmulatorKey).Profils(ProfileKey).Name, EmulatorKey.ToString, ProfileKey.ToString}))
                        End If
                    Next
                End If
            Next

            .EndUpdate()

            ' Example: with five existing menu items and three profiles, items 0 to 2 are renamed
            ' and relabelled, and the loop below removes the last two.
            For Each item In .Items
                If n < mnuStart.DropDownItems.Count Then
                    mnuEmul = DirectCast(mnuStart.DropDownItems(n), ToolStripMenuItem)
                Else
                    mnuEmul = New ToolStripMenuItem("", Nothing, AddressOf mnuStart_Click)

                    mnuStart.DropDownItems.Add(mnuEmul)
                End If

                With mnuEmul
                    ' The item Name encodes "emulatorKey\profileKey" so the shared click handler
                    ' can tell which profile was chosen.
                    .Name = item.SubItems(1).Text & "\" & item.SubItems(2).Text
                    .Text = item.Text
                End With

                n += 1
            Next

            ' Übergebliebene Mainmenu Items löschen 
            Do While lvProfils.Items.Count < mnuStart.DropDownItems.Count
                ' The click handler is detached before the item is removed from the dropdown.
                RemoveHandler mnuStart.DropDownItems.Item(mnuStart.DropDownItems.Count - 1).Click, AddressOf mnuStart_Click
                mnuStart.DropDownItems.Remove(mnuStart.DropDownItems.Item(mnuStart.DropDownItems.Count - 1))
            Loop
        End With
    End Sub


    ''' <summary>
    ''' Convenience overload that passes an empty string as ProcessObj.
    ''' </summary>
    Private Sub ShowProcess(iAction As Actions, Path As String)
        ShowProcess(iAction, Path, "")
    End Sub

    ''' <summary>
    ''' For copy, move and extract it first asks for a destination folder, stores it in config and
    ''' returns on cancel. Refresh keeps the given Path. These four actions and ComparePRGs replace
    ''' ProcessObj with the relevant list; other actions keep the caller's object.
    ''' </summary>
    Private Sub ShowProcess(iAction As Actions, Path As String, ProcessObj As Object)
        If iAction = Actions.Action_CopyFile OrElse iAction = Actions.Action_MoveFile OrElse iAction = Actions.Action_ExtractPRG OrElse iAction = Actions.Action_RefreshFile Then
            If iAction <> Actions.Action_RefreshFile Then
                Path = OpenFolder("Ziel-Ordner auswählen", Config("CopyExtractMoveFolder").Value, Me)

                If Path = "" Then Exit Sub

                Path = QualifyPath(Path)
                Config("CopyExtractMoveFolder").Value = Path
            End If

            Select Case SelectedItem.SelectedList
                ' The combined C64Files-and-MainFiles value is matched first and leaves ProcessObj
                ' as passed, as does Case Else.
                Case SelectedLists.C64Files Or SelectedLists.MainFiles
                Case SelectedLists.MainFiles
                    ProcessObj = MainFileList
                Case SelectedLists.PreviewList
                    ProcessObj = SelectedItem
                Case SelectedLists.C64Files
                    ProcessObj = C64FileList
                Case SelectedLists.ChronicFiles
                    ProcessObj = ChronicList
                Case Else
            End Select
        ElseIf iAction = Actions.Action_ComparePRGs Then
            ProcessObj = C64FileList
        End If

        ' The dialog is modal and disposed before clsP.Result and clsP.ProcessObj are read. Result
        ' is a set of bit flags, each tested with And.
        Dim clsP As New clsProcess(iAction, FileManager, imgMain, Path, ProcessObj)
        Dim newProcess As New frmProcess(clsP)

        newProcess.ShowDialog(Me)
        newProcess.Dispose()

        Dim fRefreshPreview As Boolean = (clsP.Result And ResultMods.Result_MainFileDeleted) <> 0 Or (clsP.Result And ResultMods.Result_C64FileDeleted) <> 0
        Dim newItems As Boolean = (clsP.Result And ResultMods.Result_MainFilesImported) <> 0 Or (clsP.Result And ResultMods.Result_C64FilesImported) <> 0

        If Not IsNothing(clsP.ProcessObj) Then ShowToolTip(clsP.ProcessObj.ToString)
        If newItems Then
            chkNewFiles.Enabled = True
            mnuNewFiles.Enabled = True
        End If

        ' Main-file imports always take the ElseIf branch. Otherwise a requery and forced preview
        ' follow on deletions or main-file updates. For the refresh action, a C64 update or new
        ' C64 imports also trigger it.
        If (clsP.Result And ResultMods.Result_MainFilesImported) = 0 AndAlso (fRefreshPreview OrElse (clsP.Result And ResultMods.Result_MainFileUpdated) <> 0 OrElse (iAction = Actions.Action_RefreshFile AndAlso ((clsP.Result And ResultMods.Result_C64FileUpdated) <> 0 OrElse newItems))) Then
            Me.Cursor = Cursors.WaitCursor
            CheckMaxFileIDs()

            'Arbeit für IsNewOrRefreshed()
            If (clsP.Result And ResultMods.Result_MainFileDeleted) <> 0 Then
                MainFileList.Requery(True)
                ChronicList.Requery(True)
                C64FileList.Requery(True)
            Else
                If (clsP.Result And ResultMods.Result_MainFileUpdated) <> 0 Then
                    MainFileList.RequeryActView()
                    ChronicList.RequeryActView()
                End If

                If (clsP.Result And ResultMods.Result_C64FileDeleted) <> 0 OrElse (clsP.Result And ResultMods.Result_C64FilesImported) <> 0 Then
                    C64FileList.Requery(True)
                Else
                    C64FileList.RequeryActView()
                End If
            End If

            Me.Cursor = Cursors.Default
            ' Clearing Tag defeats the same-ID short-circuit in ShowPreview so the refreshed data
            ' is shown.
            lvPreview.Tag = Nothing
            ShowPreview()
        ElseIf newItems Then
            Me.Cursor = Cursors.WaitCursor
            ' New imports clear the search fields, requery both lists and mark the new files. If
            ' neither list view is visible, the C64 list is switched on.
            ClearSearchFields()

            MainFileList.Requery(False)
            C64FileList.Requery(False)

            SetNewFileState(True, True)

            If Not IsViewActive(View.Mainlist) AndAlso Not IsViewActive(View.C64list) Then
                ToggleView(GetViewText(View.C64list))
            End If

            SetButtons()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub ShowUnpackMessage(tMsg As String)
        ' Update paints the tooltip at once, before the blocking unpack work that follows in
        ' ShowPreview.
        ShowToolTip(TranslateText("Bitte haben Sie einen Moment Geduld...") & vbCrLf & tMsg)

        StartToolTip.Update()
    End Sub

    ''' <summary>
    ''' StartToolTip is created once as a child form inside this window. It is then placed 2 px from
    ''' the left and 60 px above the form's bottom edge on each call.
    ''' </summary>
    Private Sub ShowToolTip(Message As String)
        If IsNothing(StartToolTip) Then
            StartToolTip = New ToolTipForm
            StartToolTip.StartPosition = FormStartPosition.Manual
            StartToolTip.TopLevel = False

            Controls.Add(StartToolTip)
        End If

        StartToolTip.Location = New Point(2, Height - 60)
        StartToolTip.ShowTip(Message)
    End Sub

#Region "Handles"

    ''' <summary>
    ''' Adds columns without removing old ones, so callers clear the list first. Text gets one 600
    ''' px column in black on white. Other types get Key, Size, File, Ext and FileOrg columns,
    ''' matching the five-element rows ShowPreview builds; Key and FileOrg are zero-width.
    ''' </summary>
    Private Sub InitPreviewList(lst As ListView, iType As FileType)
        lst.HeaderStyle = ColumnHeaderStyle.None

        If TypeManager.GetFileProperty(iType).Category = FileCategory.Text Then
            lst.Columns.Add("Text", 600)
            lst.BackColor = Color.White
            lst.ForeColor = Color.Black
            lst.Font = New Font("Microsoft Sans Serif", 9)
            lst.HeaderStyle = ColumnHeaderStyle.None
        Else
            lst.Columns.Add("Key", 0)
            lst.Columns.Add("Size", "Size", 50)
            lst.Columns.Add("File", "File", 180)
            lst.Columns.Add("Ext", "Ext", 60)
            lst.Columns.Add("FileOrg", "FileOrg", 0)

            ChangePreviewLayout(iType)
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked button's group key. In the Database group, a right-click remembers
    ''' the path and shows the delete popup, with delete disabled for the currently configured
    ''' DBPath. A left-click opens that database.
    ''' </summary>
    Private Sub SideBar_Click(sender As Object, e As SideBarEventArgs) Handles SideBar.Click
        Dim mobjClick As SideButton = TryCast(e.Button, SideButton)

        If Not (mobjClick Is Nothing) AndAlso Not e.Button.Group Is Nothing Then
            Select Case e.Button.Group.Key
                Case GetViewText(View.Views)
                    ToggleView(e.Button.Key)

                Case GetViewText(View.Filter)
                    DoFilter(e.Button.Key)

                Case GetViewText(View.Folder)
                    ImportFiles(e.Button.Key, Actions.Action_ImportFolder)

                Case GetViewText(View.Database)
                    If e.MouseButtons = Windows.Forms.MouseButtons.Right Then
                        mtDBPathToDelete = e.Button.Key

                        popDelete.Enabled = (mtDBPathToDelete <> Config("DBPath").Value)

                        popDeleteDB.Show(SideBar, New Point(e.X, e.Y))
                    Else
                        OpenDatabase(e.Button.Key)
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Keeps picPreview at a 1.6:1 width-to-height ratio inside the split panel less 5 px. Example:
    ''' 805x405 gives 800x400; 2.0 is at least 1.6, so width becomes 640. A 405x805 panel gives
    ''' 400x800; 0.5 is below 1.6, so height becomes 250.
    ''' </summary>
    Private Sub splitPreview_SizeChanged(sender As Object, e As System.EventArgs) Handles splitPreview.SizeChanged
        Dim mtHeight As Integer = splitPreview.Height - 5
        Dim mtWidth As Integer = splitPreview.Width - 5

        If mtWidth > 0 Then
            If (mtWidth / mtHeight) >= 1.6 Then
                mtWidth = CInt(mtHeight * 1.6)
            Else
                mtHeight = CInt(mtWidth / 1.6)
            End If

            picPreview.Size = New System.Drawing.Size(mtWidth, mtHeight)
        End If
    End Sub

    ''' <summary>
    ''' An empty key means the plain button was pressed. Dropdown entries pass their item Name as
    ''' the key instead.
    ''' </summary>
    Private Sub tbImportFile_Click(sender As Object, e As System.EventArgs) Handles tbImportFile.ButtonClick
        ImportFiles("", Actions.Action_ImportFile)
    End Sub

    Private Sub tbImportFile_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tbImportFile.DropDownItemClicked
        tbImportFile.HideDropDown()
        ImportFiles(e.ClickedItem.Name, Actions.Action_ImportFile)
    End Sub

    Private Sub tbImportFolder_ButtonClick(sender As Object, e As System.EventArgs) Handles tbImportFolder.ButtonClick
        ImportFiles("", Actions.Action_ImportFolder)
    End Sub

    Private Sub tbImportFolder_DropDownItemClicked(sender As Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tbImportFolder.DropDownItemClicked
        tbImportFolder.HideDropDown()
        ImportFiles(e.ClickedItem.Name, Actions.Action_ImportFolder)
    End Sub

#End Region 'Handles

    Private Sub tlbMain_Click(sender As Object, e As System.EventArgs) Handles tbOpenDB.Click, tbOptions.Click, tbStopSid.Click, tbPrevious.Click, tbPlay.Click, tbNext.Click, tbDetails.Click, tbDelete.Click, tbFilter.Click, tbBasHex.Click, tbStart.Click
        ' The command is the control name minus its first two characters; for example, tbPlay
        ' sends "Play". A sender that is not a ToolStripButton is cast as a split button.
        Dim cmdName As String = If(TypeOf (sender) Is ToolStripButton, DirectCast(sender, ToolStripButton).Name, DirectCast(sender, ToolStripSplitButton).Name)

        DoCommand(cmdName.Substring(2))
    End Sub

    Private Sub View_Click(sender As Object, e As System.EventArgs) Handles mnuMainList.Click, mnuPreview.Click, mnuEmulatoren.Click, mnuChronic.Click, mnuC64FileList.Click
        ' Each view menu item carries its view text in Tag.
        ToggleView(DirectCast(sender, ToolStripMenuItem).Tag.ToString)
    End Sub

#Region "SidPlayer"

    ''' <summary>
    ''' Tunes wrap around in both directions. With MaxTunes 5, "NEXT" at tune 5 plays 1, and any
    ''' other command at tune 1 plays 5.
    ''' </summary>
    Private Sub BackOrNextSong(Command As String)
        Dim newTune As Integer

        With ActSidPlayer
            If Command = "NEXT" Then
                If .ActTune = .MaxTunes Then
                    newTune = 1
                Else
                    newTune = .ActTune + 1
                End If
            Else
                If .ActTune = 1 Then
                    newTune = .MaxTunes
                Else
                    newTune = .ActTune - 1
                End If
            End If

            PlayTune(newTune)
        End With
    End Sub

    ''' <summary>
    ''' Rewrites the subtune option inside the stored Arguments and restarts the player. Vsid uses
    ''' "-tune N"; other types use "-oN". The current value is the characters after the option up to
    ''' the next space. Example: ...-o3 becomes ...-o7 for Subtune 7. Without the option, Replace
    ''' finds nothing and Arguments stays the same.
    ''' </summary>
    Private Sub PlayTune(Subtune As Integer)
        With ActSidPlayer
            Dim vtValue As String = ""
            Dim vtArgOption As String
            Dim tChar As String

            If .SidPlayerTyp = Sidplayer.Vsid Then
                vtArgOption = "-tune "
            Else
                vtArgOption = "-o"
            End If

            Dim InStr As Integer = .Arguments.IndexOf(vtArgOption)

            If InStr <> -1 Then
                For i As Integer = InStr + vtArgOption.Length To .Arguments.Length - 1
                    tChar = .Arguments.Substring(i, 1)

                    If tChar = " " Then Exit For

                    vtValue = vtValue & tChar
                Next
            End If

            .Arguments = Replace(.Arguments, vtArgOption & vtValue, vtArgOption & Subtune.ToString)

            ' StartSidProcess closes the running player first for every type except Sidplay3.
            ' Sidplay3 shows Pause straight away.
            StartSidProcess(.Path, .Arguments, GetBoolConfig("HideSideplayer"), True)

            If .SidPlayerTyp = Sidplayer.Tools_Sidplay3 Then
                SetStartPauseButton(False)
            End If

            tbStopSid.Enabled = True
            SetSidNameButton(Subtune)
        End With
    End Sub

    ''' <summary>
    ''' Tag "S" means the button shows Play, so the current tune is restarted. Otherwise the player
    ''' is sent "-p" with the SID path to pause it.
    ''' </summary>
    Private Sub PlayOrPause()
        Dim mtParams As String = ""

        If tbPlay.Tag.ToString = "S" Then
            PlayTune(ActSidPlayer.ActTune)
        Else
            SetStartPauseButton(True)
            mtParams = """" & ActSidPlayer.SidFilePath & """ -p"

            StartSidProcess(ActSidPlayer.Path, mtParams, GetBoolConfig("HideSideplayer"), True)
        End If
    End Sub

    ''' <summary>
    ''' Tag mirrors the icon, "S" for the start image and "P" for pause; PlayOrPause relies on it.
    ''' </summary>
    Private Sub SetStartPauseButton(MakeStartButton As Boolean)
        If MakeStartButton Then
            tbPlay.Image = My.Resources.Play
            tbPlay.Tag = "S"
        Else
            tbPlay.Image = My.Resources.Pause
            tbPlay.Tag = "P"
            tbStopSid.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Sidplay3 is stopped by a "-s" command invocation; other players are killed. The scrolling
    ''' label stops and is restored from Tag, which holds the unrotated text.
    ''' </summary>
    Private Sub StopSidPlayer()
        SetStartPauseButton(True)

        If ActSidPlayer.SidPlayerTyp = Sidplayer.Tools_Sidplay3 Then
            StartSidProcess(ActSidPlayer.Path, """" & ActSidPlayer.SidFilePath & """ -s", GetBoolConfig("HideSideplayer"), True)
        Else
            CloseSidPlayerProcess()
        End If

        tbStopSid.Enabled = False

        TimerSidLabel.Stop()
        tbSong.Text = tbSong.Tag.ToString
    End Sub

    ''' <summary>
    ''' Looks up processes by the player's file name without extension first, then by the full file
    ''' name. Only the first match is closed or killed. Any failure is shown in a message box.
    ''' </summary>
    Private Sub CloseSidPlayerProcess()
        'close the active instance
        If ActSidPlayer.Path <> "" Then
            Try
                If ActSidPlayer.SidPlayerTyp = Sidplayer.Tools_Sidplay3 Then
                    RemoveHandler ActSidPlayer.StartProcess.ErrorDataReceived, AddressOf GetSidplayerErrorOutput
                    RemoveHandler ActSidPlayer.StartProcess.OutputDataReceived, AddressOf GetSidplayerOutput
                End If

                Dim sProcess() As Process

                Dim PlayerFileName As String = GetFileName(ActSidPlayer.Path)

                sProcess = System.Diagnostics.Process.GetProcessesByName(GetOnlyFileName(PlayerFileName))

                If sProcess.Length > 0 Then
                    With sProcess(0)
                        .CloseMainWindow()
                        .Kill()
                    End With
                Else
                    sProcess = System.Diagnostics.Process.GetProcessesByName(PlayerFileName)

                    If sProcess.Length > 0 Then
                        sProcess(0).Kill()
                    End If
                End If
            Catch oEx As Exception
                MsgBox("Fehler: " & Err.Description)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sidplay3 is never closed here because it takes commands on later invocations. For other
    ''' players, or after the window mode changes, the old process is killed and a new Process
    ''' object created. Sidplay3 arguments get a "-console" prefix, plus "-hide" when hidden.
    ''' </summary>
    Private Sub StartSidProcess(tPath As String, tParams As String, fHide As Boolean, fCloseActSidPlayer As Boolean)
        If mfStartSidProcess Then Exit Sub

        mfStartSidProcess = True

        Try
            fCloseActSidPlayer = fCloseActSidPlayer AndAlso Not (ActSidPlayer.SidPlayerTyp = Sidplayer.Tools_Sidplay3)

            If mfPlayerWindowModeChanged OrElse fCloseActSidPlayer Then
                CloseSidPlayerProcess()
                If Not IsNothing(ActSidPlayer.StartProcess) Then ActSidPlayer.StartProcess.Dispose()
                ActSidPlayer.StartProcess = New Process()
                mfPlayerWindowModeChanged = False
            End If

            'start sidplayer
            With ActSidPlayer.StartProcess
                .StartInfo.WorkingDirectory = ExtractDir(tPath).Replace("\", IO.Path.DirectorySeparatorChar)
                .StartInfo.FileName = tPath

                If ActSidPlayer.SidPlayerTyp = Sidplayer.Tools_Sidplay3 Then
                    If fHide Then
                        tParams = " -hide " & tParams
                    End If

                    .StartInfo.Arguments = "-console " & tParams
                Else
                    .StartInfo.Arguments = tParams
                End If

                ' Output redirection needs UseShellExecute off, so a hidden launch only turns it
                ' off for Sidplay3. A visible launch always turns it off.
                If fHide Then
                    .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    .StartInfo.CreateNoWindow = True

                    If ActSidPlayer.SidPlayerTyp = Sidplayer.Tools_Sidplay3 Then
                        .StartInfo.UseShellExecute = False
                    End If
                Else
                    .StartInfo.UseShellExecute = False
                End If

                ' EnableRaisingEvents is False only on a new Process object and is set True below.
                ' Handlers are therefore attached once per object, not on every start.
                Dim fEvent As Boolean = ActSidPlayer.SidPlayerTyp = Sidplayer.Tools_Sidplay3 AndAlso Not ActSidPlayer.StartProcess.EnableRaisingEvents

                If fEvent Then
                    .StartInfo.RedirectStandardError = True
                    .StartInfo.RedirectStandardOutput = True
                    .EnableRaisingEvents = True
                    AddHandler .ErrorDataReceived, AddressOf GetSidplayerErrorOutput
                    AddHandler .OutputDataReceived, AddressOf GetSidplayerOutput
                End If

                .Start()

                If fEvent Then
                    ' The asynchronous reads can only begin after Start, once the redirected
                    ' streams exist.
                    .BeginErrorReadLine()
                    .BeginOutputReadLine()
                End If

            End With

            TimerSidLabel.Start()
        Finally
            mfStartSidProcess = False
        End Try
        ' Runs after the Finally block and returns focus to the main form after launching the
        ' player.
        Me.Select()
    End Sub

    ''' <summary>
    ''' Stores the current tune and caches the label text in Tag. The timer then rotates
    ''' tbSong.Text, and StopSidPlayer restores it from Tag.
    ''' </summary>
    Private Sub SetSidNameButton(iTune As Integer)
        With ActSidPlayer
            .ActTune = iTune
            tbSong.Text = " (" & iTune.ToString & "/" & .MaxTunes.ToString & ") - " & .SidFile & "   "
            tbSong.Tag = tbSong.Text
        End With
    End Sub

    ''' <summary>
    ''' Each tick moves the first character to the end, e.g. " (1/3) - X" becomes "(1/3) - X ",
    ''' giving a marquee effect.
    ''' </summary>
    Private Sub TimerSidLabel_Tick(sender As System.Object, e As System.EventArgs) Handles TimerSidLabel.Tick
        Dim strValue As String
        Dim strValue2 As String
        Dim tValue As String = tbSong.Text
        strValue2 = tValue.Substring(0, 1)
        strValue = tValue.Substring(1) & strValue2

        tbSong.Text = strValue
    End Sub

    Private Sub GetSidplayerOutput(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)
        If Not IsNothing(e.Data) Then
            ' Using Me.Invoke ensures that the call that updates
            ' the textbox is made on the main UI thread that
            ' owns the textbox, and is not called on any other thread.
            If Me.InvokeRequired Then
                ' We are not on the UI thread. Make the call via Invoke.
                Me.Invoke(myDelegate, e.Data)
            Else
                ' We are on the same thread as our Form.Handle. Make the call directly.
                UpdateTextBox(e.Data)
            End If
        End If
    End Sub

    Public Sub UpdateTextBox(ByVal [text] As String)
        If GetBoolConfig("HideSideplayer") Then Exit Sub

        Select Case text.Trim
            Case "@Pause"
                SetStartPauseButton(True)
            Case "@Stop"
                SetStartPauseButton(True)
            Case "@Start"
                SetStartPauseButton(False)
            Case Else
                If text.StartsWith("@InitTune") Then
                    Dim mtTune As Integer = CInt(text.Substring(9))
                    SetSidNameButton(mtTune)
                End If
        End Select
    End Sub

    Private Sub GetSidplayerErrorOutput(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)
        If Not IsNothing(e.Data) Then
        End If
    End Sub

    Public Sub UpdateLabel(ByVal [text] As String)
    End Sub

#End Region 'SidPlayer

End Class
