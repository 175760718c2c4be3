' Part of the main form that turns the sidebar search boxes, file-type checklist and the selected
' saved filter into SQL WHERE text, and loads the main, history and C64 lists from it. It also
' re-applies translated captions after a language change, sizes the preview list to the configured
' font, and keeps the "new files" ID markers no higher than the highest stored IDs. The WHERE text
' is built in the form field mtLastWhere and then copied into a local builder that both grids
' share. mfNoRequery is raised while the grids are initialised. CreateTempFile copies a disk image
' and swaps two of its 32-byte directory entries in the copy.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Data.SQLite
Imports C64Archiv.CheckComboBox.CheckedComboBox

Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' sLists is a set of Section bit flags, so one call can rebuild several lists. The text of
    ''' mtLastWhere is kept after the call, while extra main-list conditions go only into the local
    ''' tSQL.
    ''' </summary>
    Private Sub BuildMainFileList(ByVal sLists As Integer)
        Dim mfC64Query As Boolean = False
        Dim sC64Joins As String = ""
        Dim tSQL As New StringBuilder
        Dim tSearchlike As String

        If ConnectionPath = "" Then Exit Sub
        ' The stopwatch restarts here, so its reading covers the whole build of the query and
        ' grids.
        ListTimer.Reset()
        ListTimer.Start()
        mtLastWhere.Clear()

        If cboMainFile.Text <> "" Then AddWhere(mtLastWhere, CheckSearchField("tFilename", cboMainFile.Text, "MainFileSearch"), "and")
        If cboPath.Text <> "" Then AddWhere(mtLastWhere, CheckSearchField("tPath", cboPath.Text, "PathSearch"), "and")
        If cboImage.Text <> "" Then AddWhere(mtLastWhere, CheckSearchField("tImage", cboImage.Text, "ImageSearch"), "and")
        With cboFileTypes
            ' When every item is checked, including the "Alle" entry at index 0, no type condition
            ' is added.
            If .CheckedItems.Count <> FileTypes.Types.Count + 1 Then
                Dim tExt As String
                Dim tCompTypes As String = ""
                Dim tArchives As String = ""
                For i As Integer = 0 To .CheckedItems.Count - 1
                    tExt = .GetItemText(.CheckedItems(i))
                    ' Archive extensions are matched against the archive-type column and all
                    ' others against the file-type column, so the two id lists are collected
                    ' apart.
                    If ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO".Contains(tExt) Then
                        If tArchives <> "" Then tArchives &= ","
                        tArchives &= FileTypes.GetFileTypeByExtension(tExt)
                    Else
                        If tCompTypes <> "" Then tCompTypes &= ","
                        tCompTypes &= FileTypes.GetFileTypeByExtension(tExt)
                    End If
                Next
                ' When both lists are present, the opening bracket goes on the archive half and
                ' the closing bracket on the file-type half, joined by "or". For example, checking
                ' .ZIP and another type gives "(iArchivtype in (a) or iFiletype in (b))", ANDed
                ' onto the earlier conditions.
                If tArchives <> "" Then
                    Dim tBracket As String = ""
                    If tCompTypes <> "" Then tBracket = "("
                    AddWhere(mtLastWhere, tBracket & "iArchivtype in (" & tArchives & ")", "and")
                End If
                If tCompTypes <> "" Then
                    Dim tBracket As String = ""
                    Dim tNext As String = "and"
                    If tArchives <> "" Then
                        tBracket = ")"
                        tNext = "or"
                    End If
                    AddWhere(mtLastWhere, "iFiletype in (" & tCompTypes & ")" & tBracket, tNext)
                End If
            End If
        End With

        ' A saved filter is looked up by the numeric key of the selected combo item, and
        ' "NoFilter" skips this block.
        If Not IsNothing(cboFilter.SelectedItem) AndAlso DirectCast(cboFilter.SelectedItem, ImageComboItem).Key <> "NoFilter" Then
            Dim Filter As clsFilter = Config.Filters.Item(CInt(DirectCast(cboFilter.SelectedItem, ImageComboItem).Key))
            Dim tDistValue As String
            Dim BracketOpen As Boolean = False
            ' The dictionary keys are copied into an array so items can be reached by position,
            ' including a look-ahead at the next item's join.
            Dim Keys(0 To Filter.Items.Keys.Count - 1) As Integer
            Filter.Items.Keys.CopyTo(Keys, 0)
            Dim SubBrackOpen As Boolean = False, BracketjustOpend As String = ""
            For iFilter As Integer = 0 To Filter.Items.Count - 1
                BracketjustOpend = ""
                tDistValue = ""
                If iFilter = 0 Then
                    ' An outer bracket is opened when earlier conditions exist, so the whole
                    ' filter is ANDed as one group, or when the filter has several items. It is
                    ' closed after the loop.
                    If mtLastWhere.ToString <> "" Then
                        mtLastWhere.Append(" And(")
                        BracketOpen = True
                    ElseIf Filter.Items.Count > 1 Then
                        mtLastWhere.Append(" (")
                        BracketOpen = True
                    End If
                End If
                ' Sub-brackets group runs of "and" items that follow an "or" item. An "or" item
                ' followed by an "and" item opens one by appending "(" to its join, and an "or"
                ' item followed by another "or" item closes an open one.
                If Filter.Items(Keys(iFilter)).Join = "or" Then
                    If SubBrackOpen AndAlso iFilter < Filter.Items.Count - 1 AndAlso Filter.Items(Keys(iFilter + 1)).Join = "or" Then
                        SubBrackOpen = False
                        mtLastWhere.Append(")")
                    End If
                    If iFilter < Filter.Items.Count - 1 AndAlso Filter.Items(Keys(iFilter + 1)).Join = "and" AndAlso Not SubBrackOpen Then
                        SubBrackOpen = True
                        BracketjustOpend = "("
                    End If
                End If
                Select Case Filter.Items(Keys(iFilter)).Field.ToUpper
                    Case "IFILETYPE", "ISIZE"
                        Dim tFieldname As String = Filter.Items(Keys(iFilter)).Field
                        ' An archive extension stored under IFILETYPE is redirected to the
                        ' archive-type column.
                        If Filter.Items(Keys(iFilter)).Field.ToUpper = "IFILETYPE" AndAlso ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO".Contains(Filter.Items(Keys(iFilter)).Value) Then
                            tFieldname = "iArchivType"
                        End If
                        Dim tCompValue As String
                        If Filter.Items(Keys(iFilter)).Field.ToUpper = "ISIZE" Then
                            ' Val reads the leading number of the stored value, so a size like
                            ' "170k" becomes 170.
                            tCompValue = CLng(Val(Filter.Items(Keys(iFilter)).Value)).ToString
                        Else
                            tCompValue = CInt(FileTypes.GetFileTypeByExtension(Filter.Items(Keys(iFilter)).Value)).ToString
                        End If
                        AddWhere(mtLastWhere, tFieldname & " " &
                                 Filter.Items(Keys(iFilter)).Compare & tCompValue,
                                 Filter.Items(Keys(iFilter)).Join & BracketjustOpend)
                    Case "TIMAGE", "TFILENAME", "TPATH", "TUNPACKPATH", "TPROGRAM", "TEXTENSION"
                        Select Case Filter.Items(Keys(iFilter)).Compare
                            ' For text fields, the compare code "()" means a LIKE match and "<>"
                            ' means NOT LIKE. For ">" no operator is chosen here, and "0" is
                            ' passed to CheckSearchField instead of a search-mode key.
                            Case "()"
                                tSearchlike = "Like "
                            Case "<>"
                                tSearchlike = "Not Like "
                            Case ">"
                                tDistValue = "0"
                            Case Else
                                tSearchlike = Filter.Items(Keys(iFilter)).Compare
                        End Select
                        ' Extensions are quoted directly, with single quotes doubled for SQL.
                        ' Other text fields go through CheckSearchField.
                        If Filter.Items(Keys(iFilter)).Field.ToUpper = "TEXTENSION" Then
                            AddWhere(mtLastWhere,
                                 Filter.Items(Keys(iFilter)).Field & " " & tSearchlike & "'" & Replace$(Filter.Items(Keys(iFilter)).Value, "'", "''") & "'",
                                 Filter.Items(Keys(iFilter)).Join & BracketjustOpend)
                        Else
                            AddWhere(mtLastWhere,
                                 CheckSearchField(Filter.Items(Keys(iFilter)).Field & " " & tSearchlike, Filter.Items(Keys(iFilter)).Value, tDistValue),
                                 Filter.Items(Keys(iFilter)).Join & BracketjustOpend)
                        End If
                    Case Else
                End Select
            Next
            ' The inner group is closed before the outer one, so the brackets nest correctly.
            If SubBrackOpen Then mtLastWhere.Append(")")
            If BracketOpen Then mtLastWhere.Append(")")
        End If

        ' Searching for a C64 program joins C64Files. This can return a main file once per
        ' matching program, so the main query below adds Distinct.
        If cboC64.Text <> "" Then
            AddWhere(mtLastWhere, CheckSearchField("tProgram", cboC64.Text, "C64Search"), "and")
            sC64Joins = " INNER JOIN C64Files ON F.ID=C64Files.Mainfiles_ID"
            mfC64Query = True
        End If
        ' The flag stays raised until both grid inits have finished.
        mfNoRequery = True
        tSQL.Append(mtLastWhere.ToString)
        ' AndAlso binds tighter than OrElse. The main list is therefore rebuilt when its flag is
        ' set, or when its view is inactive while chkNewFiles is checked.
        If (sLists And Section.MainList) = Section.MainList OrElse Not IsViewActive(View.Mainlist) AndAlso chkNewFiles.Checked Then
            Dim tmainSQL As String = "SELECT " & IIf(mfC64Query, "Distinct", "").ToString & " F.ID,iFileType AS Icon,iArchivType," & MakeFieldName("tType", "Filetyp", True) & "," &
                            MakeFieldName("tFilename", "Disk, Tape,...", True) & "," & MakeFieldName("tPath", "Dateipfad", True) & "," &
                            MakeFieldName("tUnpackpath", "Archivpfad", True) & "," & MakeFieldName("F.tsChanged", "Erstellt", True) & "," &
                            MakeFieldName("F.tsCreated", "Importiert", True) & "," & MakeFieldName("F.iFavorite", "Favoriten", True)
            ' These conditions are added to tSQL, which is shared with the history query below, so
            ' they narrow that list as well.
            If mnuNewFiles.Checked Then
                AddWhere(tSQL, "F.ID>" & miStartNewMainFileID, "and")
            End If
            If lblFavorites.Checked Then
                AddWhere(tSQL, "F.iFavorite=-1", "and")
            End If
            ' Length is used as a Boolean here, so any non-empty text gets the " where " prefix.
            If tSQL.Length Then
                tSQL.Insert(0, " where ")
            End If
            ' The @TempTable placeholder is used together with UseTempTable. The main files are
            ' reached through its FID column.
            tmainSQL = tmainSQL & " From (@TempTable Inner Join Mainfiles as F on @TempTable.FID = F.ID) "
            MainFileList.UseTempTable = True
            MainFileList.InitDataGrid(tmainSQL & sC64Joins, tSQL.ToString, 3)
        End If
        If (sLists And Section.ChronicList) = Section.ChronicList Then
            Dim tChronicSQL As String = "SELECT H.ID,F.ID,C.ID,iFileType AS FIcon," & ICON_Time.ToString & " As TIcon,tParam," & MakeFieldName("tsStarted", "Gestartet", True) & "," & MakeFieldName("tFilename", "Disk, Tape,...", True) & "," &
                            MakeFieldName("tProgram", "C64-Datei", True) & "," & MakeFieldName("tPath", "Dateipfad", True) & "," & MakeFieldName("tProg", "Emulator", True)
            ' The prefix is added only when the main-list branch has not already added it.
            If tSQL.Length > 0 AndAlso Not tSQL.ToString.StartsWith(" where") Then tSQL.Insert(0, " where ")
            ChronicList.InitDataGrid(tChronicSQL & " From History as H INNER JOIN MainFiles as F on H.MainFiles_ID=F.ID Left Join C64Files as C ON H.C64Files_ID=C.ID ",
                                  tSQL.ToString, 6)
        End If
        mfNoRequery = False
        ' The C64 list has its own builder, called after the flag is lowered again.
        If (sLists And Section.C64List) = Section.C64List Then BuildC64List(-1)
    End Sub

    ''' <summary>
    ''' The new file name is saved and the form retranslated only if the file reads successfully.
    ''' All the caption refreshes below still run either way.
    ''' </summary>
    Private Sub ChangeLanguage(ByVal NewLangFile As String)
        If ReadLangFile(NewLangFile) Then
            Config("LanguageFile").Value = NewLangFile
            TranslateForm(Me, False, True)
            If Not IsNothing(OptionsForm) Then OptionsForm.ReTranslateForm(True)
        End If
        ' Grid captions are skipped while the form is loading. Grids without columns are also
        ' skipped, and fields that are always hidden keep their captions.
        If Not mfLoad Then
            For j As Integer = 0 To 2
                Dim ActList As SQLDataGrid
                If j = 0 Then
                    ActList = MainFileList
                ElseIf j = 1 Then
                    ActList = C64FileList
                Else
                    ActList = ChronicList
                End If
                If ActList.Columns.Count > 0 Then
                    For Each field As KeyValuePair(Of String, SQLDataGrid.SqlField) In ActList.FieldsCol
                        If field.Value.Hidden <> HiddenMode.Allways Then
                            field.Value.Caption = TranslateText(field.Value.Caption, "", True)
                        End If
                    Next
                    ActList.RefreshColumnCaptions()
                End If
            Next
            ShowListCaptions()
        End If
        tbBasHex.ToolTipText = tbBasHex.Text

        'ChangeLanguage for Combo Filters
        cboFileTypes.Items(0) = TranslateText("Alle")
        cboFileTypes.RefreshCaption()
        cboFilter.BeginUpdate()
        For i As Integer = 0 To cboFilter.Items.Count - 1
            With DirectCast(cboFilter.Items(i), ImageComboItem)
                .Text = TranslateText(.Text, "", True)
            End With
        Next
        cboFilter.EndUpdate()

        'ChangeLanguage for Consts
        EmuNames(0) = TranslateText("Sonstige")
        PROFIL_SYSTEM = "<" & TranslateText("System") & ">"

        'ChangeLanguage for Popupmenu
        popEdit.Text = TranslateText("Bearbeiten")
        popDelete.Text = TranslateText("Löschen")

        ' *** Vorschaupanel (Titel aufteilen)
        Dim p1 As Integer = Me.lblPreview.Text.IndexOf(":")
        If p1 <> -1 Then
            Dim tCaption As String = Me.lblPreview.Text.Substring(p1 + 1)
            tCaption = tCaption.TrimStart()
        End If

        lblEmulatoren.Text = GetEmuToolText()

        ' Filter side buttons with numeric keys hold an index into Config.Filters, and their
        ' tooltip is rebuilt from that filter's text.
        For Each sb As SideButton In Me.SideBar.Groups.Item(GetViewText(View.Filter)).Buttons
            If IsNumeric(sb.Key) Then
                sb.ToolTipText = MakeFilterText(DirectCast(Config.Filters(CInt(sb.Key)), clsFilter))
            End If
        Next

        ' The four search buttons get a tooltip naming the compare mode stored under
        ' "<name>Search" in the config.
        For i As Integer = 0 To 3
            Dim tSearchName As String = SearchDefControls(i)
            ToolTip1.SetToolTip(DirectCast(Me.splitSidebar.Panel2.Controls("btn" & tSearchName), Button), TranslateText(SearchCompareText(GetIntConfig(tSearchName & "Search"))))
        Next
        ArrangeSearchControls()

    End Sub

    ''' <summary>
    ''' Column widths grow with the configured font size measured from 8 points. For example, size
    ''' 10 gives mf = 2: disk types get widths 56/258/68, and other types get 92/178/68.
    ''' </summary>
    Private Sub ChangePreviewLayout(ByVal iType As FileType)
        With Me.lvPreview
            Dim FonstSize As Integer = Config("PreviewFontSize").Value
            ' In Anlehnung an C64Font setzen
            Dim mf As Single = FonstSize - 8
            .BackColor = Color.FromArgb(Config("PreviewBackColor").Value)
            .ForeColor = Color.FromArgb(Config("PreviewForeColor").Value)
            If IsDiscTyp(iType) Then
                .Font = New Font(Config("C64Font").Value, FonstSize, FontStyle.Regular)
                .Columns("Size").Width = 48 + mf * 4
                .Columns("File").Width = 210 + mf * 24
                .Columns("Ext").Width = 60 + mf * 4
            Else
                ' Types that are not disk types use a bold system font two points larger than the
                ' configured size.
                .Font = New Font("Microsoft Sans Serif", FonstSize + 2, FontStyle.Bold)
                .Columns("Size").Width = 82 + mf * 5
                .Columns("File").Width = 138 + mf * 20
                .Columns("Ext").Width = 60 + mf * 4
            End If
        End With
    End Sub

    ''' <summary>
    ''' A start marker is lowered to the current maximum whenever that maximum falls below it. For
    ''' example, a maximum of 120 with a marker of 150 moves the marker to 120. This keeps "F.ID
    ''' &gt; marker" in the new-files condition meaningful.
    ''' </summary>
    Private Sub CheckMaxFileIDs()
        If FileManager.MaxMainFileID < miStartNewMainFileID Then
            miStartNewMainFileID = FileManager.MaxMainFileID
            MainFileList.StartNewFileID = miStartNewMainFileID
        End If
        If FileManager.MaxC64FileID < miStartNewC64FileID Then
            miStartNewC64FileID = FileManager.MaxC64FileID
            C64FileList.StartNewFileID = miStartNewC64FileID
        End If
    End Sub

    ''' <summary>
    ''' Empty text or text of two or more characters passes, while a single character is rejected.
    ''' </summary>
    Private Function CheckMinSearchTextLength(ByVal Searchtext As String) As Boolean
        Return Searchtext.Length = 0 OrElse Searchtext.Length > 1
    End Function

    Private Sub CopyDataGridViewToClipboard(ByRef dgv As DataGridView)
    End Sub

#Region " TempFile "

    ''' <summary>
    ''' Works on a copy named "&lt;lFileID&gt;.&lt;extension&gt;" in the temp folder, so the source
    ''' image is never changed. lIndex is the 1-based number of the wanted directory entry. The
    ''' result is the copy's path, or "" when nothing was swapped or an error occurred.
    ''' </summary>
    Public Function CreateTempFile(ByVal tFilePath As String, ByVal lFileID As Integer,
                                   ByVal iFileType As FileType, ByVal lIndex As Integer) As String
        Dim i As Integer, iEntry As Integer, iByte As Integer, iSearchPos As Integer, iRecord As Integer, iLastTrack As Integer, iNextTrack As Integer, lPos As Integer,
            FirstTrackSector As Integer, SectorTT As Integer, SectorTS As Integer, iCounter As Integer, iOffset As Integer, iLastStart As Integer
        Dim iRecordPos As Integer = 0
        Dim bTrack(29) As Byte, bSector(29) As Byte, tValue As String
        Dim DiskImage As FileStream = Nothing

        Try
            ' Any earlier copy for the same ID is deleted first, because File.Copy would fail on
            ' an existing target.
            Dim tTempFile As String = Config("TempPath").Value & lFileID & "." & GetFileExtension(tFilePath)
            If FileExists(tTempFile) Then File.Delete(tTempFile)
            File.Copy(tFilePath, tTempFile)

            iRecord = 1
            DiskImage = File.Open(tTempFile, FileMode.Open, FileAccess.ReadWrite)
            ' D81 images use a different start position, starting link value and sector limit. The
            ' values are 1-based byte positions, which is why every Seek subtracts 1.
            If iFileType = FileType.D81 Then
                iSearchPos = 400129
                iLastTrack = 3
                iCounter = 18
            Else
                iSearchPos = 91649
                iLastTrack = 1
                iCounter = 37
            End If

            FirstTrackSector = iSearchPos
            ' Bytes 2 to 31 of the first entry are saved so they can be moved to the wanted
            ' entry's slot later.
            DiskImage.Seek(FirstTrackSector + 2 - 1, SeekOrigin.Begin)
            For i = 2 To 31
                bTrack(i - 2) = DiskImage.ReadByte
            Next

            ' Each pass reads one 256-byte block of eight 32-byte entries. Its first two bytes
            ' link to the next block, and a next value of 0 ends the chain.
            For i = 1 To iCounter
                lPos = 0
                DiskImage.Seek(FirstTrackSector - 1, SeekOrigin.Begin)
                iNextTrack = DiskImage.ReadByte
                iOffset = DiskImage.ReadByte
                For iEntry = 0 To 7
                    DiskImage.Seek(FirstTrackSector + 2 + lPos - 1, SeekOrigin.Begin)
                    Dim iEntryType As Integer = DiskImage.ReadByte
                    SectorTT = DiskImage.ReadByte
                    SectorTS = DiskImage.ReadByte
                    tValue = Convert.ToChar(DiskImage.ReadByte).ToString
                    DiskImage.Seek(FirstTrackSector + 30 + lPos - 1, SeekOrigin.Begin)
                    iLastStart = DiskImage.ReadByte
                    If iEntryType <> 0 Then
                        ' An entry counts only if its type byte is nonzero and its link bytes,
                        ' first name byte or byte 30 are not all zero. Empty slots do not advance
                        ' iRecord.
                        If SectorTT <> 0 OrElse SectorTS <> 0 OrElse iLastStart <> 0 OrElse tValue.Substring(0, 1) <> Convert.ToChar(0).ToString Then
                            If lIndex = iRecord Then
                                ' The first entry needs no swap. Setting iOffset to 0 ends the
                                ' outer loop and leaves iRecordPos at 0.
                                If iRecord = 1 Then
                                    iOffset = 0
                                    Exit For
                                Else
                                    iRecordPos = FirstTrackSector + lPos
                                    DiskImage.Seek(iRecordPos + 2 - 1, SeekOrigin.Begin)
                                    For iByte = 2 To 31
                                        bSector(iByte - 2) = DiskImage.ReadByte
                                    Next
                                    Exit For
                                End If
                            End If
                            iRecord += 1
                        End If
                    End If
                    lPos += 32
                Next
                ' The walk stops when the entry is found, when the chain ends, or after iCounter
                ' blocks.
                If iRecordPos > 0 OrElse iOffset = 0 OrElse iNextTrack = 0 Then Exit For
                ' The next block is reached by moving 256 bytes per step between link values. For
                ' example, from 1 to 4 moves 768 bytes forward.
                FirstTrackSector += 256 * (iOffset - iLastTrack)
                iLastTrack = iOffset
            Next

            ' The two 30-byte bodies are swapped so the wanted entry lands in the first slot.
            ' Seek(pos + 1) is the same position as the read at pos + 2 - 1.
            If iRecordPos > 0 Then
                'Write the entry of the record to the first directory entry
                DiskImage.Seek(iSearchPos + 1, SeekOrigin.Begin)
                DiskImage.Write(bSector, 0, bSector.Length)

                'Write the first directory entry to the position of the record
                DiskImage.Seek(iRecordPos + 1, SeekOrigin.Begin)
                DiskImage.Write(bTrack, 0, bTrack.Length)
            Else
                tTempFile = ""
            End If
            DiskImage.Close()
            Return tTempFile
        Catch ex As Exception
            ' The stream is closed before the message is shown, so the temp copy is not left
            ' locked.
            If DiskImage IsNot Nothing Then DiskImage.Close()
            MessageBox.Show(TranslateText("TempFile-Error: ") & Err.Description, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

#End Region

End Class
