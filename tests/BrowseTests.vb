Imports System.Reflection

''' <summary>
''' Browsing a database with imported files: the where-clauses that the search fields,
''' the file-type combo, the favourites box, the new-files view and the filters build, what the
''' lists then hold, the views and columns, and the preview.
''' </summary>
Public Class BrowseTests

    ''' <summary>
    ''' Built once by the type initializer, so every test in the class shares this folder and its
    ''' open database, and a change one test makes (the favourite flag, the imported new.txt) stays
    ''' for the tests that run after it.
    ''' </summary>
    Private Shared ReadOnly Folder As String = MakeArchive()

    ''' <summary>
    ''' Each test starts from the full lists, as Löschen leaves them.
    ''' </summary>
    Public Sub New()
        SyncLock Messages
            Messages.Clear()
        End SyncLock
        ' Waiting first lets a query from the previous test finish, because a list skips a new
        ' query while it still loads and the reset below would otherwise be lost.
        Idle()
        ' Stop search clears every search box and condition, so each test starts from the
        ' unfiltered lists.
        UI(Sub() CallPrivate(Main, "cmdStopSearch_Click", Main.cmdStopSearch, EventArgs.Empty))
        Idle()
    End Sub

    ''' <summary>
    ''' Two D64 images, a PRG, a text, a picture and a zip holding a picture, imported into a new
    ''' database by the program's importer; the main window then opens it.
    ''' </summary>
    Private Shared Function MakeArchive() As String
        Dim Dir As String = NewFolder("browse")
        File.WriteAllBytes(Dir & "games.d64", D64("GAMES DISK", "GIANA SISTERS", "BOULDER DASH"))
        File.WriteAllBytes(Dir & "demos.d64", D64("DEMOS", "EDGE OF DISGRACE", "GIANA INTRO"))
        File.WriteAllBytes(Dir & "elite.prg", {1, 8, 0, 0})
        File.WriteAllText(Dir & "readme.txt", "Line one" & vbLf & "Line two")
        Using Picture As New Bitmap(32, 20)
            Picture.Save(Dir & "picture.png", Imaging.ImageFormat.Png)
            Directory.CreateDirectory(Dir & "zip")
            Picture.Save(Dir & "zip/Shot.PNG", Imaging.ImageFormat.Png)
        End Using
        ' WaitForExit makes sure the zip is complete before the folder is listed, and before its
        ' source folder is deleted on the next line; Preview later expects the member in the main
        ' list under the name Shot.PNG.
        Process.Start("/usr/bin/7z", "a -tzip """ & Dir & "pics.zip"" """ & Dir & "zip/Shot.PNG""").WaitForExit()
        Directory.Delete(Dir & "zip", True)
        ' Ordering by path makes the import order, and so the IDs, the same on every run:
        ' demos.d64, elite.prg, games.d64, picture.png, pics.zip, readme.txt.
        ' NewFilesViewShowsOnlyTheImport relies on these IDs when it expects F.ID>6.
        Dim Files As FileSearchInfo() = Directory.GetFiles(Dir).OrderBy(Function(f) f).Select(AddressOf SearchInfo).ToArray
        Dim DBPath As String = CreateNewDB(Dir & "Browse.db", NewDBMode.NewDB_All, False)
        UI(Sub()
               Dim Importer As New clsImport
               Importer.DBConnectString = "Data Source=" & DBPath & ";"
               ' Inline: a Shared member of this class would wait for its type initializer, which
               ' waits for this call.
               For Each Info As FileSearchInfo In Files
                   ' Each import is followed by CloseTransaction before the next file is imported.
                   Importer.ImportOneFile(Info, ImportMods.AddAllFileTypes)
                   Importer.CloseTransaction()
               Next
               ' The database is opened only after all six files are in, so the first lists the
               ' tests see already hold them.
               CallPrivate(Main, "OpenDatabase", DBPath)
           End Sub)
        Return Dir
    End Function

    Private Shared Function SearchInfo(ByVal FilePath As String) As FileSearchInfo
        ' Length and last write time are read from disk, as a search of the folder would give
        ' them.
        Return New FileSearchInfo(FilePath, Path.GetFileName(FilePath), "") With {.FileLen = New FileInfo(FilePath).Length, .FileChanged = File.GetLastWriteTime(FilePath)}
    End Function

    ''' <summary>
    ''' A 35-track D64 whose directory lists the programs; every track but 18 has 10 blocks free.
    ''' </summary>
    Private Shared Function D64(ByVal DiskName As String, ParamArray Programs() As String) As Byte()
        ' 174848 bytes is 683 sectors of 256 bytes: tracks 1–17 have 21 sectors, 18–24 have 19,
        ' 25–30 have 18 and 31–35 have 17, which is the size of a 35-track D64 without error
        ' bytes.
        Dim Image(174847) As Byte
        ' &H16500 is sector 357 × 256: 17 tracks × 21 sectors come before track 18, so this is
        ' track 18 sector 0. The directory follows in track 18 sector 1, 256 bytes later.
        Dim Bam As Integer = &H16500, Dir As Integer = &H16600
        ' The first two BAM bytes link to track 18 sector 1, where the directory starts.
        Image(Bam) = 18 : Image(Bam + 1) = 1 : Image(Bam + 2) = &H41
        For Track As Integer = 1 To 35
            ' Each track's BAM entry is 4 bytes, and its first byte is the free-block count.
            ' Tracks 1–17 and 19–35 give 34 × 10 = 340, the "340 BLOCKS FREE" that
            ' PreviewShowsDirectoryTextAndPictures expects.
            If Track <> 18 Then Image(Bam + 4 * Track) = 10
        Next
        ' The disk-name field is padded with &HA0 first, and the name is then written over its
        ' start.
        For i As Integer = 144 To 170 : Image(Bam + i) = &HA0 : Next
        Text.Encoding.ASCII.GetBytes(DiskName).CopyTo(Image, Bam + 144)
        ' A link with track 0 marks this as the last directory sector.
        Image(Dir + 1) = &HFF
        For n As Integer = 0 To Programs.Length - 1
            ' Directory entries are 32 bytes, so program n starts at Dir + 32 × n, and the
            ' sector's link bytes overlap the first entry's unused two bytes.
            Dim Entry As Integer = Dir + 32 * n
            ' &H82 is a closed PRG file; the program starts at track 1, sector n.
            Image(Entry + 2) = &H82 : Image(Entry + 3) = 1 : Image(Entry + 4) = CByte(n)
            For i As Integer = 5 To 20 : Image(Entry + i) = &HA0 : Next
            Text.Encoding.ASCII.GetBytes(Programs(n)).CopyTo(Image, Entry + 5)
            ' The low size byte is n + 1 blocks: the first program is 1 block and the second 2.
            ' ViewsAndColumns expects "1 Block" when the lists are sorted by size.
            Image(Entry + 30) = CByte(n + 1)
        Next
        Return Image
    End Function

    Private Shared ReadOnly Property MainList As SQLDataGrid
        Get
            ' The list is reached through its property getter by reflection.
            Return CType(CallPrivate(Main, "get_MainFileList"), SQLDataGrid)
        End Get
    End Property

    Private Shared ReadOnly Property C64List As SQLDataGrid
        Get
            Return CType(CallPrivate(Main, "get_C64FileList"), SQLDataGrid)
        End Get
    End Property

    ''' <summary>
    ''' Waits until both lists have loaded: a list skips a new query while it still loads.
    ''' </summary>
    Private Shared Sub Idle()
        ' BackgroundWorker state is read on the program's thread, and WaitFor polls until neither
        ' list is busy.
        WaitFor(Function() UI(Function() {MainList, C64List}.All(Function(g) Not CType(CallPrivate(g, "get_BGW"), ComponentModel.BackgroundWorker).IsBusy)))
    End Sub

    ''' <summary>
    ''' The conditions the lists were last built with, the where of the main list and the counts.
    ''' </summary>
    Private Shared Function Lists() As String
        Idle()
        ' The three parts are joined with " | ", for example "tProgram like 'giana%' |  where
        ' tProgram like 'giana%' | 2/2", followed by the main-list count and the C64-list count.
        Return UI(Function() Main.GetType.GetField("mtLastWhere", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main).ToString & " | " &
                      CStr(GetType(SQLDataGrid).GetField("mActWhere", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(MainList)) & " | " & MainList.DataCount & "/" & C64List.DataCount)
    End Function

    ''' <summary>
    ''' Runs Action on the program's thread once the lists are idle, then gives Lists.
    ''' </summary>
    Private Shared Function Run(ByVal Action As Action) As String
        Idle()
        UI(Action)
        ' Lists waits for Idle again, so the query that Action started has finished before the
        ' counts are read.
        Return Lists()
    End Function

    Private Shared Function Search(ByVal Box As ComboBox, ByVal Text As String) As String
        Return Run(Sub()
                       Box.Text = Text
                       ' StartSearch builds its conditions from the text in the boxes.
                       CallPrivate(Main, "StartSearch")
                   End Sub)
    End Function

    <Fact> Public Sub SearchFieldsFilterTheLists()
        ' The default match is a prefix, so "giana" finds GIANA SISTERS and GIANA INTRO, one on
        ' each disk: 2 main files and 2 programs.
        Assert.Equal("tProgram like 'giana%' |  where tProgram like 'giana%' | 2/2", Search(Main.cboC64, "giana"))
        Assert.Contains("""giana""", UI(Function() Main.lblC64List.Text))
        ' The ">" button turns to "()": contains.
        UI(Sub() Main.btnC64.PerformClick())
        ' In contains mode "intro" finds only GIANA INTRO on demos.d64: 1/1.
        Assert.Equal("tProgram Like  '%intro%' |  where tProgram Like  '%intro%' | 1/1", Search(Main.cboC64, "intro"))
        ' Both terms are kept in the box's list, in the order they were searched.
        Assert.Equal({"giana", "intro"}, UI(Function() Main.cboC64.Items.Cast(Of String).ToArray))
        ' A second click returns the button to prefix mode, and the empty search then drops the
        ' C64 condition before the file boxes are tried.
        UI(Sub() Main.btnC64.PerformClick())
        Search(Main.cboC64, "")
        ' Only games.d64 matches, with its two programs.
        Assert.Equal("tFilename like 'games%' |  where tFilename like 'games%' | 1/2", Search(Main.cboMainFile, "games"))
        ' Conditions from two boxes are joined with "and".
        Assert.Equal("tFilename like 'games%' and tImage like 'gam%' |  where tFilename like 'games%' and tImage like 'gam%' | 1/2", Search(Main.cboImage, "gam"))
        ' After stop search both where parts are empty, so only the counts are left.
        Assert.Matches("^ \|  \| \d+/\d+$", Run(Sub() Main.cmdStopSearch.PerformClick()))
        ' Of the names in the folder only demos.d64 begins with "d", so one main file and its two
        ' programs match.
        Assert.Equal("tPath like '" & Folder & "d%' |  where tPath like '" & Folder & "d%' | 1/2", Search(Main.cboPath, Folder & "d"))
        Assert.Empty(Messages)
    End Sub

    <Fact> Public Sub FileTypeComboLimitsTheLists()
        ' Item 0 is unchecked and D64 and PRG are checked, which gives iFiletype 1 and 4. That
        ' leaves the two disks and elite.prg (3), with their 2 + 2 + 1 = 5 programs.
        Assert.Equal("iFiletype in (1,4) |  where iFiletype in (1,4) | 3/5", Run(Sub()
                                                                                    With Main.cboFileTypes
                                                                                        .SetItemChecked(0, False)
                                                                                        .SetItemChecked(.Items.IndexOf("D64"), True)
                                                                                        .SetItemChecked(.Items.IndexOf("PRG"), True)
                                                                                        .RefreshCaption()
                                                                                    End With
                                                                                    CallPrivate(Main, "StartSearch")
                                                                                End Sub))
        ' Checking item 0 again removes the file-type condition entirely.
        Assert.Matches("^ \|  \| \d+/\d+$", Run(Sub()
                                           Main.cboFileTypes.SetItemChecked(0, True)
                                           Main.cboFileTypes.RefreshCaption()
                                           CallPrivate(Main, "StartSearch")
                                       End Sub))
    End Sub

    <Fact> Public Sub FavouriteIsStoredAndLimitsTheLists()
        Run(Sub()
                With MainList
                    ' The row is found by file name, because the list's order is not fixed.
                    Dim Row As Integer = Enumerable.Range(0, .RowCount).First(Function(r) CStr(.Item("tFilename", r).Value) = "elite.prg")
                    .CurrentCell = .Item("F.iFavorite", Row)
                    ' The edited value is set directly, and the handler the click would raise is
                    ' then called with that cell.
                    CType(.CurrentCell, IDataGridViewEditingCell).EditingCellFormattedValue = True
                    CallPrivate(Main, "MainFileList_CellContentClick", MainList, New DataGridViewCellEventArgs(.CurrentCell.ColumnIndex, Row))
                End With
            End Sub)
        ' Only elite.prg was marked, so the main list holds 1 file. The condition is "=-1", the
        ' Boolean True as the database stores it, and the C64 list shows 0.
        Assert.Equal(" |  where F.iFavorite=-1 | 1/0", Run(Sub() Main.lblFavorites.Checked = True))
        ' Unchecked again so later tests see the full lists, though the stored flag stays set.
        UI(Sub() Main.lblFavorites.Checked = False)
    End Sub

    <Fact> Public Sub NewFilesViewShowsOnlyTheImport()
        Dim FilePath As String = Folder & "new.txt"
        File.WriteAllText(FilePath, "new")
        Dim Info As FileSearchInfo = SearchInfo(FilePath)
        ' The file goes in through the main window's own importer; SetNewFileState then switches
        ' to the view of new files, whose where is ID>6 because the archive already used IDs 1 to
        ' 6.
        Assert.Matches("^ \|  where F.ID>6 \| 1/1$", Run(Sub()
                                                      Main.FileManager.ImportOneFile(Info, ImportMods.AddAllFileTypes)
                                                      Main.FileManager.CloseTransaction()
                                                      CallPrivate(Main, "SetNewFileState", True, True)
                                                  End Sub))
        ' The list caption changes to the new-files view.
        Assert.StartsWith("Neue Dateien", UI(Function() Main.lblMainList.Text))
    End Sub

    <Fact> Public Sub FilterChosenEditedAndDeleted()
        ' Saved because the test edits and deletes filters in Config; the reference is restored at
        ' the end.
        Dim Saved As SortedList = Config.Filters
        ' "PRG + P00", a default filter joined with "or".
        Assert.Matches("^ \(  iFiletype =4 or iFiletype =5\) \|.* \| 1/1$", Run(Sub() CallPrivate(Main, "DoFilter", "3")))
        Dim Joins As String = UI(Function()
                                     Dim Editor As New frmFilter With {.ActFilter = CType(Config.Filters(3), clsFilter)}
                                     Editor.Show()
                                     ' Cell (1,1) is the join of the second condition as the grid
                                     ' shows it.
                                     Dim Shown As String = CStr(Editor.dvFilter(1, 1).Value)
                                     CallPrivate(Editor, "FilterPosChange")
                                     ' FilterPosChange and MakeChanges write the shown rows back
                                     ' into the filter before anything else changes.
                                     CallPrivate(Editor, "MakeChanges")
                                     ' The filter shown last is deleted.
                                     Editor.cboFilter.SelectedIndex = Editor.cboFilter.Items.Count - 1
                                     CallPrivate(Editor, "cmdDel_Click", Editor.cmdDel, EventArgs.Empty)
                                     CallPrivate(Editor, "MakeChanges")
                                     Editor.Close()
                                     Return Shown & " " & CType(Config.Filters(3), clsFilter).Items.Values.Last.Join
                                 End Function)
        ' The grid shows "oder" while the stored join is the SQL keyword "or".
        Assert.Equal("oder or", Joins)
        ' One filter fewer than before.
        Assert.Equal(3, Config.Filters.Count)
        Run(Sub() CallPrivate(Main, "DoFilter", "1"))
        ' Switching to filter 1 and back makes the lists rebuild from the edited filter 3, which
        ' still gives 1/1.
        Assert.EndsWith(" | 1/1", Run(Sub() CallPrivate(Main, "DoFilter", "3")))
        Config.Filters = Saved
        Assert.Empty(Messages)
    End Sub

    <Fact> Public Sub FilterConditionsEditedInTheGridAreSaved()
        Dim Saved As SortedList = Config.Filters
        Run(Sub() CallPrivate(Main, "DoFilter", "2"))
        ' BeginInvoke, because the editor is shown modally and a blocking UI call would not return
        ' until it closes.
        Main.BeginInvoke(Sub() CallPrivate(Main, "DoFilter", "EditFilter"))
        WaitFor(Function() OpenForm("frmFilter") IsNot Nothing)
        ' The form is fetched once it is open, so the grid can be driven on the program's thread.
        Dim Editor As frmFilter = DirectCast(OpenForm("frmFilter"), frmFilter)
        Dim Applicable As Boolean = UI(Function()
               With Editor.dvFilter
                   ' "Kassetten": PRG chosen in place of TAP, then another cell clicked.
                   .Focus()
                   .CurrentCell = .Item(4, 0)
                   DirectCast(.EditingControl, ComboBox).SelectedItem = "PRG"
                   ' Moving to another cell ends the edit; the Apply button should then be
                   ' enabled.
                   .CurrentCell = .Item(3, 0)
                   Return Editor.cmdApply.Enabled
               End With
           End Function)
        UI(Sub()
               With Editor.dvFilter
                   ' New rows for the C64 file name and for a size beyond the Integer range, whose
                   ' values are typed.
                   For Each Condition In {(Row:=1, Field:="C64-Datei", Value:="HERO"), (Row:=2, Field:="Größe", Value:="99999999999")}
                       ' A new row starts with its field combo in edit.
                       Editor.cmdNewPos.PerformClick()
                       DirectCast(.EditingControl, ComboBox).SelectedItem = TranslateText(Condition.Field)
                       ' The handler the combo would raise is called directly after the field is
                       ' set in code.
                       CallPrivate(Editor, "FieldComboChanged", .EditingControl, EventArgs.Empty)
                       .CurrentCell = .Item(4, Condition.Row)
                       .EditingControl.Focus()
                       ' SendKeys types into the focused editing control, so the value takes the
                       ' same path as user input.
                       SendKeys.SendWait(Condition.Value)
                       .CurrentCell = .Item(3, Condition.Row)
                   Next
               End With
               ' OK saves the filter and closes the editor, which the next wait depends on.
               Editor.cmdOK.PerformClick()
           End Sub)
        WaitFor(Function() OpenForm("frmFilter") Is Nothing)
        Assert.True(Applicable)
        ' The first condition has no join and each new row joins with "and". 99999999999 is above
        ' Integer's 2147483647, yet it must be kept as typed.
        Assert.Equal({":iFiletype:=:PRG", "and:tProgram:" & FilterCompare(0) & ":HERO", "and:iSize:" & FilterCompare(0) & ":99999999999"},
                     CType(Config.Filters(2), clsFilter).Items.Values.Select(Function(i) i.Join & ":" & i.Field & ":" & i.Compare & ":" & i.Value))
        Config.Filters = Saved
        ' NoFilter takes the filter off, so later tests see unfiltered lists.
        Run(Sub() CallPrivate(Main, "DoFilter", "NoFilter"))
    End Sub

    <Fact> Public Sub ViewsAndColumns()
        Run(Sub()
                ' The first click splits the lists vertically and the second restores the layout.
                Main.mnuSplitLists.PerformClick()
                Assert.Equal(Orientation.Vertical, Main.splitMainLists.Orientation)
                Main.mnuSplitLists.PerformClick()
                Using Dialog As New frmSelectColumns
                    ' The dialog works on the grid it is given, and its OK applies the unchecked
                    ' column as hidden.
                    Dialog.dgv = C64List
                    Dialog.chkListBox.SetItemChecked(Dialog.chkListBox.Items.IndexOf(C64List.Columns("tMemo").HeaderText), False)
                    CallPrivate(Dialog, "cmdOK_Click", Dialog.cmdOK, EventArgs.Empty)
                End Using
                Assert.False(C64List.Columns("tMemo").Visible)
                ' The column is shown again and the sort is set, so the next check reads the
                ' smallest program.
                C64List.Columns("tMemo").Visible = True
                C64List.SortColumn = "iSize"
            End Sub)
        ' A disk's first program has 1 block, the smallest size in the archive.
        Assert.Equal("1 Block", UI(Function() C64List.Item("iSize", 0).Value))
        Run(Sub() C64List.SortColumn = "tProgram")
        ' All eight programs found by their path, then sorted anew: the count kept for the search
        ' is no table to sort from.
        Search(Main.cboPath, Folder)
        ' The search and its counts survive the new sort: 6 main files and 8 programs.
        Assert.EndsWith(" | 6/8", Run(Sub() C64List.SortColumn = "iSize"))
        Run(Sub() C64List.SortColumn = "tProgram")
        Assert.Empty(Messages)
    End Sub

    ''' <summary>
    ''' Selects the main file by name and gives the preview's lines.
    ''' </summary>
    Private Shared Function Preview(ByVal FileName As String) As String
        Idle()
        Return UI(Function()
                      With MainList
                          ' GetListItem on the row fills the preview the way selecting it would.
                          CallPrivate(Main, "GetListItem", MainList, Enumerable.Range(0, .RowCount).First(Function(r) CStr(.Item("tFilename", r).Value) = FileName))
                      End With
                      ' The first three sub-items of each line are joined by spaces, and the lines
                      ' are joined by "|".
                      Return String.Join("|", Main.lvPreview.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(3).Select(Function(s) s.Text)).Trim))
                  End Function)
    End Function

    <Fact> Public Sub PreviewShowsDirectoryTextAndPictures()
        ' Header, one line per directory entry, and the free count, 34 tracks × 10 = 340.
        Assert.Equal("0  ""GAMES DISK""|4 1 ""GIANA SISTERS""|5 2 ""BOULDER DASH""|0 340 BLOCKS FREE.", Preview("games.d64"))
        UI(Sub() CallPrivate(Main, "btToggleFont_Click", Main.btToggleFont, EventArgs.Empty))
        ' After one toggle FontMode is 1; the second toggle sets it back for the other tests.
        Assert.Equal("1", Config("FontMode").Value)
        UI(Sub() CallPrivate(Main, "btToggleFont_Click", Main.btToggleFont, EventArgs.Empty))
        Assert.Equal("Line one|Line two", Preview("readme.txt"))
        Preview("picture.png")
        ' The picture keeps the 32-pixel width it was created with.
        Assert.Equal(32, UI(Function() Main.picPreview.Image.Width))
        Preview("Shot.PNG")
        ' The picture inside the zip is shown just as the loose one is.
        Assert.Equal(32, UI(Function() Main.picPreview.Image.Width))
        Assert.Empty(Messages)
    End Sub

End Class
