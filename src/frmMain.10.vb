' Starts collection files and reacts to option changes and to the history list on the main form. A
' double click, a menu entry or a history row ends in StartFile. StartFile reads the file's
' database row and picks an emulator: first the one passed in, then a start program stored with
' the program, then the default for the file type. It prepares the file, unpacking or building an
' image when needed, and fills the <$...$> tokens of the profile parameters. It then launches the
' file through the shell, an emulator process or the shared SID player state in ActSidPlayer, and
' records a tooltip and a history entry. The options handler pushes changed settings into the
' lists, fonts, views and the sidebar filter buttons.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Imports System.ComponentModel
Imports System.Data.SQLite

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member"

#End Region
#Region "Ereignisse"

    ''' <summary>
    ''' Dispatches on e.OptionTyp. e.OptionParam names the setting that changed, and e.Value carries
    ''' its new value where the branch uses one.
    ''' </summary>
    Private Sub OptionsForm_OptionsChanged(ByVal sender As Object, ByVal e As OptionChangedArgs) Handles OptionsForm.OptionsChanged
        Select Case e.OptionTyp
            Case Options.DB
                ' Among DB options, only "UseCacheLimit" is handled here. Any other DB parameter
                ' is treated as a temp path change: the old path is deleted first, and only if
                ' that succeeds is FileManager told and the new path from e.Value created.
                If e.OptionParam.ToString = "UseCacheLimit" Then
                    'Option für Cache-Limit geändert
                    Dim CacheLimit As Integer = 0

                    ' A limit of 0 is passed on when the option is switched off. The same value
                    ' goes to both file lists, so they stay in step.
                    If GetBoolConfig("UseCacheLimit") Then CacheLimit = GetIntConfig("CacheLimit")
                    MainFileList.CacheLimit = CacheLimit
                    C64FileList.CacheLimit = CacheLimit
                Else
                    'Pfad wurde geändert
                    If DeleteTempPath(Config("TempPath").Value) Then
                        'letztes Gültigkeitsdatum entfernen
                        FileManager.TempFileHasChanged()

                        'Temppath neu konfigurieren
                        CreateTempPath(e.Value.ToString)
                    End If
                End If

            Case Options.Emul
                'Emulatoren/Profile wurden geändert
                ShowProfiles()

            Case Options.Main
                ' An empty parameter only signals a new search order. Otherwise the parameter is a
                ' config key: its value is stored as an integer string and the matching view is
                ' switched with SetView.
                If e.OptionParam.ToString = "" Then
                    'Reihenfolge Suche wurde geändert
                    ArrangeSearchControls()
                Else
                    Config(e.OptionParam.ToString).Value = CInt(e.Value).ToString
                    SetView(e.OptionParam.ToString)
                End If

            ' Only a flag is set here; nothing is restarted at this point.
            Case Options.Miscellaneous
                'Einstellungen zum Sidplayer wurden geändert
                mfPlayerWindowModeChanged = True

            Case Options.Lang
                ChangeLanguage(e.Value.ToString)

            ' The preview is only laid out again when lvPreview.Tag holds an item of a disc type.
            ' Other previews are left as they are.
            Case Options.Preview
                'Änderung der Vorschau, Layout oder Schriftart

                If Not IsNothing(lvPreview.Tag) AndAlso IsDiscTyp(CType(lvPreview.Tag, ItemStructure).Type) Then
                    'Bereits eine Datei ausgewählt
                    ChangePreviewLayout(CType(lvPreview.Tag, ItemStructure).Type)
                End If

                ' The font button is shown only when the config allows it, a main file is selected
                ' and that file is a disc type.
                btToggleFont.Visible = CBool(Config("FontButtonVisible").Value) AndAlso SelectedItem.Mainfile_ID <> 0 AndAlso
                                       IsDiscTyp(SelectedItem.Type)

                Dim C64Font = GetC64Font()

                ' GetC64Font may return Nothing, so a plain 8-point font is used instead and the
                ' columns still get a valid font.
                If IsNothing(C64Font) Then C64Font = New Font("Microsoft Sans Serif", 8)
                ' Without an open database the lists have no columns yet; they get the font when built.
                If C64FileList.Columns.Count = 0 OrElse ChronicList.Columns.Count = 0 Then Exit Select

                ' Three columns of C64FileList and the tProgram column of ChronicList show C64
                ' names. They get the new font, and only the views currently active are redrawn.
                With C64FileList.Columns
                    .Item("tProgram").DefaultCellStyle.Font = C64Font
                    .Item("tExtension").DefaultCellStyle.Font = C64Font
                    .Item("tImage").DefaultCellStyle.Font = C64Font
                End With
                ChronicList.Columns("tProgram").DefaultCellStyle.Font = C64Font

                If IsViewActive(View.C64list) Then
                    C64FileList.Refresh()
                End If

                If IsViewActive(View.Chronic) Then
                    ChronicList.Refresh()
                End If

            ' mfNoRequery stays True while the sidebar buttons are rebuilt. It is cleared again
            ' before DoFilter runs.
            Case Options.Filter
                'Filter bearbeiten

                'RowCount wird danach nicht erneut abgefragt
                mfNoRequery = True

                ' A true OptionParam means the set of filters itself changed, so the combo and the
                ' sidebar buttons are rebuilt. A false one skips straight to applying e.Value.
                If e.OptionParam Then
                    'Filterdropdown auffrischen
                    FillFilterCombo()

                    'Sidebar-Filtereinträge auffrischen
                    SideBar.BeginUpdate()

                    Dim i As Integer = 2 'Start bei Filter: Gesamtsammlung

                    With SideBar.Groups(GetViewText(View.Filter))
                        ' Existing buttons from index 2 on are reused in the order of
                        ' Config.Filters and unchecked, and missing ones are created. Example: 3
                        ' buttons (2 fixed plus 1) and 2 filters reuse button 2 for the first
                        ' filter and create one for the second.
                        For Each Filter As clsFilter In Config.Filters.Values
                            If i <= .Buttons.Count - 1 Then
                                .Buttons(i).Key = Filter.ID.ToString
                                .Buttons(i).Text = TranslateText(Filter.Name)
                                .Buttons(i).Checked = False
                                i += 1
                            Else
                                MakeFilterButton(Filter)
                            End If
                        Next

                        'überzählige Buttons löschen
                        While .Buttons.Count - 2 > Config.Filters.Count
                            ' Trims the group to 2 fixed buttons plus one per filter. Example: 6
                            ' buttons and 1 filter remove the last 3, leaving 3.
                            .Buttons.Remove(.Buttons(.Buttons.Count - 1))
                        End While

                        'Speichert man einen neuen Filter(LastFilterID ist numerisch) muss der neue Filter aktiviert werden
                        If IsNumeric(miLastFilterID) AndAlso Config.Filters.ContainsKey(miLastFilterID) Then
                            .Buttons(miLastFilterID.ToString).Checked = True
                        End If
                    End With

                    SideBar.EndUpdate()
                End If

                'Filter soll angezeigt werden?
                mfNoRequery = False

                ' A Nothing value only refreshes the buttons; no filter is applied.
                If Not IsNothing(e.Value) Then
                    ' A last filter that no longer exists in Config.Filters is replaced by
                    ' "NoFilter", so the code never looks up a button key that is gone.
                    If miLastFilterID > 0 AndAlso Not Config.Filters.ContainsKey(miLastFilterID) Then
                        e.Value = "NoFilter"
                    End If

                    'enabled von vorherigem Filterbutton aufheben
                    If IsNumeric(miLastFilterID) AndAlso miLastFilterID <> 0 AndAlso e.Value.ToString <> "NoFilter" Then
                        ' The previous filter's button is unchecked unless the switch is to
                        ' "NoFilter".
                        SideBar.Groups(GetViewText(View.Filter)).Buttons(
                            miLastFilterID.ToString).Checked = False
                    End If

                    ' Only numeric values are filter IDs. Their button gets a tooltip text built
                    ' from the filter's definition.
                    If IsNumeric(e.Value) Then
                        With SideBar.Groups(GetViewText(View.Filter)).Buttons(e.Value.ToString)
                            .ToolTipText = MakeFilterText(CType(Config.Filters(CInt(e.Value)), clsFilter))
                        End With
                    End If
                    ' The stored last filter ID is set to -1 before DoFilter receives the new
                    ' value.
                    miLastFilterID = -1
                    DoFilter(e.Value.ToString)
                End If
        End Select
    End Sub

    'Bisher einziger befehl ungeeignet für Zugriff per Keys
    Private Sub lvProfils_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lvProfils.DoubleClick
        ' Nothing starts without a selected main file. The selected row's subitem 1 holds the
        ' emulator ID and subitem 2 the profile ID.
        If SelectedItem.Mainfile_ID <> 0 Then
            StartSelectedFile(CInt(lvProfils.SelectedItems(0).SubItems(1).Text), CInt(lvProfils.SelectedItems(0).SubItems(2).Text))
        End If
    End Sub

    Public Sub StartSelectedFile(ByVal iEmulID As Integer, ByVal iProfilID As Integer)
        ' The chosen profile's parameter set goes to StartFile unchanged. Token expansion works on
        ' it there.
        StartFile(SelectedItem.Mainfile_ID, SelectedItem.C64Files_ID, iEmulID, gEmulList(iEmulID).Profils(iProfilID).Params)
    End Sub

    ''' <summary>
    ''' When "DoppelClickStart" is off and the BAS/Hex menu is enabled, a double click opens that
    ''' view instead of starting the file.
    ''' </summary>
    Private Sub ListDoubleClick()
        'Datei starten oder bei Programmen Prg-Hex/BAS aufrufen
        If Not GetBoolConfig("DoppelClickStart") AndAlso mnuBasHex.Enabled Then
            DoCommand("BASHEX")
        Else
            StartSelectedFile()
        End If
    End Sub

    ''' <summary>
    ''' Passes emulator 0 and no parameters. StartFile then falls back to the stored start program,
    ''' the file-type default or the shell.
    ''' </summary>
    Public Sub StartSelectedFile()
        'Datei starten mit Standardemulator
        StartFile(SelectedItem.Mainfile_ID, SelectedItem.C64Files_ID, 0, Nothing)
    End Sub

    Public Sub StartFile(ByVal iMainID As Integer, ByVal iC64FileID As Integer, ByVal iEmulID As Integer, ByVal Params As Dictionary(Of Integer, strParam))
        ' A main ID of 0 means nothing is selected, so nothing happens.
        If iMainID = 0 Then Exit Sub
        Dim mfStop As Boolean
        Dim mfSingleProgramm As Boolean
        Dim mfRenameTempPrg As Boolean
        ' When set, this makes the VSID_CONSOLE token expand to "-console". A SHOWWINDOW token
        ' that comes earlier in the parameters clears it again.
        Dim mfOnlyHVSCMusic As Boolean = GetBoolConfig("HideSideplayer")
        Dim Pos As Integer
        Dim PosEnd As Integer
        Dim iFileIndex As Integer
        Dim sPrg As String = ""
        Dim iSize As Integer
        Dim mtReplace As String = ""
        Dim mtParamDateiStart As String = ""
        Dim mtParams As String = ""
        Dim mtDateiStart As String
        Dim MainFile As String
        Dim mtDateiarg As String = ""
        Dim mtHistoryArg As New StringBuilder

        Try
            ' A nonzero C64 file ID means one program inside an image or archive is started, not
            ' the container itself.
            Dim mfC64File As Boolean = iC64FileID <> 0
            Dim dsFiles As DataSet
            Dim SongLengths As Integer

            ' SID files take their own path. When no SID is loaded yet (MainFileID 0), a new
            ' player process object is created and the player toolbar is shown.
            If SelectedItem.Type = FileType.SID Then
                If ActSidPlayer.MainFileID = 0 Then
                    ActSidPlayer.StartProcess = New Process
                    tbPrevious.Visible = True
                    tbPlay.Visible = True
                    tbStopSid.Visible = True
                    tbNext.Visible = True
                    tbSong.Visible = True
                End If

                ' The connection is only used to read the program's index. A plain main file
                ' counts as index 1.
                Using SQLconnect As New SQLiteConnection(ConnectionPath)
                    SQLconnect.Open()
                    If mfC64File Then
                        iFileIndex = CInt(GetValue("Select iIndex from C64Files where ID=" & iC64FileID.ToString, SQLconnect))
                    Else
                        iFileIndex = 1
                    End If
                End Using

                ' If the same SID already runs in the same player, only the tune is switched.
                ' Emulator ID 0 never takes this shortcut.
                If ActSidPlayer.MainFileID = iMainID AndAlso iEmulID <> 0 AndAlso gEmulList.Item(iEmulID).Path = ActSidPlayer.Path Then
                    'Sid läuft bereits und wird nicht von einem anderen Emulator verwendet
                    PlayTune(iFileIndex)
                    Exit Sub
                End If

                ' For SIDs the C64-file fields are not read again, so the tune index found above
                ' is kept. C64FILENAME then expands to nothing.
                mfC64File = False
                dsFiles = GetDataSet("Select iFileType as iType,tUnpackPath,tPath,iBlocksFree From MainFiles where ID=" & iMainID.ToString)
            Else
                'Dateiinfos holen, falls mfC64File dann iIndex,ifilesize,tProgram und start von iSize in Bytes(CInt)/Blöcken(CInt)
                If mfC64File Then
                    ' Joins the program with its container to get both the container paths and the
                    ' program's own index, size, name and stored start settings.
                    dsFiles = GetDataSet("Select F.iFileType as iType,tUnpackPath,tPath,iIndex,iSize,tProgram,iStartCount,tStartProg,tStartParam From C64Files as C,MainFiles as F where C.Mainfiles_ID=F.ID And C.ID=" & _
                                         iC64FileID.ToString)
                Else
                    dsFiles = GetDataSet("Select iFileType as iType,tUnpackPath,tPath From MainFiles where ID=" & iMainID.ToString)
                End If
            End If

            ' A Nothing data set ends the method without any message. A query with no rows makes
            ' Rows(0) throw, which ends in the Catch below.
            If Not IsNothing(dsFiles) Then
                Dim rwInfo As DataRow = dsFiles.Tables(0).Rows(0)
                Dim FileInfo As New FileSearchInfo(rwInfo.Item("tPath").ToString, "", rwInfo.Item("tUnpackPath").ToString)

                FileInfo.FileTyp = CType(rwInfo.Item("iType"), FileType)

                If SelectedItem.Type = FileType.SID Then
                    ' For SIDs, iBlocksFree holds the tune count. It later becomes MaxTunes and
                    ' decides whether Previous/Next are enabled.
                    SongLengths = CInt(rwInfo.Item("iBlocksFree"))
                End If

                If mfC64File Then
                    iFileIndex = CInt(rwInfo.Item("iIndex"))
                    iSize = CInt(rwInfo.Item("iSize"))
                    sPrg = rwInfo.Item("tProgram").ToString

                    ' A stored start program only applies when the caller gave no emulator. Its
                    ' fields split by "\" hold the emulator ID in the second place and the profile
                    ' ID in the third. A profile that no longer exists leaves the emulator unset.
                    If iEmulID = 0 And Not IsDBNull(rwInfo.Item("tStartProg")) Then
                        'Emulator und Parameter hat eine Vorbelegung gespeichert
                        Dim tmpString As String() = Split(rwInfo.Item("tStartProg").ToString, "\")

                        ' Example: a stored value "x\4\2" selects emulator 4 if it exists,
                        ' together with its profile 2 unless explicit start parameters are stored.
                        If tmpString.Length >= 2 AndAlso IsNumeric(tmpString(1)) AndAlso gEmulList.ContainsKey(CInt(tmpString(1))) Then
                            iEmulID = CInt(tmpString(1))

                            If IsDBNull(rwInfo.Item("tStartParam")) Then
                                'Parameter werden aus der Emulatorkonfiguration geholt
                                If gEmulList(iEmulID).Profils.ContainsKey(CInt(tmpString(2))) Then
                                    Params = gEmulList(iEmulID).Profils(CInt(tmpString(2))).Params
                                Else
                                    iEmulID = 0
                                End If
                            Else
                                ' Stored start parameters replace the profile parameters entirely.
                                Params = ReadParams(rwInfo.Item("tStartParam").ToString)
                            End If
                        End If
                    End If
                End If

                ' The row and data set are released because only the copied values are used from
                ' here on.
                rwInfo = Nothing
                dsFiles = Nothing

                ' MainFile is what gets launched and may change below. mtDateiStart is only the
                ' display path for the tooltip.
                MainFile = FileInfo.Path
                mtDateiStart = FileInfo.Path

                'Soll eine inzwischen gelöschte Datei gestartet werden?
                If FileInfo.UnpackPath = "" Then
                    ' An empty UnpackPath means the file lies directly on disk, so only its
                    ' existence is checked.
                    If Not FileExistsMsg(MainFile, mnuStart.Text) Then
                        Exit Sub
                    End If
                Else
                    'entpacken
                    mtDateiStart &= "\" & FileInfo.UnpackPath

                    'Falls von einem balancierten Archiv eine PRG entpackt wurde, den Pfad merken
                    MainFile = FileManager.UnpackFileOrD64CreatedTempPath(FileInfo.Path, FileInfo.UnpackPath, FileInfo.FileTyp, False)

                    ' An empty result means nothing has been unpacked yet. The archive is then
                    ' extracted to a temp path, and FileInfo.Path points there afterwards.
                    If MainFile = "" Then
                        'Datei noch nicht von dem Archiv entpackt, bzw nicht enthalten ==> ZIPfile
                        MainFile = FileInfo.Path
                        ' The archive's own path is kept on FileInfo before the extraction
                        ' replaces FileInfo.Path.
                        FileInfo.OriginalZipFilePath = FileInfo.Path

                        If Not FileExistsMsg(MainFile, mnuStart.Text) Then
                            Exit Sub
                        End If

                        'die zu entpackende Datei nicht suchen, sondern fest verdratet von vornherein kopieren
                        ShowUnpackMessage(TranslateText("Entpacke Archiv: ") & mtDateiStart)
                        Me.Cursor = Cursors.WaitCursor
                        MainFile = FileManager.GetUnzipTempPath(MainFile, FileInfo.UnpackPath, FileInfo.FileTyp, mnuStart.Text)

                        ' A failed extraction ends the start quietly, apart from restoring the
                        ' cursor.
                        If MainFile = "" Then
                            Me.Cursor = Cursors.Default
                            Exit Sub
                        End If
                        FileInfo.Path = MainFile
                    Else
                        'ein-Datei-Archiv
                        mfSingleProgramm = True
                    End If
                End If

                ' Except for an already unpacked single program, the file goes through
                ' CreateD64File. An empty result from it stops the start without a tooltip or
                ' history entry.
                If Not mfSingleProgramm Then MainFile = FileManager.CreateD64File(FileInfo, mnuStart.Text, False)

                If MainFile = "" Then
                    mfStop = True
                Else
                    ' The file-type default is only consulted when neither the caller nor the
                    ' stored start program gave an emulator.
                    If iEmulID = 0 Then
                        'Evtl gespeicherten Startemulator verwenden
                        mtDateiarg = FileTypes.GetFileProperty(FileInfo.FileTyp).StartProgram

                        If mtDateiarg <> "" Then
                            'ein Emuprofil vorbelegt
                            Dim tmpString = Split(mtDateiarg, "\")

                            ' A file-type default is only used when it has exactly three fields.
                            ' An emulator or profile that no longer exists falls back to 0.
                            If tmpString.Length = 3 Then
                                iEmulID = CInt(tmpString(1))

                                If gEmulList.ContainsKey(iEmulID) AndAlso gEmulList(iEmulID).Profils.ContainsKey(CInt(tmpString(2))) Then
                                    'Auswahl des Parameterprofils
                                    Params = gEmulList(iEmulID).Profils(CInt(tmpString(2))).Params
                                Else
                                    iEmulID = 0
                                End If
                            End If
                        End If
                    End If

                    ' Normalises the choice: an ID missing from gEmulList becomes 0 with an empty
                    ' path. An empty path leads to the shell branch below.
                    If iEmulID <> 0 AndAlso gEmulList.ContainsKey(iEmulID) Then
                        mtDateiarg = gEmulList(iEmulID).Path
                    Else
                        iEmulID = 0
                        mtDateiarg = ""
                    End If

                    ' Without an emulator the file goes to ShellOpen. The SID toolbar is hidden
                    ' because no player is controlled then.
                    If mtDateiarg = "" Then
                        'kein Standardemulator, in Windows die ausführbare Datei suchen
                        If SelectedItem.Type = FileType.SID Then
                            tbPrevious.Visible = False
                            tbPlay.Visible = False
                            tbStopSid.Visible = False
                            tbNext.Visible = False
                            tbSong.Visible = False
                        End If

                        ShellOpen(MainFile)
                    ElseIf mtDateiarg = "Notepad.exe" OrElse FileExistsMsg(mtDateiarg, TranslateText("Start")) Then
                        'Parameterauswertung
                        Me.Cursor = Cursors.WaitCursor
                        ' Each active parameter is expanded on its own and appended. An error in
                        ' any of them stops the whole start.
                        For Each Key As Integer In Params.Keys
                            Dim ParamString As strParam = Params(Key)

                            If Not ParamString.Aktiv Then Continue For
                            mtParams = ParamString.Param

                            ' For the CCS emulator, "-FASTLOAD" is removed from the parameters of
                            ' TAP files.
                            If gEmulList(iEmulID).EmulType = Emutype.CCS AndAlso FileInfo.FileTyp = FileType.TAP AndAlso
                               mtParams.ToUpper.Contains("-FASTLOAD") Then
                                mtParams = Replace(mtParams, "-FASTLOAD", "")
                            End If

                            ' Example: "<$C64FILEINDEX$> <$FILEPATH$>" for CCS with index 3
                            ' becomes "2 <$FILEPATH$>". Pos then moves to 2, the FILEPATH token
                            ' found at 3 stays in place, Pos moves to 4, and the loop ends.
                            Pos = 1

                            While Pos < mtParams.Length
                                Pos = InStr(Pos, mtParams, "<$")

                                If Pos <= 0 Then Exit While

                                ' InStr is 1-based. PosEnd marks the "$" of "$>", so the token
                                ' spans PosEnd - Pos + 2 characters and its name starts at Pos +
                                ' 2.
                                PosEnd = InStr(Pos, mtParams, "$>")

                                If PosEnd = 0 Then
                                    MsgBox(TranslateText("Unvollständiger Parameter: ") & Mid(mtParams, Pos), MsgBoxStyle.Information)
                                    mfStop = True
                                Else
                                    Dim ParamVar As String = UCase(Mid(mtParams, Pos + 2, PosEnd - Pos - 2))

                                    Select Case ParamVar
                                        Case "C64FILENAME"
                                            ' Example: program "MY_GAME$" at index 2 becomes
                                            ' "my*game*". Index 1 or a start of the whole
                                            ' container leaves the token empty.
                                            If iFileIndex = 1 Or Not mfC64File Then
                                                mtReplace = ""
                                            Else
                                                mtReplace = sPrg

                                                If sPrg.Contains("_") Then
                                                    mtReplace = Replace(mtReplace, "_", "*")
                                                End If

                                                If sPrg.Contains("$") Then
                                                    mtReplace = Replace(mtReplace, "$", "*")
                                                End If
                                                ' A quote would end a quoted parameter, so "?"
                                                ' matches it.
                                                mtReplace = Replace(mtReplace, """", "?")

                                                mtReplace = mtReplace.ToLower
                                            End If

                                        Case "C64FILEINDEX"
                                            'auf gewünschte Datei positionieren
                                            If mfC64File OrElse iFileIndex > 0 Then
                                                If gEmulList(iEmulID).EmulType = Emutype.CCS OrElse
                                                   gEmulList(iEmulID).EmulType = Emutype.HOXS OrElse gEmulList(iEmulID).EmulType = Emutype.EMU Then
                                                    ' CCS, HOXS and EMU count from 0, so index 3 becomes
                                                    ' "2". Other emulators get "3". For a plain non-SID
                                                    ' file iFileIndex is 0 and the token stays empty.
                                                    mtReplace = CStr(iFileIndex - 1)
                                                Else
                                                    mtReplace = iFileIndex.ToString
                                                End If
                                            Else
                                                mtReplace = ""
                                            End If

                                        Case "FILEPATH", "PATH_ONLY"
                                            ' The path tokens are put back unchanged. They are
                                            ' filled in only after the loop because a temp file
                                            ' can still replace MainFile.
                                            mtReplace = "<$" & ParamVar & "$>"

                                        ' The prompt shows the parameter text up to and including
                                        ' the INPUT token. The typed value replaces the token as
                                        ' entered.
                                        Case "INPUT"
                                            'Auswahlfenster anzeigen
                                            mtReplace = InputBox(TranslateText("Bitte geben Sie einen Wert ein: ") & mtParams.Substring(0, PosEnd + 1),
                                                                        TranslateText("Start"))

                                        Case "SHOWWINDOW"
                                            mfOnlyHVSCMusic = False
                                            mtReplace = ""

                                        Case "USETEMPFILE"
                                            ' Only a program beyond index 1 inside a disc type
                                            ' gets its own temp file. The token is kept in the
                                            ' history arguments so a restart from the history does
                                            ' the same.
                                            If mfC64File AndAlso iFileIndex > 1 AndAlso IsDiscTyp(FileInfo.FileTyp) Then
                                                mfRenameTempPrg = True

                                                If mtHistoryArg.Length Then mtHistoryArg.Append(" ")
                                                mtHistoryArg.Append("<$UseTempFile$>")
                                            End If
                                            mtReplace = ""
                                        Case "VSID_CONSOLE"
                                            If mfOnlyHVSCMusic Then
                                                mtReplace = "-console"
                                            Else
                                                mtReplace = ""
                                            End If

                                        Case Else
                                            ' An unknown token name is reported with its full
                                            ' "<$...$>" text and stops the start.
                                            MsgBox(TranslateText("Unbekannter Parameter: ") & Mid(mtParams, Pos, PosEnd - Pos + 2),
                                               MsgBoxStyle.Information)
                                            mfStop = True
                                    End Select
                                End If

                                ' On an error the loop leaves before replacing anything, and the
                                ' Exit For below abandons the launch.
                                If mfStop Then Exit While

                                'Parametervariable entfernen und durch den Ersetzungsinhalt ersetzen dabei aber nie den Index erhöhen
                                mtParams = Replace(mtParams, Mid(mtParams, Pos, PosEnd - Pos + 2), mtReplace, 1)
                                ' Every occurrence of the token text is replaced. Pos moves one
                                ' character past the token start only when text stayed there (a
                                ' FILEPATH token left in place), so a token right after an emptied
                                ' one is still found.
                                If mtReplace <> "" Then Pos += 1
                            End While

                            If mfStop Then Exit For

                            ' Each expanded parameter is joined with a single leading space, after
                            ' its own leading spaces are removed.
                            mtParamDateiStart &= " " & mtParams.TrimStart(CType(" ", Char))
                        Next

                        If Not mfStop Then
                            If mfRenameTempPrg Then
                                Dim NewFilePath As String = CreateTempFile(MainFile, iMainID, FileInfo.FileTyp, iFileIndex)

                                ' An empty result from CreateTempFile keeps the original MainFile.
                                If NewFilePath.Length <> 0 Then MainFile = NewFilePath
                            Else
                                mfRenameTempPrg = False
                            End If
                            '############################### History-Einträge erstellen
                            mtHistoryArg.Append(" " & mtParamDateiStart.TrimStart(CType(" ", Char)))

                            'Dateiname im Commandstring wird immer ModulID.Index
                            mtParamDateiStart = Replace(mtParamDateiStart, "<$FILEPATH$>", MainFile, 1)
                            ' The history arguments were taken before this substitution, so they
                            ' keep the path tokens rather than concrete temp paths. PATH_ONLY gets
                            ' the directory of MainFile without a trailing slash.
                            mtParamDateiStart = Replace(mtParamDateiStart, "<$PATH_ONLY$>", ExtractDir(MainFile).TrimEnd("\"c, "/"c), 1)

                            ' SID players are driven through ActSidPlayer, not a plain
                            ' Process.Start. Without a StartProcess object the start stops.
                            If gEmulList(iEmulID).EmulType = Emutype.SIDPLAYER Then
                                'Sid-Startaufruf kann nicht doppelt gestartet werden, da nur 1 Instanz unterstützt wird
                                If IsNothing(ActSidPlayer.StartProcess) Then
                                    mfStop = True
                                Else
                                    With ActSidPlayer
                                        If Not .Path = "" Then
                                            ' A running player is only kept when its path matches
                                            ' and its type is Tools_Sidplay3. Otherwise its
                                            ' process is closed and a fresh Process object is
                                            ' created.
                                            If Not .Path = mtDateiarg OrElse Not .SidPlayerTyp = Sidplayer.Tools_Sidplay3 Then
                                                'Player wechseln, Fenster schließen
                                                CloseSidPlayerProcess()
                                                ActSidPlayer.StartProcess = New Process
                                            End If
                                        End If

                                        'Typ setzen, damit das Player-Fenster richtig positioniert wird
                                        .SidPlayerTyp = GetSidplayerTyp(mtDateiarg)

                                        ' File data is replaced only for a different SID.
                                        ' Restarting the same file keeps MaxTunes and the file
                                        ' fields.
                                        If .MainFileID <> iMainID Then
                                            'Die geladene Sid soll vom Player gestartet werden
                                            .MainFileID = iMainID
                                            .MaxTunes = SongLengths
                                            .SidFile = GetFileName(MainFile)
                                            .SidFilePath = MainFile
                                        End If

                                        .Path = mtDateiarg
                                        .Arguments = mtParamDateiStart

                                        'Start-Song merken
                                        SetSidNameButton(iFileIndex)
                                        StartSidProcess(mtDateiarg, mtParamDateiStart, mfOnlyHVSCMusic, False)

                                        Select Case .SidPlayerTyp
                                            Case Sidplayer.Tools_Sidplay3
                                                SetStartPauseButton(False)

                                            Case Else
                                                SetStartPauseButton(True)
                                        End Select

                                        tbStopSid.Enabled = True
                                        ' Previous/Next only make sense with more than one tune.
                                        tbPrevious.Enabled = .MaxTunes > 1
                                        tbNext.Enabled = tbPrevious.Enabled
                                    End With
                                End If
                            Else
                                'verwendeter Emulator; the paths in its parameters in the system's form
                                Process.Start(mtDateiarg, mtParamDateiStart.Replace("\", IO.Path.DirectorySeparatorChar))
                            End If
                        End If
                    Else
                        'Emulator nicht gefunden
                        Dim f As New frmEmu(gEmulList, gEmulList(iEmulID), False)

                        ' With the emulator file missing, its settings dialog opens. The profile
                        ' list is redrawn only when the dialog returns OK, and the start is
                        ' stopped either way.
                        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            ShowProfiles()
                        End If
                        f.Dispose()
                        mfStop = True
                    End If
                End If

                Me.Cursor = Cursors.Default

                'Programmeinformation zusammenstellen, falls ein Programmname angegeben wurde
                If Not mfStop Then
                    ' The program name, when there is one, is shown after the start target as " -
                    ' name".
                    If mfC64File Then sPrg = " - " & sPrg

                    ' With emulator 0 the path was emptied above, so the tooltip shows
                    ' PROFIL_SYSTEM. Otherwise it shows the emulator's name.
                    If iEmulID = 0 Then
                        If mtDateiarg = "" Then mtDateiarg = PROFIL_SYSTEM
                    Else
                        mtDateiarg = gEmulList(iEmulID).Name
                    End If

                    ShowToolTip(TranslateText("Start: ") & mtDateiarg & sPrg & vbNewLine & TranslateText("Datei: ") & mtDateiStart)
                    ' History stores the token form of the arguments, which
                    ' ChronicList_DoubleClick later feeds back as one parameter.
                    MakeHistory(iMainID, iC64FileID, iEmulID, mtHistoryArg.ToString)
                End If
            End If
        Catch ex As Exception
            ' Any exception restores the cursor and shows Err.Description. Nothing is added to the
            ' history.
            Me.Cursor = Cursors.Default
            MsgBox("Start-Error: " & Err.Description)
        End Try
    End Sub

    Private Sub mnuStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStart.Click
        ' Menu item names of the form "emulatorID\profileID" start with that profile. Any other
        ' name uses the default start.
        Dim tmpString As String() = Split(CType(sender, ToolStripMenuItem).Name, "\")

        If tmpString.Length = 2 Then
            StartSelectedFile(CInt(tmpString(0)), CInt(tmpString(1)))
        Else
            StartSelectedFile()
        End If
    End Sub

    Private Sub ChronicList_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ChronicList.CellClick
        'Verzeichnis öffnet in Windows Explorer
        If e.RowIndex >= 0 AndAlso ChronicList.Columns(e.ColumnIndex).Name = "tPath" Then
            ' Only data rows of the tPath column react. Header clicks have a row index of -1.
            OpenFilePath(ChronicList(e.ColumnIndex, e.RowIndex).Value.ToString)
        End If
    End Sub

    Private Sub ChronicList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChronicList.DoubleClick
        Dim iEmuID As Integer = 0
        ' tProg is the stored start program of the history entry. Its second "\" field is the
        ' emulator ID.
        Dim sProg As String = ChronicList.GetCacheValue(ChronicList.CurrentRow.Index, "tProg")
        Dim Params As New Dictionary(Of Integer, strParam)
        Dim tmpString As String()

        If sProg = "" Then
            ' -1 is never 0, so StartFile skips the stored and file-type defaults. Unless -1 is a
            ' key of gEmulList, the file is then opened by the system.
            iEmuID = -1
        Else
            tmpString = Split(sProg, "\")

            If tmpString.Length >= 2 AndAlso IsNumeric(tmpString(1)) AndAlso gEmulList.ContainsKey(CInt(tmpString(1))) Then
                iEmuID = CInt(tmpString(1))
                ' The recorded argument string becomes a single active parameter. StartFile
                ' expands its <$FILEPATH$>, <$PATH_ONLY$> and <$UseTempFile$> tokens again.
                Params.Add(1, New strParam(ChronicList.GetCacheValue(ChronicList.CurrentRow.Index, "tParam"), True, 1))
            End If
        End If

        ' The start uses the IDs of SelectedItem.
        StartFile(SelectedItem.Mainfile_ID, SelectedItem.C64Files_ID, iEmuID, Params)
    End Sub

    Private Sub ChronicList_FetchContent(ByVal sender As Object, ByVal e As FetchEventArgs) Handles ChronicList.FetchContent
        If e.Column = "tProg" Then
            ' An empty tProg means the system opened the file, so PROFIL_SYSTEM is shown.
            If e.Value.ToString = "" Then
                e.Value = PROFIL_SYSTEM
            Else
                Dim tmpString As String() = Split(e.Value.ToString, "\")

                If gEmulList.ContainsKey(CInt(tmpString(1))) Then
                    e.Value = gEmulList(CInt(tmpString(1))).Name
                Else
                    ' A deleted emulator shows its type name and third field. Example: "2\7\3"
                    ' with emulator 7 gone shows "(" & EmuNames(2) & " - 3)".
                    e.Value = "(" & EmuNames(CInt(tmpString(0))) & " - " & tmpString(2) & ")"
                End If
            End If
        Else
            Dim FileTyp As FileType = CType(ChronicList.GetCacheValue(e.RowIndex, "iFiletype"), FileType)

            Select Case FileTyp
                ' Disc images and archives keep their text and icon unchanged.
                Case FileType.D64, FileType.D71, FileType.T64, FileType.G64, FileType.D81, FileType.LNX, FileType.Z64,
                     FileType.NIB, FileType.SFX, FileType.SDA, FileType.ARC
                    Exit Sub

                Case Else
                    If CBool(Config("UseC64FontInList").Value) Then
                        ' The text is uppercased only when the list uses the C64 font.
                        e.Value = e.Value.ToString.ToUpper
                    End If

                    ' The icon index is the file type's numeric value. PRG and P00 get no icon.
                    If FileTyp <> FileType.PRG AndAlso FileTyp <> FileType.P00 Then
                        e.IconIndex = CInt(FileTyp)
                    End If
            End Select
        End If
    End Sub

    Private Sub ChronicList_FetchFieldsProperties(ByVal Fields As System.Collections.Generic.Dictionary(Of String, SQLDataGrid.SqlField)) Handles ChronicList.FetchFieldsProperties
        ' Column setup is shared with the other lists through SetListColumns.
        SetListColumns(ChronicList, Fields)
    End Sub

    Private Sub ChronicList_FetchRowCount(ByVal sender As Object, ByRef RowCount As Integer) Handles ChronicList.FetchRowCount
        ' Without a search condition and with "new files" unchecked, the row count comes from
        ' FileManager.HistoryCount. Otherwise the passed-in RowCount stays as it is.
        If mtLastWhere.Length = 0 AndAlso Not mnuNewFiles.Checked Then RowCount = FileManager.HistoryCount
    End Sub

#End Region

End Class
