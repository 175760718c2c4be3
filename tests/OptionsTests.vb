Imports System.Reflection
Imports System.Xml.Linq

''' <summary>
''' Start and exit (A2-A4): the first-start wizard sets the chosen emulator, the exit writes every
''' section of C64-Archiv.cfg and empties the temp folder, an old C64-Archiv.ini is taken over.
''' </summary>
Public Class StartExitTests

    ''' <summary>
    ''' Shows the welcome wizard, picks CCS64 with a path and closes it, then reads the resulting
    ''' emulator and start programs before restoring the global lists; the asserts come last, so a
    ''' failing assert cannot leave the changed emulators and start programs behind for later tests.
    ''' </summary>
    <Fact> Public Sub WizardSetsTheChosenEmulator()
        ' The wizard writes into the global gEmulList, so its entries are copied into a separate
        ' dictionary here and put back key by key after the wizard has run.
        Dim SavedEmulators As New Dictionary(Of Integer, strEmu)(gEmulList)
        ' Snapshot of every file type's start program keyed by its type, so any start program the
        ' wizard assigns can be reset afterwards.
        Dim SavedStart As Dictionary(Of FileType, String) = FileTypes.Types.Values.ToDictionary(Function(t) t.Type, Function(t) t.StartProgram)
        Dim Offered As New List(Of String)
        UI(Sub()
               Using Wizard As New frmWelcome
                   Wizard.Show()
                   ' The offered names are copied while the form is still open, because the Using
                   ' block disposes the wizard and its combo box.
                   Offered.AddRange(Wizard.cboEmus.Items.Cast(Of String))
                   ' The choice is only read back after Close, so the test relies on closing the
                   ' wizard to apply the selected emulator and path.
                   Wizard.cboEmus.SelectedItem = "CCS64"
                   Wizard.txtPath.Text = "/emu/ccs64.exe"
                   Wizard.Close()
               End Using
           End Sub)
        ' Single throws when there is no CCS emulator or more than one, so this line also checks
        ' that the wizard added exactly one.
        Dim CCS As strEmu = gEmulList.Values.Single(Function(e) e.EmulType = Emutype.CCS)
        Dim D64Start As String = FileTypes.GetFileProperty(FileType.D64).StartProgram
        Dim D71Start As String = FileTypes.GetFileProperty(FileType.D71).StartProgram
        ' Clearing and re-adding keeps the original keys, so emulator IDs referenced by the saved
        ' start programs still resolve.
        UI(Sub()
               gEmulList.Clear()
               For Each Emu In SavedEmulators
                   gEmulList.Add(Emu.Key, Emu.Value)
               Next
               For Each Start In SavedStart
                   FileTypes.GetFileProperty(Start.Key).StartProgram = Start.Value
               Next
           End Sub)

        ' A SID player is no standard emulator: it has no default profiles to give the file types.
        Assert.DoesNotContain(EmuNames(Emutype.SIDPLAYER), Offered)
        Assert.Equal("/emu/ccs64.exe", CCS.Path)
        ' The CCS emulator must come with exactly these two default profiles, in this order.
        Assert.Equal({"Autorun", "Attach"}, CCS.Profils.Values.Select(Function(p) p.Name))
        ' The D64 start program must equal the start string built for this CCS emulator's ID with
        ' profile number 1.
        Assert.Equal(CreateStartParam(Emutype.CCS, CCS.ID, 1), D64Start)
        ' D71 images go to VICE's autostart, which the wizard registers beside CCS64.
        Assert.StartsWith(CInt(Emutype.VICE) & "\", D71Start)
    End Sub

    ''' <summary>
    ''' The exit handlers must save every settings section and remove both files and subfolders from
    ''' the temp folder; a fresh read of the saved file must then restore a changed value.
    ''' </summary>
    <Fact> Public Sub ExitWritesSettingsAndEmptiesTempFolder()
        ' The temp folder gets a subfolder and a file, so emptying it must delete directories as
        ' well as files.
        Dim Temp As String = NewFolder("exit") & "Archiv-Temp" & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Temp & "unpacked")
        File.WriteAllText(Temp & "game.prg", "")
        Dim OldTemp As String = Config("TempPath").Value
        ' Deleting the settings file first means the later load can only succeed if the exit
        ' handlers wrote it anew.
        File.Delete(WorkPath & "C64-Archiv.cfg")
        UI(Sub()
               Config("TempPath").Value = Temp
               Config("CacheLimit").Value = "800"
               ' The two private handlers are called in the order the form raises them on closing:
               ' FormClosing, then FormClosed.
               CallPrivate(Main, "frmMain_FormClosing", Main, New FormClosingEventArgs(CloseReason.UserClosing, False))
               CallPrivate(Main, "frmMain_FormClosed", Main, New FormClosedEventArgs(CloseReason.UserClosing))
               ' TempPath is put back inside the same UI call, after the handlers have used the
               ' test folder.
               Config("TempPath").Value = OldTemp
           End Sub)
        ' The root of the written file must hold exactly these eight sections, in this order.
        Assert.Equal({"Databases", "Filetypes", "Folders", "Main", "Lists", "Programs", "Filters", "Windows"},
                     XDocument.Load(WorkPath & "C64-Archiv.cfg").Root.Elements.Select(Function(e) e.Name.LocalName))
        ' GetFileSystemEntries lists files and directories, so an empty result means both game.prg
        ' and the unpacked folder are gone while the temp folder itself remains.
        Assert.Empty(Directory.GetFileSystemEntries(Temp))
        ' The next start reads it back, as Sub Main does.
        UI(Sub()
               ' Setting 500 before clearing and reading proves that the 800 seen afterwards comes
               ' from the file and not from memory.
               Config("CacheLimit").Value = "500"
               ClearSettings()
               Assert.True(CallPrivate(GetType(modMain), "ReadXMlFile"))
           End Sub)
        Assert.Equal("800", Config("CacheLimit").Value)
    End Sub

    ''' <summary>
    ''' Imports an old ini into the settings, captures the imported values, then restores the
    ''' previous settings from a file saved beforehand, so the test leaves the configuration as it
    ''' found it.
    ''' </summary>
    <Fact> Public Sub OldIniIsTakenOver()
        Dim Ini As String = NewFolder("ini") & "C64-Archiv.ini"
        ' Written in code page 1252, so the umlaut in the filter name has to survive the encoding
        ' the ini reader uses.
        File.WriteAllLines(Ini, {"[MAIN]", "FontSize=9", "RefreshC64Files=1", "SkipZipSize=30",
                                 "Database=C:\Archiv\Old.db", "Database2=C:\Archiv\Games.db", "Dialog=C:\Games\",
                                 "FilterName1=Disks für Spiele", "FilterDef1=IFILETYPE!@!=!@!1!@!AND@@@TFILE!@!( )!@!hero!@!OR",
                                 "[EMULATORS]", "EmulName1=VICE", "EmulType1=1", "EmulPath1=C:\Vice\x64.exe", "EmulAktiv1=True",
                                 "EmulName2=CCS", "EmulType2=2", "EmulPath2=C:\CCS\ccs64.exe", "EmulAktiv2=False",
                                 "[PROFILS]", "ProfilCount=2",
                                 "ProfilEmul1=1", "ProfilName1=Autostart", "ProfilAktiv1=True", "ProfilOptions1=-autostart usetempfile.d64=@=1@@@-warp=@=0",
                                 "ProfilEmul2=2", "ProfilName2=Run", "ProfilAktiv2=False", "ProfilOptions2=-run=@=1",
                                 "[EXTENSIONS]", ".D64=1", ".T64=2"}, Text.Encoding.GetEncoding(1252))
        ' The current settings are saved and read back afterwards, as Sub Main reads them.
        UI(Sub()
               ' The current settings are saved first; the later ReadXMlFile call reloads them
               ' after the ini values have been captured.
               Assert.True(SaveXMlFile())
               ClearSettings()
               ' ReadIniFile takes its path from the private shared field tOldIniPath, so the
               ' field is pointed at the test ini by reflection.
               GetType(modMain).GetField("tOldIniPath", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Ini)
               CallPrivate(GetType(modMain), "ReadIniFile")
           End Sub)
        ' All imported values are read into strings here, before ClearSettings and ReadXMlFile
        ' replace them.
        Dim Databases As String = String.Join(";", Config.Databases.Values.Cast(Of String)), DBPath As String = Config("DBPath").Value
        Dim Emulators As String = String.Join(";", gEmulList.Values.Select(Function(e) e.Name & ":" & e.Path & ":" & e.Aktiv & ":" &
                                  String.Join(",", e.Profils.Values.Select(Function(p) p.Name & ":" & p.Aktiv & ":" & String.Join(" ", p.Params.Values.Select(Function(x) x.Param & "=" & x.Aktiv))))))
        Dim Starts As String = FileTypes.GetFileProperty(FileType.D64).StartProgram & ";" & FileTypes.GetFileProperty(FileType.T64).StartProgram
        Dim Filter As clsFilter = CType(Config.Filters.GetByIndex(0), clsFilter)
        Dim Settings As String = Config("PreviewFontSize").Value & ";" & Config("RefreshExistingFiles").Value & ";" & Config("MaxZipSize").Value & ";" & Config("ImportFolder").Value
        UI(Sub()
               ClearSettings()
               Assert.True(CallPrivate(GetType(modMain), "ReadXMlFile"))
           End Sub)

        ' The database list comes out with Games.db before Old.db, unlike the ini order, and
        ' Old.db from the plain Database key also becomes DBPath.
        Assert.Equal("C:\Archiv\Games.db;C:\Archiv\Old.db", Databases)
        Assert.Equal("C:\Archiv\Old.db", DBPath)
        ' The ini options string is split at "@@@" into parameters and at "=@=" into a parameter
        ' and its 1/0 flag: "-autostart usetempfile.d64=@=1@@@-warp=@=0" becomes "-autostart
        ' <$UseTempFile$>.d64" active and "-warp" inactive.
        Assert.Equal("VICE:C:\Vice\x64.exe:True:Autostart:True:-autostart <$UseTempFile$>.d64=True -warp=False;" &
                     "CCS:C:\CCS\ccs64.exe:False:Run:False:-run=True", Emulators)
        ' The old keys map to new names: FontSize to PreviewFontSize, RefreshC64Files to
        ' RefreshExistingFiles, SkipZipSize to MaxZipSize and Dialog to ImportFolder.
        Assert.Equal("9;1;30;C:\Games\", Settings)
        ' Extension .D64=1 points at VICE (type 1) and .T64=2 at CCS (type 2); the emulator ID
        ' part is matched by any digits.
        Assert.Matches("^1\\\d+\\1;2\\\d+\\1$", Starts)
        Assert.Equal("Disks für Spiele", Filter.Name)
        ' The filter definition is split at "@@@" into items and at "!@!" into field, comparison,
        ' value and join: type 1 becomes D64, "( )" becomes the Enthalten comparison, "hero" is
        ' upper-cased, and the first item gets an empty join.
        Assert.Equal({":iFiletype:=:D64", "or:tFilename:" & FilterCompare(FilterCondition.Enthalten) & ":HERO"},
                     Filter.Items.Values.Select(Function(i) i.Join & ":" & i.Field & ":" & i.Compare & ":" & i.Value))
    End Sub

End Class

''' <summary>
''' frmOptions raises each change with the contract of frmMain.OptionsForm_OptionsChanged,
''' deleting an emulator clears the file types' start programs, a language file is read and applied.
''' </summary>
Public Class OptionsTests

    ''' <summary>
    ''' Changes eight options through the dialog and checks both the raised OptionsChanged events
    ''' and their effects on the main window, then restores the saved values.
    ''' </summary>
    <Fact> Public Sub OptionsTakeEffectThroughOptionsChanged()
        UI(Function() CallPrivate(Main, "OpenDatabase", CreateNewDB(NewFolder("options") & "Options.db", NewDBMode.NewDB_All, False)))
        Dim Keys() As String = {"TempPath", "UseCacheLimit", "CacheLimit", "Toolbar", "SearchControls", "HideSideplayer", "C64Font", "UseC64FontInList"}
        Dim Saved As Dictionary(Of String, String) = Keys.ToDictionary(Function(k) k, Function(k) Config(k).Value)
        ' The old temp path ends in an Archiv-Temp folder; the new one is a bare folder, and the
        ' asserts expect an Archiv-Temp folder to be created beneath it.
        Dim OldTemp As String = NewFolder("oldtemp") & "Archiv-Temp" & Path.DirectorySeparatorChar, NewTemp As String = NewFolder("newtemp")
        Directory.CreateDirectory(OldTemp)
        UI(Sub() Config("TempPath").Value = OldTemp)

        Dim Raised As New List(Of String), FontName As String = Nothing
        ' Nothing in OptionParam or Value is recorded as "-", so a missing argument can be told
        ' apart from an empty string.
        Dim Record As frmOptions.OptionsChangedEventHandler = Sub(s, e) Raised.Add(e.OptionTyp.ToString & ":" & If(e.OptionParam, "-").ToString & ":" & If(e.Value, "-").ToString)
        Answer("frmOptions", Function(f)
                                 With DirectCast(f, frmOptions)
                                     AddHandler .OptionsChanged, Record
                                     .txtTempPath.Text = NewTemp
                                     .chkCacheLimit.Checked = True
                                     .numCacheLimit.Value = 1234
                                     .chkToolbar.Checked = False
                                     .lstSearch.SetItemChecked(.lstSearch.Items.Cast(Of ComboItem).ToList.FindIndex(Function(i) i.Key = "Path"), False)
                                     ' Toggling instead of setting a fixed value guarantees a
                                     ' change whatever the saved setting is.
                                     .chkHideSidplayer.Checked = Not .chkHideSidplayer.Checked
                                     .chkC64FontInList.Checked = True
                                     ' First throws if the combo box has no font other than the
                                     ' current one, so the test needs at least two fonts.
                                     FontName = .cboFont.Items.Cast(Of String).First(Function(n) n <> Config("C64Font").Value)
                                     .cboFont.SelectedItem = FontName
                                     .cmdOK.PerformClick()
                                 End With
                                 Return True
                             End Function)
        UI(Sub() CallPrivate(Main, "DoCommand", "OPTIONS"))
        ' The handler is removed from the form kept in the OptionsForm field, since that instance
        ' outlives the dialog.
        RemoveHandler Member(Of frmOptions)("OptionsForm").OptionsChanged, Record
        Dim TempPath As String = Config("TempPath").Value, CacheLimit As Integer = UI(Function() Member(Of SQLDataGrid)("C64FileList").CacheLimit)
        Dim Toolbar As Boolean = UI(Function() Main.tlbMain.Visible), PathSearch As Boolean = UI(Function() Main.splitSidebar.Panel2.Controls("lblPath").Visible)
        Dim PlayerChanged As Boolean = CBool(GetType(frmMain).GetField("mfPlayerWindowModeChanged", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main))
        Dim ListFont As String = UI(Function() Member(Of SQLDataGrid)("C64FileList").Columns("tProgram").DefaultCellStyle.Font.Name)
        UI(Sub()
               For Each Key As String In Keys
                   Config(Key).Value = Saved(Key)
               Next
               ' After the saved values are written back, SetView and ArrangeSearchControls
               ' reapply them to the toolbar and search controls.
               CallPrivate(Main, "SetView", "Toolbar")
               CallPrivate(Main, "ArrangeSearchControls")
           End Sub)

        ' The recorded events are compared in full and in order, so an extra, missing or reordered
        ' event fails the test.
        Assert.Equal({"DB:TempPath:" & NewTemp, "DB:UseCacheLimit:-", "Miscellaneous:-:-", "Main:Toolbar:0", "Main::-", "Preview:-:-"}, Raised)
        Assert.StartsWith(NewTemp, TempPath)
        Assert.True(Directory.Exists(TempPath) AndAlso TempPath.Contains("Archiv-Temp"))
        Assert.Equal(1234, CacheLimit)
        Assert.False(Toolbar)
        Assert.False(PathSearch)
        Assert.True(PlayerChanged)
        Assert.Equal(FontName, ListFont)
    End Sub

    ''' <summary>
    ''' Adds a HOXS emulator bound to the CRT start program, deletes the emulator through the dialog
    ''' opened on its second profile, and checks that the emulator, its list row and the CRT start
    ''' program are all gone.
    ''' </summary>
    <Fact> Public Sub DeletingAnEmulatorClearsStartPrograms()
        Dim Emu As strEmu = CreateDefaultEmu(Emutype.HOXS)
        Dim OldStart As String = FileTypes.GetFileProperty(FileType.CRT).StartProgram
        UI(Sub()
               AddEmulToCol(gEmulList, Emu)
               ' Profile 2 is used so the dialog can be opened on a profile that is not the first.
               FileTypes.GetFileProperty(FileType.CRT).StartProgram = CreateStartParam(Emutype.HOXS, Emu.ID, 2)
               ' ShowProfiles refills lvProfils, which must contain the new emulator's rows before
               ' the context menu can target one.
               CallPrivate(Main, "ShowProfiles")
           End Sub)

        ' Opened from the emulator list's context menu on the emulator's second profile, the
        ' dialog shows that profile; the user deletes its emulator.
        Dim Selected As String = Nothing, Raised As New List(Of Options)
        Dim Record As frmOptions.OptionsChangedEventHandler = Sub(s, e) Raised.Add(e.OptionTyp)
        Answer("frmOptions", Function(f)
                                 With DirectCast(f, frmOptions)
                                     AddHandler .OptionsChanged, Record
                                     ' The selected node's path is taken before moving up, to
                                     ' check which profile the dialog opened on.
                                     Selected = .tvEmul.SelectedNode.FullPath
                                     ' Selecting the parent node makes the delete act on the
                                     ' emulator instead of the profile.
                                     .tvEmul.SelectedNode = .tvEmul.SelectedNode.Parent
                                     .cmdDelete.PerformClick()
                                     .cmdOK.PerformClick()
                                 End With
                                 Return True
                             End Function)
        UI(Sub()
               ' The row is matched by emulator ID in the second column and profile number "2" in
               ' the third.
               Dim Item As ListViewItem = Main.lvProfils.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = Emu.ID.ToString AndAlso i.SubItems(2).Text = "2")
               Item.Selected = True
               CallPrivate(Main, "popEdit_Click", Main, EventArgs.Empty)
           End Sub)
        RemoveHandler Member(Of frmOptions)("OptionsForm").OptionsChanged, Record
        Dim CRTStart As String = FileTypes.GetFileProperty(FileType.CRT).StartProgram
        Dim Listed As Boolean = UI(Function() Main.lvProfils.Items.Cast(Of ListViewItem).Any(Function(i) i.SubItems(1).Text = Emu.ID.ToString))
        UI(Sub() FileTypes.GetFileProperty(FileType.CRT).StartProgram = OldStart)

        Assert.Equal(Emu.Name & " (" & EmuNames(Emutype.HOXS) & ")\" & Emu.Profils(2).Name, Selected)
        Assert.Contains(Options.Emul, Raised)
        Assert.False(gEmulList.ContainsKey(Emu.ID))
        Assert.False(Listed)
        ' Deleting the emulator leaves the CRT start program as an empty string, not Nothing.
        Assert.Equal("", CRTStart)
    End Sub

    ''' <summary>
    ''' Switches to English.lng through the dialog, checks that menu texts and TranslateText follow,
    ''' then reverts with ChangeLanguage("").
    ''' </summary>
    <Fact> Public Sub LanguageFileIsReadAndApplied()
        Dim Raised As New List(Of String)
        Dim Record As frmOptions.OptionsChangedEventHandler = Sub(s, e) Raised.Add(e.OptionTyp.ToString & ":" & e.Value.ToString)
        Answer("frmOptions", Function(f)
                                 With DirectCast(f, frmOptions)
                                     AddHandler .OptionsChanged, Record
                                     .cboLanguage.SelectedItem = .cboLanguage.Items.Cast(Of ComboItem).First(Function(i) i.Key = "English.lng")
                                     .cmdOK.PerformClick()
                                 End With
                                 Return True
                             End Function)
        UI(Sub() CallPrivate(Main, "DoCommand", "OPTIONS"))
        RemoveHandler Member(Of frmOptions)("OptionsForm").OptionsChanged, Record
        ' TranslateText must map the German "oder" to "or" once the English file is loaded.
        Dim Texts As String = UI(Function() Main.mnuFile.Text & ";" & Main.mnuOpenDB.Text & ";" & TranslateText("oder") & ";" & Config("LanguageFile").Value)
        UI(Sub() CallPrivate(Main, "ChangeLanguage", ""))

        Assert.Equal({"Lang:English.lng"}, Raised)
        Assert.Equal("File;Open database;or;English.lng", Texts)
        ' Calling ChangeLanguage with an empty name must bring back the German menu text.
        Assert.Equal("Datei", UI(Function() Main.mnuFile.Text))
    End Sub

End Class
