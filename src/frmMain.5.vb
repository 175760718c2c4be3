' Handles deleting records, dispatching menu commands and switching filters for the main form.
' DeleteEntry removes the selected rows from whichever list was clicked last, batches the SQL
' deletes in SQLite transactions, then recounts and requeries the grids so they match the
' database. DoCommand maps command strings to actions; many are passed to ShowProcess or open
' dialogs, and its DELETE and FILTER cases lead into DeleteEntry and DoFilter. DoFilter keeps the
' sidebar filter buttons, cboFilter and miLastFilterID in step. FillFilterCombo rebuilds the combo
' with filter IDs as item keys, which DoFilter later parses back into a filter ID.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Data.SQLite
Imports System.ComponentModel

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ' control the selection in lvPreview so that it is not loaded twice

    ' to avoid requery when saving options

    ' saves the last searchtext for showing help sites

    ' Contains the ids (C64Files_ID, Mainfiles_ID and the type of list (MainFiles, C64Files, Chronic) for the item clicked on last

    Private Sub DeleteEntry()
        ' There are 4 Cases:
        ' 1. selectedlist = MainFiles. --> Delete in all relevant tables
        ' 2. selectedlist = C64Files. --> if disc image delete only in C64Files, else like 1.
        ' 3. selectedlist = Chronic.
        ' 4. nothing selected.

        Dim iSelectedRows As Integer
        ' Counts records removed in the main-file and C64-file branches only; it feeds the tooltip
        ' at the end, so history deletions never add to it.
        Dim iDeleteCount As Integer
        Dim iCounter As Integer
        Dim DelCon As SQLiteConnection
        Dim DelAct As SQLiteCommand
        Dim DelTran As SQLiteTransaction
        ' One flag per kind of deletion; together they decide after the branches which counts,
        ' grids and selection state must be refreshed.
        Dim DeletedMainFiles As Boolean
        Dim DeletedC64MainFiles As Boolean
        Dim DeletedC64Files As Boolean
        Dim DeletedChronicFiles As Boolean
        ' True while the current transaction holds deletes that are not yet committed, so the
        ' final commit after each loop is only issued when needed.
        Dim TransStarted As Boolean
        Dim mtDelMessage As String

        Try
            ' get connection to db
            If SelectedItem.Mainfile_ID <> 0 Then
                ' Every branch, including the history list, runs only when a main file ID is
                ' recorded in SelectedItem; the connection opened here is disposed in the Finally
                ' block.
                Me.Cursor = Cursors.WaitCursor
                DelCon = New SQLiteConnection(modDB.ConnectionPath)
                DelCon.Open()
                DelAct = New SQLiteCommand(DelCon)

                ' The branch is chosen by SelectedItem.SelectedList for main and C64 files, but by
                ' keyboard focus for the history list.
                If SelectedItem.SelectedList = SelectedLists.MainFiles Then
                    'item to be deleted is a mainfile
                    With MainFileList
                        ' identify the selected rows
                        iSelectedRows = .SelectedRows.Count
                        ' Needs both loaded data and at least one selected row; otherwise no
                        ' dialog is shown and nothing is deleted.
                        If .DataCount > 0 AndAlso iSelectedRows > 0 Then
                            ' Starts as CancelAll so closing the dialog with anything but OK
                            ' leaves every row untouched.
                            Dim deleteResult As DeleteModes = DeleteModes.CancelAll
                            Using ShowDeleteDialog As New frmDeleteFiles(iSelectedRows, "")
                                If ShowDeleteDialog.ShowDialog() = DialogResult.OK Then
                                    deleteResult = ShowDeleteDialog.DeleteResult
                                End If
                            End Using

                            If deleteResult <> DeleteModes.CancelAll Then
                                For iCounter = 0 To .SelectedRows.Count - 1
                                    ' A new transaction is begun when none exists yet or the
                                    ' previous one no longer has a connection, which is how a
                                    ' committed SQLite transaction reports itself.
                                    If DelTran Is Nothing OrElse DelTran.Connection Is Nothing Then
                                        DelTran = DelCon.BeginTransaction
                                        DelAct.Transaction = DelTran
                                        TransStarted = True
                                    End If

                                    'only delete entry in database until all files are deleted
                                    Dim deletionFailed As Boolean = False

                                    ' If ImageOpen, stop it.
                                    ClearImage()

                                    ' only if the complete file image (without unpacked files)
                                    If .SelectedRows(iCounter).Item("tUnpackpath") = "" AndAlso deleteResult = DeleteModes.DeleteFromDBandPC Then
                                        'delete entry and file at one time.
                                        Dim tPath As String = .SelectedRows(iCounter).Item("tPath")
                                        ' Verzeichnis, falls es nicht vorhanden oder löschbar ist, ignorieren. 
                                        Try
                                            ' Mono's three-argument overload deletes a folder of that name; this one deletes the file.
                                            My.Computer.FileSystem.DeleteFile(tPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.ThrowException)
                                        Catch ex As OperationCanceledException
                                            ' The user cancelled the recycle-bin operation, so the
                                            ' loop stops; rows deleted before this one are still
                                            ' committed at the end.
                                            deletionFailed = True
                                            Exit For
                                        Catch ex As FileNotFoundException
                                            ' nothing to do
                                        Catch ex As Exception
                                            ' if file exists but other error occured, don't delete this record in db.
                                            deletionFailed = True
                                            ' Any other file error keeps this record in the
                                            ' database, shows the message and moves on to the next
                                            ' selected row.
                                            MessageBox.Show(TranslateText("Datei: ") & tPath & " -> " & ex.Message, TranslateText("Löschen"))
                                        End Try
                                    End If
                                    ' Example: three rows are selected and the second file is
                                    ' locked, so rows one and three are removed from the database
                                    ' and iDeleteCount ends at 2.
                                    If Not deletionFailed Then
                                        iDeleteCount += 1
                                        Call DeleteMainFile(DelAct, CInt(.SelectedRows(iCounter).Item("F.ID")))
                                    End If

                                    If (iCounter + 1) = 0 Then
                                        DelTran.Commit()
                                        TransStarted = False
                                    End If
                                Next iCounter
                                ' In practice one commit covers the whole pass over the selected
                                ' main files.
                                If TransStarted Then DelTran.Commit()
                                DeletedMainFiles = iDeleteCount > 0
                            End If
                        End If
                    End With
                ElseIf SelectedItem.SelectedList = SelectedLists.C64Files Then
                    'item to be deleted is a c64file. Delete only this c64file until there is only one c64file for the mainfile left.
                    With C64FileList
                        ' identify the selected rows
                        iSelectedRows = .SelectedRows.Count
                        If .DataCount > 0 AndAlso iSelectedRows > 0 Then
                            ' With one row the confirmation names the program, and an empty name
                            ' is passed as a single space; with several rows only the count is
                            ' shown.
                            If iSelectedRows = 1 Then
                                Dim pName As String = .SelectedRows(0).Item("tProgram")

                                If pName = "" Then pName = " "
                                mtDelMessage = TranslateText("Möchten Sie die Datei '@1' aus der Datenbank löschen?", pName, False)
                            Else
                                mtDelMessage = TranslateText("Anzahl der zu löschenden Dateien: ") & iSelectedRows.ToString
                            End If

                            ' ask for confirmation
                            If MessageBox.Show(mtDelMessage, TranslateText("Löschen"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                For iCounter = 0 To .SelectedRows.Count - 1
                                    If DelTran Is Nothing OrElse DelTran.Connection Is Nothing Then
                                        DelTran = DelCon.BeginTransaction
                                        DelAct.Transaction = DelTran
                                        TransStarted = True
                                    End If

                                    'determine if c64file is a disc type image (DNP, T64 or D64)
                                    Dim IsD64Container As Boolean = IsDiscTyp(.SelectedRows(iCounter).Item("iFiletype"))
                                    ' Each confirmed row is counted before its delete runs,
                                    ' whether it is a disc-image entry or a whole main file.
                                    iDeleteCount += 1

                                    ' A disc-image entry removes only its C64Files row. Any other
                                    ' type removes the whole main file and sets
                                    ' DeletedC64MainFiles so the main list is refreshed too.
                                    If IsD64Container Then
                                        'delete entry only in c64files until mainfiles_id of selected row is 1 cause there is only 1 row left. Then delete mainfile.
                                        Call DeleteC64File(DelAct, .SelectedRows(iCounter).Item("C.ID"))
                                    Else
                                        Call DeleteMainFile(DelAct, .SelectedRows(iCounter).Item("F.ID"))
                                        DeletedC64MainFiles = True
                                    End If

                                    ' after each 100 record commit will be executed.
                                    If (iCounter) Mod 100 = 0 Then
                                        ' The commit fires when iCounter is 0, 100, 200 and so on;
                                        ' the check at the top of the loop then opens a fresh
                                        ' transaction for the following rows.
                                        DelTran.Commit()
                                        TransStarted = False
                                        DeletedC64Files = True
                                    End If
                                Next iCounter
                                ' Commits whatever remains after the last intermediate commit, for
                                ' example rows 201 to 249 when 250 rows are selected.
                                If TransStarted Then
                                    DelTran.Commit()
                                    DeletedC64Files = True
                                End If
                            End If
                        End If
                    End With
                ElseIf ChronicList.Focused Then
                    ' item to be deleted is from chronic list
                    With ChronicList
                        ' identify the selected rows
                        iSelectedRows = .SelectedRows.Count
                        ' History rows are deleted without a confirmation prompt. The one command
                        ' is reused with its parameters cleared each time, so only the current
                        ' H.ID is bound.
                        If .DataCount > 0 AndAlso iSelectedRows > 0 Then
                            ' delete without confirmation
                            For iCounter = 0 To .SelectedRows.Count - 1
                                If DelTran Is Nothing OrElse DelTran.Connection Is Nothing Then
                                    DelTran = DelCon.BeginTransaction
                                    DelAct.Transaction = DelTran
                                    TransStarted = True
                                End If
                                ' The ID is bound as a parameter rather than concatenated into the
                                ' SQL text.
                                DelAct.CommandText = "Delete From History where ID=@ID"
                                DelAct.Parameters.Clear()
                                DelAct.Parameters.AddWithValue("@ID", .SelectedRows(iCounter).Item("H.ID"))
                                DelAct.ExecuteNonQuery()

                                If (iCounter + 1) = 0 Then
                                    DelTran.Commit()
                                    TransStarted = False
                                    DeletedChronicFiles = True
                                End If
                            Next iCounter
                            If TransStarted Then
                                DelTran.Commit()
                                DeletedChronicFiles = True
                            End If
                        End If
                    End With
                End If

                ' Refreshing is skipped when nothing was committed, for example when the dialog
                ' was cancelled or the first file deletion was aborted.
                If DeletedC64Files OrElse DeletedMainFiles OrElse DeletedC64MainFiles OrElse DeletedChronicFiles Then
                    ' check and setCount
                    If DeletedChronicFiles Then
                        ' For history deletions only the history count is recalculated, using a
                        ' new command on the connection that is still open.
                        Call FileManager.CountHistoryFiles(New SQLiteCommand(DelCon))
                    Else
                        ' File counts and maximum IDs are recalculated because whole records may
                        ' be gone from the file tables.
                        Call FileManager.CountFiles()
                        Call CheckMaxFileIDs()

                        ' reset Tag becaue of missing Requery
                        lvPreview.Tag = Nothing

                        ' When a main file disappeared the current selection is cleared and the
                        ' main list is requeried, keeping its scroll position.
                        If DeletedMainFiles OrElse DeletedC64MainFiles Then
                            SelectedItem.Clear()
                            MainFileList.RequeryKeepListPos()

                            ' Renew Preview and C64FileList
                            If DeletedMainFiles Then
                                C64FileList.Requery(False)
                                BuildC64List(-1)
                            Else
                                C64FileList.RequeryKeepListPos()
                            End If
                        Else
                            ' Only disc-image entries were removed, so the main file stays
                            ' selected while the C64 file selection is reset.
                            SelectedItem.C64Files_ID = 0
                            SelectedItem.SelectedList = SelectedLists.NoneSelected
                            C64FileList.RequeryKeepListPos()

                        End If
                    End If
                    ' The history list, preview and buttons are refreshed for every kind of
                    ' deletion.
                    ChronicList.RequeryKeepListPos()
                    ShowPreview()
                    SetButtons()
                End If

                ' Shown only for main-file and C64-file deletions, because the history branch
                ' never raises iDeleteCount.
                If SelectedItem.SelectedList <> SelectedLists.ChronicFiles AndAlso iDeleteCount > 0 Then
                    ShowToolTip(TranslateText("Löschen:") & vbCrLf & TranslateText("Anzahl Dateien: ") & iDeleteCount.ToString)
                End If
            End If
        Catch ex As Exception
            ' Only the open transaction is rolled back; batches already committed, such as each
            ' group of 100 C64 rows, stay deleted.
            MessageBox.Show(Me, "Error to delete files: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            If Not DelTran Is Nothing Then
                Try
                    DelTran.Rollback()
                Catch tex As SQLiteException
                    MessageBox.Show(Me, "Delete-Transaction rollback failed: " & tex.ToString)
                Finally
                    DelTran.Dispose()
                End Try
            End If
        Finally
            ' Runs on both success and failure, so the transaction and connection are released and
            ' the wait cursor is always reset.
            If Not DelTran Is Nothing Then
                DelTran.Dispose()
                DelTran = Nothing
            End If
            ' Close Connection
            If Not DelCon Is Nothing Then
                DelCon.Dispose()
                DelCon = Nothing
            End If
            DelAct = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Counts the entries of a temporary extraction folder with the Win32
    ''' FindFirstFile/FindNextFile calls, then hands the folder and count to ShowProcess for
    ''' deletion.
    ''' </summary>
    Private Function DeleteTempPath(ByVal tTempDir As String) As Boolean
        Dim FindFile As SafeFindHandle = Nothing

        'count files
        Dim iFileCount As Integer = 0

        ' Bei Mehrfachdateien nur noch Verzeichnis löschen
        If tTempDir <> "" AndAlso tTempDir.Contains("Archiv-Temp") Then

            ' The qualified path is joined directly to the "*.*" pattern below.
            tTempDir = QualifyPath(tTempDir)
            ' Returns True once the folder passes the guard unless an exception occurs. A blank
            ' path or one without "Archiv-Temp" skips all work and returns the default False.
            DeleteTempPath = True
            Try
                Dim Ret = New modDB.W32Find_Data(tTempDir & "*.*")
                ' The first call already returns the first entry in Ret, so the loop counts it
                ' before asking for the next one.
                FindFile = FindFirstFile(tTempDir & "*.*", Ret)
                Dim ZeigeDatei As Boolean = True

                Do While ZeigeDatei
                    ' A directory whose name starts with "." is skipped, which covers the "." and
                    ' ".." entries every listing contains.
                    If (Ret.dwFileAttributes And FileAttributes.Directory) Then
                        ' Verzeichnis, don't count . and ..
                        If Not Ret.cFileName.StartsWith(".") Then
                            iFileCount += 1
                        End If
                    Else
                        iFileCount += 1
                    End If
                    ' A fresh structure is passed on each call; FindNextFile returns False when no
                    ' entries are left, which ends the loop.
                    Ret = New modDB.W32Find_Data(tTempDir)
                    ZeigeDatei = FindNextFile(FindFile, Ret)
                Loop
                FindFile.Close()

                ' Example: two files and one subfolder give a count of 3 and ShowProcess runs; a
                ' folder holding only "." and ".." gives 0, nothing is started, and the result is
                ' still True.
                If iFileCount <> 0 Then
                    Call ShowProcess(Actions.Action_DeleteTempPath, tTempDir, iFileCount)
                End If

            Catch ex As Exception
                ' Any failure, including a failed find handle, is reported and turns the result
                ' into False.
                MsgBox(TranslateText("Temp-Verzeichnis '@1' kann nicht geloescht werden: ", tTempDir, False) & ex.Message)
                DeleteTempPath = False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Runs the action for a command string from menus, toolbar or player buttons; unknown strings
    ''' match no case and do nothing.
    ''' </summary>
    Private Sub DoCommand(ByVal tCommand As String)
        Const EXTRACTPRG = -1
        Dim bIsD64Container As Boolean

        ' Upper-casing the command makes the matching case-insensitive.
        Select Case tCommand.ToUpper
            Case "BASHEX"
                ' Prüfen ob Datei ausgewählt ist
                If SelectedItem.SelectedList = SelectedLists.PreviewList AndAlso SelectedItem.C64Files_ID = 0 Then
                    ' In the preview list an entry without a C64 file ID cannot be viewed, so the
                    ' command stops here.
                    Exit Sub
                End If

                ' Datei zur Anzeige erzeugen, wenn nicht bereits für die aktuelle Datei gemacht. ChestDatei enthält ggf. die notwendigen Informationen.
                ' Import des Files und des Images als tmp-Verzeichnis mit allen Dateien, generieren Thumbnails
                AddHandler FileManager.ImportMessage, AddressOf FileManager_ImportMessage
                ' The ImportMessage handler is attached only around CreateImageAndFileInfo, so
                ' messages from that call reach this form and later ones do not.
                Me.Cursor = Cursors.WaitCursor
                ' Without a selected C64 file the main file's own type decides whether it is
                ' treated as a D64 container.
                If SelectedItem.C64Files_ID = 0 Then
                    ' check if mainfile is a D64-Container
                    Using SelectConnection As New SQLiteConnection(modDB.ConnectionPath)
                        SelectConnection.Open()
                        If CInt(GetValue("Select iFiletype from MainFiles where ID=" & SelectedItem.Mainfile_ID, SelectConnection)) = FileType.D64 Then
                            bIsD64Container = True
                        End If
                    End Using
                End If
                ' An empty Path in the result means no file could be prepared, and the viewer is
                ' then not opened.
                Dim ActFileInfo As FileSearchInfo = FileManager.CreateImageAndFileInfo(SelectedItem.Mainfile_ID, SelectedItem.C64Files_ID, mnuBasHex.Text, bIsD64Container)
                Me.Cursor = Cursors.Default
                RemoveHandler FileManager.ImportMessage, AddressOf FileManager_ImportMessage

                ' The start tooltip is hidden before any new tooltip or the viewer is shown.
                If Not IsNothing(StartToolTip) Then StartToolTip.Hide()

                If ActFileInfo.Path <> "" Then
                    ' Extract PRG only if a c64file is selected.
                    Dim PRGName As String = ActFileInfo.Path
                    ' The PRG is extracted only for a selected C64 file; for a main file the
                    ' prepared path itself goes to the viewer.
                    If SelectedItem.C64Files_ID <> 0 Then
                        ' DEL and USR entries are rejected with a tooltip, and the empty name
                        ' stops the viewer from opening.
                        If ActFileInfo.C64Extension.Contains("DEL") OrElse ActFileInfo.C64Extension.Contains("USR") Then
                            Call ShowToolTip(mnuBasHex.Text & vbCrLf & TranslateText("Fehlerhaftes C64-File: ") & ActFileInfo.C64ImageName & "." & ActFileInfo.C64Extension)
                            PRGName = ""
                        Else
                            Me.Cursor = Cursors.WaitCursor
                            ' The EXTRACTPRG constant is passed together with the selected C64
                            ' file ID; the returned name is what the viewer opens.
                            PRGName = FileManager.ExtractPRG(ActFileInfo, ActFileInfo.C64ImageName, ActFileInfo.C64Extension, EXTRACTPRG, SelectedItem.C64Files_ID, "")
                            Me.Cursor = Cursors.Default
                        End If
                    End If

                    ' An empty name, from a rejected type or a failed extraction, skips the
                    ' viewer.
                    If PRGName <> "" Then
                        ' Viewer starten
                        Using Viewer As New frmViewer(ActFileInfo, PRGName)
                            Viewer.ShowDialog()
                        End Using
                    End If
                End If
            Case "CHECKDB"
                Call ShowProcess(Actions.Action_VerifyDB, "")
            Case "COMPARE"
                ' Reads the first two selected C64 rows, so it expects at least two selected. Each
                ' must be a disc type or PRG whose extension starts with "PRG".
                Dim C64FileType As FileType = CType(C64FileList.SelectedRows(0).Item("iFiletype"), FileType)
                Dim C64FileType2 As FileType = CType(C64FileList.SelectedRows(1).Item("iFiletype"), FileType)
                Dim C64Extension As String = C64FileList.SelectedRows(0).Item("tExtension").ToUpper
                Dim C64Extension2 As String = C64FileList.SelectedRows(1).Item("tExtension").ToUpper
                If (IsDiscTyp(C64FileType) OrElse C64FileType = FileType.PRG) AndAlso (IsDiscTyp(C64FileType2) OrElse C64FileType2 = FileType.PRG) _
                    AndAlso C64Extension.StartsWith("PRG") AndAlso C64Extension2.StartsWith("PRG") Then
                    Call ShowProcess(Actions.Action_ComparePRGs, "")
                Else
                    MessageBox.Show(Me, TranslateText("Bitte 2 PRG-Dateien auswählen"), mnuCompare.Text)
                End If
            Case "COMPACTDB"
                Call ShowProcess(Actions.Action_CompactDB, "")
            Case "COPY"
                Call ShowProcess(Actions.Action_CopyFile, "")
            Case "CLIPBOARD"
                ' The grid follows the list clicked last; for any other SelectedList value it
                ' stays Nothing when passed to ShowProcess.
                Dim grid As SQLDataGrid
                Select Case SelectedItem.SelectedList
                    Case SelectedLists.MainFiles
                        grid = MainFileList
                    Case SelectedLists.C64Files
                        grid = C64FileList
                    Case SelectedLists.ChronicFiles
                        grid = ChronicList
                End Select
                Call ShowProcess(Actions.Action_CopyToClipboard, "", grid)
            Case "DELETE"
                Call DeleteEntry()
            Case "EXIT"
                Me.Close()
            Case "EXTRACTPRG"
                Call ShowProcess(Actions.Action_ExtractPRG, "")
            Case "FILTER"
                Call DoFilter("EditFilter")
            Case "IMPORTFOLDER"
                Call ImportFiles(Config("ImportFolder").Value, Actions.Action_ImportFolder)
            Case "IMPORTFILE"
                Call ImportFiles(Config("ImportFolder").Value, Actions.Action_ImportFile)
            Case "SEARCHPRG"
                Call ImportFiles(Config("ImportFolder").Value, Actions.Action_SearchPrg)
            Case "INFO"
                Dim infoForm As New frmInfo
                ' The My.Forms default instance is shown and then disposed, so the next access
                ' creates a new form.
                My.Forms.frmInfo.ShowDialog(Me)
                My.Forms.frmInfo.Dispose()
            Case "MOVE"
                Call ShowProcess(Actions.Action_MoveFile, "")
            Case "NEWDB"
                Call MakeNewDB()
            Case "OPENDB"
                Call SelectNewDB()
            Case "OPENPATH"
                If SelectedItem.Mainfile_ID <> 0 Then
                    Using SelectConnection As New SQLiteConnection(modDB.ConnectionPath)
                        SelectConnection.Open()
                        Dim mtPathName As Object
                        ' The ID is an integer from SelectedItem, and a missing row returns
                        ' Nothing, so no folder is opened.
                        mtPathName = GetValue("Select tPath from MainFiles where ID=" & SelectedItem.Mainfile_ID, SelectConnection)
                        If Not IsNothing(mtPathName) Then
                            Call OpenFilePath(mtPathName.ToString)
                        End If
                    End Using
                End If
            Case "OPTIONS"
                ShowOptions("")
            Case "DETAILS"
                ' A C64 file ID of 0 means a main file is selected, so the main file form opens;
                ' otherwise the C64 file form opens.
                If SelectedItem.C64Files_ID = 0 Then
                    Dim AddFileForm As New frmFile(SelectedItem.Mainfile_ID, imgMain)
                    If AddFileForm.ShowDialog(Me) = DialogResult.OK Then
                        ' An overwritten file needs new counts, maximum IDs and a full requery;
                        ' otherwise the current view and the tFilename column are refreshed.
                        If AddFileForm.FileOverwritten Then
                            FileManager.CountFiles()
                            CheckMaxFileIDs()
                            MainFileList.RequeryKeepListPos()
                        Else
                            MainFileList.RequeryActView()
                            MainFileList.RequeryColumn("tFilename")
                        End If
                        C64FileList.RequeryActView()
                        ChronicList.RequeryKeepListPos()
                    End If
                    AddFileForm.Dispose()
                Else
                    ' C64File Details
                    Using ShowC64FileForm As New frmC64File(SelectedItem.C64Files_ID)
                        ' The handler is attached only while the dialog is open, so starting a
                        ' file from it is routed to frmC64File_FileStart.
                        AddHandler ShowC64FileForm.C64FileStart, AddressOf frmC64File_FileStart
                        If ShowC64FileForm.ShowDialog() = DialogResult.OK Then
                            C64FileList.RequeryActView()
                            C64FileList.RequeryColumn("tMemo")
                        End If
                        RemoveHandler ShowC64FileForm.C64FileStart, AddressOf frmC64File_FileStart
                    End Using
                End If
            Case "REFRESHFILE"
                If SelectedItem.Mainfile_ID <> 0 Then
                    Call ShowProcess(Actions.Action_RefreshFile, "")
                End If
            Case "PAGE"
                ' An empty LanguageFile setting opens the default help page; any language file
                ' opens the English page.
                If Config("LanguageFile").Value = "" Then
                    Call ShellOpen("www.c64-archive-help.example/documents/c64archiv.html")
                Else
                    Call ShellOpen("www.c64-archive-help.example/documents/c64archiv_en.html")
                End If
            ' C64-USB Playerbuttons
            Case "START"
                StartSelectedFile()
            ' Both keys share one handler, which receives the upper-cased command to tell them
            ' apart.
            Case "NEXT", "PREVIOUS"
                BackOrNextSong(tCommand.ToUpper)
            Case "PLAY"
                PlayOrPause()
            Case "STOPSID"
                StopSidPlayer()
        End Select
    End Sub

    ''' <summary>
    ''' Applies or edits a filter chosen by sidebar button key: "EditFilter", "NoFilter" or a filter
    ''' ID written as a number.
    ''' </summary>
    Private Sub DoFilter(ByVal tKey As String)
        Dim FilterID As Integer

        ' mfNoRequery is set while the buttons and combo are updated, so a call that reaches
        ' DoFilter again in that time returns here; it also returns while mfLoad is set.
        If mfNoRequery OrElse mfLoad Then Exit Sub
        mfNoRequery = True

        ' Editing does not change the active filter, so the Edit button is unchecked and the
        ' current filter's button, or NoFilter for ID 0, is checked again.
        If tKey = "EditFilter" Then
            SideBar.Groups(GetViewText(View.Filter)).Buttons(tKey).Checked = False
            If miLastFilterID = 0 Then
                SideBar.Groups(GetViewText(View.Filter)).Buttons("NoFilter").Checked = True
            Else
                SideBar.Groups(GetViewText(View.Filter)).Buttons(miLastFilterID.ToString).Checked = True
            End If
        Else
            ' Filter-Button selectiert?
            If miLastFilterID = 0 AndAlso tKey <> "NoFilter" Then
                ' Unchecks the previous choice: NoFilter when no filter was active, otherwise the
                ' button of the last filter. When neither applies nothing is unchecked.
                SideBar.Groups(GetViewText(View.Filter)).Buttons("NoFilter").Checked = False
            Else
                If miLastFilterID > 0 Then SideBar.Groups(GetViewText(View.Filter)).Buttons(miLastFilterID.ToString).Checked = False
            End If

            SideBar.Groups(GetViewText(View.Filter)).Buttons(tKey).Checked = True

            ' Dropdown der Filter-Comboliste aktualisieren, falls Filter in andere Selektion umgeschaltet wurde.
            With cboFilter.Items
                ' Selects the combo item whose key matches the button, so both controls show the
                ' same filter.
                Dim iCounter As Integer
                For iCounter = 0 To .Count - 1
                    If CType(.Item(iCounter), ImageComboItem).Key = tKey Then
                        cboFilter.SelectedIndex = iCounter
                        Exit For
                    End If
                Next
            End With
        End If

        ' Bestimmen, ob Neuabfrage nötig.
        If IsNumeric(tKey) Then
            ' Numeric keys are filter IDs; "NoFilter" means 0; any other key keeps the last filter
            ' ID.
            FilterID = CType(tKey, Integer)
        ElseIf tKey = "NoFilter" Then
            FilterID = 0
        Else
            FilterID = miLastFilterID
        End If
        ' The guard is released before the dialog or search below, because those are the real work
        ' of this call.
        mfNoRequery = False

        ' Example: with filter 3 active, clicking "5" starts a search with filter 5, while
        ' clicking "3" again opens the editor for filter 3. Clicking NoFilter when none is active
        ' opens the editor with no filter loaded.
        If tKey = "EditFilter" OrElse miLastFilterID = FilterID Then
            Using FilterForm As New frmFilter
                ' ActFilter is only set for a real filter ID, so ID 0 opens the form empty.
                If FilterID > 0 Then FilterForm.ActFilter = CType(Config.Filters.Item(FilterID), clsFilter)

                AddHandler FilterForm.OptionsChanged, AddressOf OptionsForm_OptionsChanged
                FilterForm.ShowDialog()
                RemoveHandler FilterForm.OptionsChanged, AddressOf OptionsForm_OptionsChanged
            End Using
        Else
            ' The last search text is cleared so StartSearch runs with the new filter only.
            miLastFilterID = FilterID
            mtLastSearch = ""
            Call StartSearch()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds cboFilter from Config.Filters and reselects the previously active filter by its ID
    ''' rather than its position.
    ''' </summary>
    Private Sub FillFilterCombo()
        ' Fill the combo-box with all available filters
        ' Called by: Form_load and frmOptions, after changes in filters

        Dim ActFilterID As Integer = -1
        Dim NoFilterIndex As Integer
        Dim ActFilterIndex As Integer = -1

        With cboFilter
            .BeginUpdate()

            ' Get active filter before deleteing items
            If Not IsNothing(.SelectedItem) Then
                ' Item keys hold the filter ID as text, so any key except "NoFilter" converts to
                ' the active ID.
                If CType(.SelectedItem, ImageComboItem).Key <> "NoFilter" Then
                    ActFilterID = CInt(CType(.SelectedItem, ImageComboItem).Key)
                End If
            End If

            ' The "NoFilter" entry is added again after clearing, so it exists even when no
            ' filters are configured.
            .Items.Clear()
            ' Add the option to switch off filtering.
            NoFilterIndex = .Items.Add(New ImageComboItem(TranslateText("Deaktivieren"), "NoFilter", Color.Black, My.Resources.Delete16))

            ' Add all entries of the search-Collection to the dropdown-combobox.
            For Each apFilter As clsFilter In Config.Filters.Values
                ' the index depends on the ID of the filters,  because when deleting a folder with a lower ID the index will change.
                Dim Index As Integer = .Items.Add(New ImageComboItem(apFilter.TranslatedName, apFilter.ID.ToString, Color.Black, My.Resources.Filter))
                ' Matches by ID because deleting a filter shifts the positions of the others.
                If apFilter.ID = ActFilterID Then
                    ActFilterIndex = Index
                End If
            Next apFilter

            '  Aktive Filter wieder aktivieren
            If ActFilterIndex = -1 Then
                ' If the previously active filter no longer exists, or none was active, the combo
                ' falls back to the NoFilter entry.
                .SelectedIndex = NoFilterIndex
            Else
                .SelectedIndex = ActFilterIndex
            End If
            .EndUpdate()

        End With
    End Sub

    ''' <summary>
    ''' Reads the "Active_" option for a view, using GetViewText to turn the enum into its option
    ''' name.
    ''' </summary>
    Private Function IsViewActive(ByVal sView As View) As Boolean
        Return CBool(Config("Active_" & GetViewText(sView)).Value)
    End Function

    ''' <summary>
    ''' Same lookup for callers that already hold the view's text.
    ''' </summary>
    Private Function IsViewActive(ByVal sView As String) As Boolean
        Return CBool(Config("Active_" & sView).Value)
    End Function

    ''' <summary>
    ''' Returns an 8-point font named by the C64Font option, or Nothing when UseC64FontInList is
    ''' switched off.
    ''' </summary>
    Private Function GetC64Font() As Font

        ' Read font from option file
        If CBool(Config("UseC64FontInList").Value) Then
            Return New Font(Config("C64Font").Value, 8)
        Else
            Return Nothing
        End If
    End Function

End Class
