' Manages the main form's list selection, file and folder import, database creation and opening,
' and how the sidebar and menus show each view. GetListItem copies the chosen grid row into
' SelectedItem, rebuilds the C64 list and refreshes the preview. SelectRow wraps it with
' mfNoRequery so that selecting a row from code loads its data only once. ImportFiles and
' OpenDatabase keep the folder and database histories in Config, and these are mirrored by
' position in the sidebar groups and the tbImportFile dropdown; FillFolderButtons relabels both
' from Config.Folders. OpenDatabase and SetView set mfStart to True while they work and put back
' its earlier value before returning normally.
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.FileSystem
Imports System.Text.Encoding
Imports System.Text
Imports Microsoft.Win32
Imports System.Globalization
Imports C64Archiv.LabelGradient
Imports C64Archiv.CFDataGridView
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "List procedures"


    ''' <summary>
    ''' Copies row iIndex of lst into SelectedItem and refreshes dependent views only when a
    ''' different file was picked. It does nothing while mfNoRequery is set (see SelectRow) or the
    ''' grid is still loading. mfFileChanged is True when the row's ID equals the one already
    ''' stored, so the refresh block below runs only when it is False.
    ''' </summary>
    Private Sub GetListItem(ByVal lst As SQLDataGrid, ByVal iIndex As Integer)
        Dim mfFileChanged As Boolean = False
        ' Cleared only when the C64 list on screen must be kept as it is.
        Dim mfLoadC64Files As Boolean = True
        'Merker ob schon die anzuzeigende Datei ausgewählt ist,
        'oder ob eine neue Datei ausgewählt ist
        If Not mfNoRequery AndAlso Not lst.IsLoading Then
            'Selektiere Item und lade daten
            With SelectedItem
                If lst.Name = "C64FileList" Then
                    .SelectedList = SelectedLists.C64Files
                    ' True when the row's C.ID matches the stored C64Files_ID, meaning the same
                    ' C64 file is already selected.
                    mfFileChanged = .C64Files_ID = CInt(lst("C.ID", iIndex).Value)
                Else
                    mfFileChanged = .Mainfile_ID = CInt(lst("F.ID", iIndex).Value)
                    'Die Ansicht ist entweder MainFilelist, ChronicList oder der Filterinhalt (IsActiveView)
                    If lst.Name = "ChronicList" Then
                        'Ansicht ist Chronic
                        .SelectedList = SelectedLists.ChronicFiles
                    Else
                        If IsViewActive(View.Mainlist) Then
                            .SelectedList = SelectedLists.MainFiles
                        End If
                        ' Outside the chronic list, picking the same main file again while a C64
                        ' file is selected still refreshes the selection and the preview.
                        ' mfLoadC64Files is set to False so BuildC64List is skipped. Example:
                        ' C64Files_ID = 12 and the same main row is clicked again, so the
                        ' selection is rebuilt but the C64 grid is not reloaded.
                        If mfFileChanged AndAlso .C64Files_ID <> 0 Then
                            mfFileChanged = False
                            mfLoadC64Files = False
                        End If
                    End If
                End If
                If Not mfFileChanged Then
                    ' SelectedItem is reset and then refilled from the chosen row.
                    .Clear()
                    ' Id und Index der selektierten Datei eintragen
                    .Index = iIndex
                    ' F.ID and iFiletype are read from every list, so all three grids must supply
                    ' these columns.
                    .Mainfile_ID = lst("F.ID", iIndex).Value
                    .Type = lst("iFiletype", iIndex).Value
                    If lst.Name = "C64FileList" Then
                        .SelectedList = SelectedLists.C64Files
                        ' lst is C64FileList on this branch, so reading C.ID from C64FileList
                        ' gives the same row.
                        .C64Files_ID = C64FileList("C.ID", iIndex).Value
                    ElseIf IsViewActive(View.Mainlist) Then
                        .SelectedList = SelectedLists.MainFiles
                        If mfLoadC64Files Then BuildC64List(.Mainfile_ID)
                    Else
                        'Ansicht ist Chronic und auf dem nullten Feld darf nichts stehen
                        .SelectedList = SelectedLists.ChronicFiles
                        ' Chronic rows may have no C64 file; an empty C.ID leaves C64Files_ID as
                        ' Clear left it.
                        If lst("C.ID", iIndex).Value.ToString <> "" Then .C64Files_ID = lst("C.ID", iIndex).Value
                        If mfLoadC64Files Then BuildC64List(.Mainfile_ID)
                    End If
                    ' Runs only after all selection fields, including the list kind, have been
                    ' filled in.
                    ShowPreview()
                End If
                ' Runs even when the selection did not change, so button states always follow the
                ' current row.
                SetButtons()
            End With
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Lets the user pick a folder, or a single file for Action_ImportFile, starting at tPath. It
    ''' stores the chosen folder as the most recent import folder and passes the work to
    ''' ShowProcess. If tPath is empty or no longer exists, the configured ImportFolder is used
    ''' instead, and a missing folder is also dropped from the history.
    ''' </summary>
    Private Sub ImportFiles(ByVal tPath As String, ByVal iAction As Actions)
        Dim tFileName As String

        ' An empty path goes straight to the fallback. A path that does not exist also triggers a
        ' message and is removed from the folder history.
        If tPath = "" OrElse Not Directory.Exists(tPath) Then
            If tPath <> "" Then
                MsgBox(TranslateText("Ungültiger Dateipfad: ") & tPath, vbInformation, Text)
                'First, delete the directory
                With Config.Folders
                    Dim tIndex = .IndexOf(tPath)
                    If tIndex <> -1 Then
                        'Delete the sidebarbutton and the property
                        If .Count > 0 Then
                            ' The entry is removed from Config.Folders at its own index, but the
                            ' first sidebar button and the first dropdown item are removed.
                            ' FillFolderButtons then relabels the remaining ones by position from
                            ' Config.Folders, so all three collections stay the same length.
                            .RemoveAt(tIndex)
                            SideBar.Groups(GetViewText(View.Folder)).Buttons.RemoveAt(0)
                            tbImportFile.DropDown.Items.RemoveAt(0)
                        End If
                        FillFolderButtons()
                        SideBar.Refresh()
                    End If
                End With
                If tPath = Config("ImportFolder").Value Then Config("ImportFolder").Value = Config("AppPath").Value
            End If
            tPath = Config("ImportFolder").Value
        End If

        ' Every action except Action_ImportFile shows the folder dialog.
        If iAction <> Actions.Action_ImportFile Then
            tPath = OpenFolder("Ordner importieren", tPath, Me)
        Else
            ' The filter alternates description|pattern pairs. LCase(Replace(".BMP;.GIF", ".",
            ' "*.")) turns ".BMP;.GIF" into "*.bmp;*.gif", which is used both in the label and as
            ' the pattern.
            tPath = OpenFile("Datei importieren", "All Files (*.*)|*.*|" &
                             "Disc images (*.d64;*.d71;*.d81;*.g64;*.lnx;*.z64;*.nib;*.sfx;*.sda;*.arc)|" &
                             "*.d64;*.d71;*.d81;*.g64;*.lnx;*.z64;*.nib;*.sfx;*.sda;*.arc|" &
                             "Tape files (*.t64;*.tap)|*.t64;*.tap|" &
                             "Cartridge (*.crt)|*.crt|" &
                             "Program files (*.p00;*.prg)|*.p00;*.prg|" &
                             "PDF files (*.pdf)|*.pdf|" &
                             "Snapshot files (*.vsf;*.vfl;*.c64)|*.vsf;*.vfl;*.c64|" &
                             "Grafic files (" & LCase(Replace(".BMP;.GIF;.JPG;.PNG;.TIFF", ".", "*.")) & ")|" &
                             LCase(Replace(".BMP;.GIF;.JPG;.PNG;.TIFF", ".", "*.")) & "|" &
                             "Text files (" & LCase(Replace(".TXT;.NFO;.DIZ", ".", "*.")) & ")|" &
                             LCase(Replace(".TXT;.NFO;.DIZ", ".", "*.")) & "|" &
                             "Media files (" & LCase(Replace(".SID;.MP3;.MP4;.AVI", ".", "*.")) & ")|" &
                             LCase(Replace(".SID;.MP3;.MP4;.AVI", ".", "*.")) & "|" &
                             "Archiv files (" & LCase(Replace(".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO", ".", "*.")) & ")|" &
                             LCase(Replace(".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO", ".", "*.")), tPath)
        End If

        ' An empty result is treated as a cancelled dialog, and nothing else happens.
        If tPath <> "" Then
            If iAction = Actions.Action_ImportFile Then
                tFileName = tPath
                ' For a single file, the folder containing it is remembered, while ShowProcess
                ' still gets the full file name kept in tFileName.
                tPath = ExtractDir(tPath)
            End If
            ' The path is stored and looked up in the form QualifyPath returns, so the IndexOf
            ' below compares entries written the same way.
            tPath = QualifyPath(tPath)
            Config("ImportFolder").Value = tPath

            'Refresh folderlist
            With Config.Folders
                Dim tIndex = .IndexOf(tPath)
                ' The history is most-recent-first. Index 0 means the folder is already on top and
                ' nothing changes. A known folder is moved to the front. A new folder either
                ' replaces the oldest entry when 25 are stored, reusing its button, or gets a new
                ' button. Example: 25 folders and new folder X gives RemoveAt(24), then Insert(0,
                ' X), so 25 remain.
                If tIndex <> 0 Then
                    If tIndex <> -1 Then
                        .RemoveAt(tIndex)
                    ElseIf .Count = 25 Then
                        .RemoveAt(24)
                    Else
                        'Make new menu entry
                        MakeNewFolderButton(tPath)
                    End If
                    ' The button or dropdown item added above is created before this insert, so
                    ' the button count matches Config.Folders when FillFolderButtons relabels by
                    ' index.
                    .Insert(0, tPath)
                    'Scale the menu entrys and reload tooltip
                    FillFolderButtons()
                    SideBar.Refresh()
                End If
            End With
            If iAction = Actions.Action_ImportFile Then
                ShowProcess(Actions.Action_ImportFile, tFileName)
            Else
                ShowProcess(iAction, tPath)
            End If
        End If
    End Sub

    ' Creates a new, empty database
    Private Function MakeNewDB() As Boolean
        Dim NewDB As String
        Dim Filter As String = "SQLite 3 (*.db)|*.db|" & TranslateText("Alle Dateien") & "|*.*"
        Dim StartDir As String

        ' Returns True only when a new database file was created and opened successfully.
        Dim mfOpen As Boolean = False
        StartDir = Config("DBPath").Value
        If StartDir = "" Then StartDir = Config("AppPath").Value
        NewDB = SaveFile("Neue Datenbank erstellen", ".db", Filter, ExtractDir(StartDir), "")
        ' Rejects a cancelled dialog and the path of the database already open, compared without
        ' regard to case.
        If NewDB <> "" AndAlso NewDB.ToUpper <> Config("DBPath").Value.ToUpper Then
            If FileExists(NewDB) Then
                MessageBox.Show(TranslateText("Datei ist schon vorhanden ") & NewDB, "Neue Datenbank erstellen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                'Prevent, that we compress the database
                Dim LastDays As Integer = CInt(Config("DaysToRemember").Value)
                ' OpenDatabase offers compaction only when DaysToRemember is above 0, so -1
                ' suppresses the prompt for the brand-new database. The saved value is written
                ' back right after.
                Config("DaysToRemember").Value = "-1"
                ' If the path returned by CreateNewDB is empty, OpenDatabase returns False at its
                ' first check.
                mfOpen = OpenDatabase(CreateNewDB(NewDB, NewDBMode.NewDB_All, False))
                'Restore the old value
                Config("DaysToRemember").Value = LastDays.ToString
            End If
        End If
        Return mfOpen
    End Function

    ''' <summary>
    ''' Appends one sidebar button to the Folder group and one dropdown item, both using the raw
    ''' path. The final numbered labels are set afterwards by FillFolderButtons.
    ''' </summary>
    Private Sub MakeNewFolderButton(ByVal Item As String)
        'Make new menu entry
        Dim tSideButtonFolder As SideButtonCollection
        Dim tItem As ToolStripButton

        tSideButtonFolder = SideBar.Groups(GetViewText(View.Folder)).Buttons
        tSideButtonFolder.Add(Item, Item, Nothing)
        tItem = New ToolStripButton(Item)
        tbImportFile.DropDown.Items.Add(tItem)
    End Sub

    ''' <summary>
    ''' For each index i, relabels the i-th sidebar folder button and the i-th tbImportFile dropdown
    ''' item from Config.Folders(i). Both collections need at least as many entries as
    ''' Config.Folders, or the index lookups go out of range.
    ''' </summary>
    Private Sub FillFolderButtons()
        Dim i As Integer
        Dim FolderText As String
        Dim DirPath As String
        Dim tIndex As Integer
        Dim tSideButtonFolder As SideButton

        For i = 0 To Config.Folders.Count - 1
            'Create the menuitem for the dir and change the tooltip
            FolderText = ""
            DirPath = Config.Folders.Item(i).ToString
            ' Scans backwards from the end, skipping one trailing slash, up to the last "\", "/"
            ' or ":" to get the last folder name. Example: "C:\Games\C64\" (length 13) starts at
            ' 12 and collects index 11, then 10, then 9, giving "C64". For "D:\" the scan stops at
            ' ":" and the name is empty.
            tIndex = DirPath.Length
            If DirPath.EndsWith("\") OrElse DirPath.EndsWith("/") Then tIndex -= 1
            Do While tIndex > 0
                tIndex -= 1
                Select Case DirPath.Chars(tIndex).ToString
                    Case "\", ":", "/"
                        Exit Do
                    Case Else
                        'Insert from left to right
                        FolderText = DirPath.Chars(tIndex).ToString & FolderText
                End Select
            Loop
            ' i + 1 is added as a number before it is concatenated, giving a 1-based label.
            ' Example: i = 2 gives "3: C64", a tab, then " - (C:\Games\C64\)".
            FolderText = i + 1 & ": " & FolderText & Chr(9) & " - (" & DirPath & ")"

            'Make the buttons in sidebar
            tSideButtonFolder = SideBar.Groups(GetViewText(View.Folder)).Buttons(i)
            ' The button key and the dropdown item name become the full path, which other code
            ' uses to find the folder.
            tSideButtonFolder.Key = DirPath
            tSideButtonFolder.Text = FolderText
            tSideButtonFolder.ToolTipText = FolderText

            'And the buttons at the toolstrip
            Dim tItem As ToolStripItem
            tItem = tbImportFile.DropDown.Items(i)
            tItem.Name = DirPath
            tItem.Text = FolderText
        Next
    End Sub

    ''' <summary>
    ''' Switches the application to the database at tNewDBPath. It validates the file with InitDB,
    ''' points FileManager and the three grids at it, rebuilds the lists, updates the database
    ''' history and sidebar, clears the temp folder and may offer compaction. Returns True only when
    ''' the switch completes; a missing file is instead removed from the history.
    ''' </summary>
    Private Function OpenDatabase(ByVal tNewDBPath As String) As Boolean

        Dim mfOk As Boolean
        Dim mfStartOld = mfStart
        Dim iOldDB As String = ""

        ' Programmstart muss bereits abgeschlossen sein
        If tNewDBPath.Length = 0 Or (Not mfStart And tNewDBPath = Config("DBPath").Value) Then Return False

        If FileExists(tNewDBPath) Then
            iOldDB = tNewDBPath 'Merker, ob alte DB gelöscht werden kann
            ' Ist neue Datenbank eine korrekte C64-Archiv-Datenbank?
            If Not InitDB(tNewDBPath, Me) Then Return False

            Cursor = Cursors.WaitCursor
            ' Datenbankverwaltung neu initialisieren
            mfStart = True
            ' The same SQLite-style "Data Source=path;" string is given to FileManager and later
            ' to all three grids.
            ConnectionPath = "Data Source=" & tNewDBPath & ";"
            FileManager.DBConnectString = ConnectionPath
            ' Temp files are cached by C64 file ID, which the next database uses again.
            FileManager.TempFileHasChanged()

            ' An empty connect string after the assignment is treated as failure: ConnectionPath,
            ' mfStart and the cursor are restored, and False is returned.
            If FileManager.DBConnectString = "" Then
                ConnectionPath = ""
                mfStart = mfStartOld
                Cursor = Cursors.Default
                Return False
            End If

            ' get largest dataset IDs of current database
            miStartNewMainFileID = FileManager.MaxMainFileID
            ' Both maximum IDs are read before the lists are rebuilt and are handed to the grids
            ' as StartNewFileID after BuildMainFileList.
            miStartNewC64FileID = FileManager.MaxC64FileID
            ' delete selection
            SelectedItem.Clear()
            ' delete preview
            ShowPreview()

            ' set init flag for array size adjustment
            Dim mfResize As Boolean = (Config("DBPath").Value = "" OrElse GetFileExtension(iOldDB).ToUpper() = "MDB")
            ' Im Titel die neue Datenbank anzeigen
            Config("DBPath").Value = tNewDBPath
            ShowDBName(tNewDBPath)

            'Captions in Listen anpassen und Suchergebnisse löschen
            SetNewFileState(False, False)
            ' SetNewFileState only ever enables these controls, so they are disabled here
            ' directly.
            chkNewFiles.Enabled = False
            mnuNewFiles.Enabled = False

            C64FileList.ConnectionPath = ConnectionPath
            lblC64List.Text = TranslateText("Datenbank öffnen")
            lblC64List.Refresh()

            MainFileList.ConnectionPath = ConnectionPath
            lblMainList.Text = lblC64List.Text
            lblMainList.Refresh()

            ChronicList.ConnectionPath = ConnectionPath

            'neues Suchergebnis aufbauen
            BuildMainFileList(7)  'Run all loaders


            ' resize arrays of list
            If mfResize Then
                ' mfResize was computed before DBPath was overwritten. It is True when no database
                ' was configured before, or when the opened file has the extension MDB.
                ResizeAllListFirstTime()
            End If
            MainFileList.StartNewFileID = miStartNewMainFileID
            C64FileList.StartNewFileID = miStartNewC64FileID

            'Datenbank in die Liste der letzten Dateien nehmen
            'nur wenn sie nicht schon drin ist
            If Not Config.Databases.ContainsValue(tNewDBPath) Then
                If iOldDB <> tNewDBPath AndAlso Config.Databases.ContainsValue(iOldDB) Then RemoveDBEntry(iOldDB) 'When old and new DB (mdb) are same Then dont remove

                'Make sidebar entry
                Config.Databases.Add(tNewDBPath, tNewDBPath)
                MakeDBEntry(tNewDBPath)
            End If
            SetSidebarDB(tNewDBPath)

            SetButtons()
            mfOk = True

            'Delete all files in temppath, when computer crashes
            If Config("TempPath").Value.EndsWith("Temp\") Then
                Try
                    For Each tFile As String In My.Computer.FileSystem.GetFiles(Config("TempPath").Value,
                                                                                FileIO.SearchOption.SearchTopLevelOnly, "*.*")
                        File.Delete(tFile)
                    Next
                Catch ex As Exception
                    MessageBox.Show("OpenDatabase - delete files in temp path: " & ex.Message, Text)
                End Try
            End If
            Cursor = Cursors.Default
            ' optional: ask for database reorganization
            If CInt(Config("DaysToRemember").Value) > 0 Then
                Dim tDate As String = Config("LastDBCompressed").Value
                If tDate = "" OrElse
                        DateDiff(DateInterval.Day, CDate(tDate), Date.Now) >= CInt(Config("DaysToRemember").Value) Then
                    If tDate = "" Then tDate = "?"
                    If MessageBox.Show(TranslateText("Letzte Aktion am: ") & tDate,
                                       TranslateText("Datenbank komprimieren") & "?", MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        ShowProcess(Actions.Action_CompactDB, "")
                    End If
                End If
            End If
            mfStart = mfStartOld
        Else
            Cursor = Cursors.Default
            MessageBox.Show(TranslateText("Datenbank nicht gefunden ") & tNewDBPath, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            ' A database in the history that no longer exists is dropped, and the sidebar mark
            ' goes back to the database still configured, if there is one.
            If Config.Databases.ContainsValue(tNewDBPath) Then
                RemoveDBEntry(tNewDBPath)
                If Config("DBPath").Value <> "" Then SetSidebarDB(Config("DBPath").Value)
            End If
            SetButtons()
        End If
        Return mfOk
    End Function

    ''' <summary>Save method to select a row with code.
    ''' Prevents reload of data</summary>
    Private Sub SelectRow(ByVal lst As SQLDataGrid, ByVal iRow As Integer)
        ' prevent reload by selecting the row and call GetList()
        If Not lst.Rows(iRow).Selected Then
            ' While mfNoRequery is set, any GetListItem call reached by changing Selected returns
            ' at its first check. The explicit call after it then loads the row exactly once, even
            ' if the row was already selected.
            mfNoRequery = True
            lst.Rows(iRow).Selected = True
            mfNoRequery = False
        End If
        GetListItem(lst, iRow)
    End Sub

    ' A new database is selected. Show the filename dialog, check file extension,
    ' read files of the selected database and display its contents
    Private Sub SelectNewDB()
        Dim tPath As String
        Dim NewDB As String

        ' The dialog starts in the folder of the current database, or in the import folder when
        ' none is configured.
        If Config("DBPath").Value = "" Then
            tPath = Config("ImportFolder").Value
        Else
            tPath = Config("DBPath").Value
        End If
        NewDB = OpenFile("Datenbank öffnen", "C64-Archiv-" & TranslateText("Datenbank") & " 4.x (*.db)|*.db|" &
                         "C64-Archiv-" & TranslateText("Datenbank") & " 2.x,3.x (*.mdb)|*.mdb", ExtractDir(tPath))

        ' An empty name is rejected by OpenDatabase's first check, and the result is not used
        ' here.
        OpenDatabase(NewDB)
    End Sub

    ''' <summary>Fügt einen Eintrag Key in den Views(View.Database) der Sidebar ein. Wird bei OpenDateAbse benötigt</summary>
    ''' <param name="Item">Add a database entry to sidebar. Database must be migrated before</param>
    Private Sub MakeDBEntry(ByVal Item As String)
        Dim tKey As String
        Dim tFound As Boolean
        Dim tButton As SideButton
        Dim tNewButton As SideButton
        Dim tSideButtons As SideButtonCollection
        Dim mViewText As String

        ' Searches the Database group's buttons by key, which is the full path, so each database
        ' gets at most one button from here.
        mViewText = GetViewText(View.Database)

        'Search for the entry (button)
        For Each tButton In SideBar.Groups(mViewText).Buttons
            tKey = tButton.Key
            If tKey = Item Then
                tFound = True
                Exit For
            End If
        Next

        'The entry was not found (no button), so add one
        If Not tFound Then
            'Make new db entry in sidebar
            tNewButton = New SideButton
            tNewButton.Key = Item
            ' The button shows a name derived from the path and keeps the full path as its
            ' tooltip.
            tNewButton.Text = GetOnlyFileName(GetFileName(Item))
            tNewButton.ToolTipText = Item
            tSideButtons = SideBar.Groups(mViewText).Buttons
            tSideButtons.Add(tNewButton)
            SideBar.Refresh()
        End If
    End Sub

    'Make filter button: Add the filter as button with its text as tooltip
    Private Sub MakeFilterButton(ByRef FilterItem As clsFilter)
        'Make new button and load tooltip

        With SideBar.Groups(GetViewText(View.Filter)).Buttons
            ' The filter ID as text is the button key, and the same key is used to look the button
            ' up again to set its tooltip.
            .Add(FilterItem.ID.ToString, FilterItem.Name, Nothing)
            .Item(FilterItem.ID.ToString).ToolTipText = MakeFilterText(FilterItem)
        End With
    End Sub

    ''' <summary>
    ''' Builds readable text for the filter's lines in Items.Keys order. Each line gives an optional
    ''' join word, then the translated field label, the comparison and the value, each preceded by a
    ''' space. Join "and" becomes "und", and any other non-empty join becomes "oder". Example: two
    ''' lines, the second with Join "or", give " &lt;label1&gt; = 1984 oder &lt;label2&gt; = 1985".
    ''' </summary>
    Private Function MakeFilterText(ByRef FilterItem As clsFilter) As String
        Dim sbFilterText As New StringBuilder
        'Show it  in this sequence
        With FilterItem
            For Each FilterIndex As Integer In .Items.Keys
                Dim FilterLine As clsFilterItem = .Items.Item(FilterIndex)
                If FilterLine.Join <> "" Then
                    If FilterLine.Join = "and" Then
                        sbFilterText.Append(" " & TranslateText("und"))
                    Else
                        sbFilterText.Append(" " & TranslateText("oder"))
                    End If
                End If
                ' The label is found by the field's position in FilterFieldsDBFields and read from
                ' FilterFieldsText at that position, so the two arrays must stay parallel. A field
                ' missing from the first array gives index -1, which is out of range.
                sbFilterText.Append(" " & TranslateText(FilterFieldsText(Array.IndexOf(FilterFieldsDBFields, FilterLine.Field))))
                sbFilterText.Append(" " & FilterLine.Compare)
                sbFilterText.Append(" " & FilterLine.Value)
                FilterLine = Nothing
            Next
        End With
        Return sbFilterText.ToString
    End Function

    ''' <summary>Marks the given database as the active one in the sidebar</summary>
    ''' <param name="Key">Path of the database</param>
    Private Sub SetSidebarDB(ByVal Key As String)
        Dim tDBPath As String

        ' Looks up a button by path for every database in the history, so each path in
        ' Config.Databases must have a sidebar button. Only the button matching Key gets the icon,
        ' is checked and is scrolled into view.
        For Each tDBPath In Config.Databases.Values
            With SideBar.Groups(GetViewText(View.Database)).Buttons(tDBPath)
                If tDBPath = Key Then
                    .Image = My.Resources.Database
                    .Checked = True
                    .EnsureVisible()
                Else
                    .Image = Nothing
                    .Checked = False
                End If
            End With
        Next
    End Sub

    ''' <summary>Sets the column types, sort order and saved layout of a list</summary>
    Private Sub SetListColumns(ByRef ActList As SQLDataGrid, ByRef Fields As Dictionary(Of String, SQLDataGrid.SqlField))
        ' The grid is identified by its Name: MainFileList, C64FileList, and any other name is
        ' treated as the chronic list. Each list uses its own saved layout and sort key.
        Dim ConfigFields As Dictionary(Of String, SQLDataGrid.SqlField)
        Dim Field As KeyValuePair(Of String, SQLDataGrid.SqlField)
        Dim SortKey As String

        With Fields
            If ActList.Name = "MainFileList" Then
                ConfigFields = Config.MainList
                SortKey = "MainListSort"
                .Item("F.iFavorite").FetchContent = True
                .Item("F.iFavorite").ColumnTyp = SQLDataGrid.ColumnTypes.CheckBox
            ElseIf ActList.Name = "C64FileList" Then
                ConfigFields = Config.C64FileList
                SortKey = "C64FileListSort"
                .Item("tProgram").ColumnTyp = SQLDataGrid.ColumnTypes.ImageAndText
                .Item("tProgram").DefaultFont = GetC64Font()
                .Item("tProgram").FetchContent = True
                .Item("tProgram").ImageField = ICON_C64.ToString
                .Item("iSize").FetchContent = True
                .Item("iSize").Align = DataGridViewContentAlignment.MiddleRight
                .Item("tImage").DefaultFont = GetC64Font()
                .Item("tExtension").DefaultFont = GetC64Font()
                .Item("C.iFavorite").FetchContent = True
                .Item("C.iFavorite").ColumnTyp = SQLDataGrid.ColumnTypes.CheckBox
            Else
                ConfigFields = Config.ChronicList
                SortKey = "ChronicListSort"
                .Item("tProgram").DefaultFont = GetC64Font()
                .Item("tProgram").FetchContent = True
                .Item("tsStarted").ColumnTyp = SQLDataGrid.ColumnTypes.ImageAndText
                .Item("tsStarted").ImageField = ICON_Time.ToString
                .Item("tProg").FetchContent = True
            End If
            ' These settings apply to all three lists, so every Fields dictionary must contain
            ' tFilename and tPath.
            .Item("tFilename").ColumnTyp = SQLDataGrid.ColumnTypes.ImageAndText
            .Item("tFilename").ImageField = "iFiletype"
            .Item("tPath").ColumnTyp = SQLDataGrid.ColumnTypes.Link
        End With

        'Restore the sort column and order
        If Fields.ContainsKey(Config(SortKey).Value) Then
            ActList.SortColumn = Config(SortKey).Value
            If Config(SortKey & "Order").Value = "0" Then
                ActList.SortOrder = SortOrder.Ascending
            Else
                ActList.SortOrder = SortOrder.Descending
            End If
        End If

        'Restore order, width and visibility of the columns
        For Each Field In Fields
            ' Saved order, width and visibility are copied onto the existing field objects. Fields
            ' without a saved entry keep their defaults.
            If ConfigFields.ContainsKey(Field.Key) Then
                With ConfigFields(Field.Key)
                    Field.Value.Order = .Order
                    Field.Value.Width = .Width
                    Field.Value.Hidden = .Hidden
                End With
            End If
        Next
    End Sub

    ''' <summary>Shows or hides the new files and optionally requeries the lists</summary>
    Private Sub SetNewFileState(ByVal ShowNewFiles As Boolean, ByVal RequeryLists As Boolean)
        ' The Static flag makes a nested call do nothing, for example if setting Checked below
        ' leads back into this method. The controls are only enabled here, never disabled.
        Static mfBusy As Boolean

        If Not mfBusy Then
            mfBusy = True
            mnuNewFiles.Checked = ShowNewFiles
            chkNewFiles.Checked = ShowNewFiles
            If ShowNewFiles Then
                mnuNewFiles.Enabled = True
                chkNewFiles.Enabled = True
            End If
            If RequeryLists Then StartSearch()
            mfBusy = False
        End If
    End Sub

    ''' <summary>Change the current Listview and database view to the given subview</summary>
    ''' <param name="Key">String: Key of the Collection View.Views</param>
    Private Sub SetView(ByVal Key As String)
        ' Applies the configuration for a single view key. Key must match a View member name
        ' exactly, or Enum.Parse throws. The main list and the chronic list exclude each other:
        ' switching one on sets the other's "Active_" config to "0" and calls SetView for it
        ' recursively. Because mfStart is saved and restored in every call, nested calls leave it
        ' as they found it.
        Dim mfStartOld As Boolean = mfStart
        Dim iKey As String = ""
        Dim iC64listKey As String
        Dim iMainListKey As String
        Dim iChronicListKey As String

        iC64listKey = GetViewText(View.C64list)
        iChronicListKey = GetViewText(View.Chronic)
        iMainListKey = GetViewText(View.Mainlist)

        mfStart = True

        Select Case CType(System.Enum.Parse(View.Sidebar.GetType, Key), View)
            Case View.Toolbar
                tlbMain.Visible = CBool(Config(Key).Value)
            Case View.Sidebar
                splitSidebar.Panel1Collapsed = Not CBool(Config(Key).Value)
            Case View.Mainlist, View.C64list
                'Mainlist and c64list
                Dim tListview As String
                Dim tOtherlistview As String
                Dim lstVisible As Boolean = False

                ' For the main list the partner is the C64 list. For the C64 list the partner is
                ' the main list when it is active, otherwise the chronic list.
                If Key = iMainListKey Then
                    tListview = Key
                    tOtherlistview = iC64listKey
                    mnuMainList.Checked = IsViewActive(Key)
                    If mnuMainList.Checked AndAlso Not MainFileList.Visible Then
                        'Chronic hide to boost performance
                        Config("Active_" & iChronicListKey).Value = "0"

                        SetView(iChronicListKey)

                        Cursor = Cursors.WaitCursor
                        'neues Suchergebnis aufbauen
                        If Not MainFileList.QueryInitialized Then
                            ' The query is built only the first time. After that, only the
                            ' captions are refreshed.
                            BuildMainFileList(1)
                        Else
                            ShowListCaptions()
                        End If
                        MainFileList.Visible = True
                        Cursor = Cursors.Default
                    ElseIf Not mnuMainList.Checked AndAlso IsViewActive(iChronicListKey) Then
                        ' Switching the main list off while the chronic list is on keeps the upper
                        ' pane open for the chronic list.
                        lstVisible = True
                    End If
                Else
                    tListview = Key
                    If IsViewActive(iMainListKey) Then
                        tOtherlistview = iMainListKey
                    Else
                        tOtherlistview = iChronicListKey
                    End If
                    mnuC64FileList.Checked = IsViewActive(Key)
                End If
                If Not lstVisible Then
                    ' The pane is toggled when this list is switched off, or when its partner is
                    ' visible.
                    If Not IsViewActive(tListview) OrElse IsViewActive(tOtherlistview) Then
                        Cursor = Cursors.WaitCursor
                        'display selectedindex
                        If Key = iMainListKey Then
                            splitMainLists.Panel1Collapsed = Not IsViewActive(tListview)
                        Else
                            splitMainLists.Panel2Collapsed = Not IsViewActive(tListview)
                        End If
                        Cursor = Cursors.Default
                    End If
                End If
                iKey = Key
            Case View.Chronic
                'chronic
                mnuChronic.Checked = IsViewActive(Key)
                ChronicList.Visible = mnuChronic.Checked
                If mnuChronic.Checked Then
                    If IsViewActive(iMainListKey) Then
                        Config("Active_" & iMainListKey).Value = "0"

                        SetView(iMainListKey)
                    End If
                    MainFileList.Visible = False
                    'neues Suchergebnis aufbauen
                    If Not ChronicList.QueryInitialized Then
                        BuildMainFileList(4)
                    Else
                        ShowListCaptions()
                    End If
                End If
                ' Pane 1 collapses or opens for the chronic list only while the main list is off,
                ' and only if chronic is being hidden or the C64 list is shown.
                If Not IsViewActive(iMainListKey) AndAlso (Not mnuChronic.Checked OrElse IsViewActive(iC64listKey)) Then
                    Cursor = Cursors.WaitCursor
                    splitMainLists.Panel1Collapsed = Not mnuChronic.Checked
                    Cursor = Cursors.Default
                End If
                iKey = Key
            Case View.Preview, View.Emulators
                iKey = Key
                If Key = GetViewText(View.Preview) Then
                    mnuPreview.Checked = IsViewActive(iKey)
                    If mnuPreview.Checked Then ShowPreview()
                Else
                    mnuEmulatoren.Checked = IsViewActive(iKey)
                End If
                ' The right-hand area collapses only when both Preview and Emulators are off.
                splitFilesPreview.Panel2Collapsed = Not mnuPreview.Checked AndAlso Not mnuEmulatoren.Checked
                splitPreview.Panel1Collapsed = Not IsViewActive(View.Preview)
                splitPreview.Panel2Collapsed = Not IsViewActive(View.Emulators)
            Case View.Category
                'kategorie
                iKey = Key
            Case View.Filter
                'filter
                Dim FilterName As String = GetViewText(View.Filter)
                SideBar.Groups(FilterName).Visible = CBool(Config(FilterName).Value)
            Case View.Folder
                SideBar.Groups(GetViewText(View.Folder)).Visible = CBool(Config(GetViewText(View.Folder)).Value)
            Case View.Database
                SideBar.Groups(GetViewText(View.Database)).Visible = CBool(Config(GetViewText(View.Database)).Value)
        End Select
        ' Only the list, chronic, preview, emulator and category views set iKey and update their
        ' button in the Views group. Toolbar, Sidebar, Filter, Folder and Database are switched
        ' directly above.
        If iKey <> "" Then
            With SideBar.Groups(GetViewText(View.Views)).Buttons.Item(Key)
                .Visible = CBool(Config(iKey).Value)
                .Checked = IsViewActive(iKey)
            End With
        End If

        mfStart = mfStartOld
    End Sub

End Class
