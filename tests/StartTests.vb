Imports System.Reflection
Imports System.Data.SQLite

''' <summary>
''' Starting files in an emulator with a profile's parameters, the SID player's toolbar and
''' files handed to the desktop's opener or Notepad. Each test opens its own archive of a D64 with three
''' programs, a SID with three tunes, a text file and a picture; the stand-ins log what they got.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Shared across the instances that xUnit creates, one per test, so each constructor run
    ''' numbers its folder start1, start2 and so on within one test run.
    ''' </summary>
    Private Shared Archives As Integer
    Private ReadOnly Folder As String
    Private ReadOnly StubBin As String = Path.GetFullPath(ProgramPath & "../../../stubs/bin/")
    Private ReadOnly LogPath As String = WorkPath & "stub.log"

    Public Sub New()
        ' Each test gets its own folder: the archive that is open stays in place.
        Archives += 1
        ' NewFolder deletes any folder of that name left from an earlier run, so the archive files
        ' below start fresh.
        Folder = NewFolder("start" & Archives)
        ' Three entries of type &H82, each with two data bytes. The names' "_" and "$" feed the
        ' name-expansion checks in the tests below.
        File.WriteAllBytes(Folder & "games.d64", D64({("GAME ONE", &H82, New Byte() {1, 8}), ("INTRO_2", &H82, New Byte() {1, 8}), ("MENU$", &H82, New Byte() {1, 8})}))
        ' A 134-byte SID header, with PSID fields at their standard offsets: version 2, data
        ' offset &H7C, 3 songs and start song 1.
        Dim Sid(133) As Byte
        Text.Encoding.ASCII.GetBytes("PSID").CopyTo(Sid, 0)
        Sid(5) = 2 : Sid(7) = &H7C : Sid(15) = 3 : Sid(17) = 1
        Text.Encoding.ASCII.GetBytes("Three Tunes").CopyTo(Sid, &H16)
        File.WriteAllBytes(Folder & "three.sid", Sid)
        File.WriteAllText(Folder & "readme.txt", "hello")
        ' Only four bytes, enough for a PNG entry whose file exists to be handed on.
        File.WriteAllBytes(Folder & "pic.png", {&H89, &H50, &H4E, &H47})
        ' Builds the database next to the test files, so each test's archive and its history rows
        ' stay apart.
        Dim DBPath As String = CreateNewDB(Folder & "Start.db", NewDBMode.NewDB_All, False)
        Using Connection As New SQLiteConnection("Data Source=" & DBPath)
            Connection.Open()
            ' Each row holds ID, file name, file type code and blocks free. tPath is built as
            ' Folder plus the name, so it points at the files written above.
            For Each Row In {({1, "games.d64", 1, 664}), ({2, "three.sid", 37, 3}), ({3, "readme.txt", 9, 0}), ({4, "pic.png", 16, 0})}
                Execute(Connection, "Insert into MainFiles (ID,tFileName,tPath,iFileType,iBlocksfree) values (@0,@1,@2,@3,@4)", Row(0), Row(1), Folder & Row(1), Row(2), Row(3))
            Next
            ' The SID's three tunes are separate C64 entries with iIndex 1 to 3. That is how
            ' choosing ID 5 later selects tune 2.
            For Each Row In {({1, 1, "GAME ONE", 1}), ({2, 1, "INTRO_2", 2}), ({3, 1, "MENU$", 3}), ({4, 2, "1-Three Tunes", 1}),
                             ({5, 2, "2-Three Tunes", 2}), ({6, 2, "3-Three Tunes", 3}), ({7, 3, "readme", 1}), ({8, 4, "pic", 1})}
                ' Row is passed as the ParamArray, so its four values become @0 to @3, and iSize
                ' is fixed at 1.
                Execute(Connection, "Insert into C64Files (ID,MainFiles_ID,tProgram,iIndex,iSize) values (@0,@1,@2,@3,1)", Row)
            Next
        End Using
        ' OpenDatabase is Private on frmMain, so it is reached by reflection on the program's
        ' thread, and it must report success before any test runs.
        Assert.True(UI(Function() CBool(CallPrivate(Main, "OpenDatabase", DBPath))))
    End Sub

    <Fact> Public Sub EveryProfileOfTheWizardsEmulatorStartsTheEntry()
        Dim Vice As strEmu = AddEmulator(Emutype.VICE)
        ' TempPath is pointed at an empty folder so the temporary copy 1.d64 can be found and
        ' read. The Finally block puts the old value back.
        Dim OldTempPath As String = Config("TempPath").Value
        Config("TempPath").Value = NewFolder("starttemp")
        Try
            Dim Image As String = Folder & "games.d64", TempImage As String = Config("TempPath").Value & "1.d64"
            ' Selects INTRO_2, the second entry, so a profile that names the entry expands it, for
            ' example to "intro*2".
            Choose(1, 2, FileType.D64)
            Dim Args As List(Of String) = Nothing
            ' Args is replaced by the whole log after each start. The assertion reads only its
            ' last six lines, one per profile, in the order of the keys.
            For Each Profil As Integer In Vice.Profils.Keys
                Args = StartAndLog(Sub() CallPrivate(Main, "mnuStart_Click", New ToolStripMenuItem With {.Name = Vice.ID & "\" & Profil}, EventArgs.Empty))
            Next
            Assert.Equal({"-autostart " & Image & ":intro*2 -VICIIdsize", "-autostart " & TempImage & " -VICIIdsize", "-8 " & Image & " -VICIIdsize",
                          "-1 " & Image & " -VICIIdsize", "-cartcrt " & Image & " -VICIIdsize", "-flipname " & Image & " -VICIIdsize"}, Args.Skip(Args.Count - 6).Select(Function(l) l.Split(vbTab(0))(2)))
            ' The temporary copy lists the chosen entry first.
            Assert.Equal("INTRO_2", Text.Encoding.ASCII.GetString(File.ReadAllBytes(TempImage), &H16605, 7))
            ' Each of the six starts counts once on the entry and writes one History row, with
            ' tProg stored as "1\" plus the emulator ID plus the program name.
            Assert.Equal("6", Query("Select iStartCount from C64Files where ID=2"))
            Assert.Equal("6", Query("Select count(*) from History where C64Files_ID=2 and tProg='1\" & Vice.ID & "\x64.exe'"))
            ' History keeps the profile's parameter template unexpanded, so the second row still
            ' holds its placeholders.
            Assert.Equal("<$UseTempFile$> -autostart ""<$FILEPATH$>""  -VICIIdsize", Query("Select tParam from History where ID=2"))
        Finally
            Config("TempPath").Value = OldTempPath
            ' gEmulList is shared by every test, so the emulator added here is removed even when
            ' an assertion fails.
            gEmulList.Remove(Vice.ID)
        End Try
    End Sub

    <Fact> Public Sub SidPlayerToolbarFollowsPlayNextPreviousPauseAndStop()
        Dim Player As strEmu = CreateDefaultSidplayer(ToolSidplayerPath, "", False)
        AddEmulToCol(gEmulList, Player)
        Try
            Choose(2, 5, FileType.SID)
            ' Entry 5 is tune 2 of three, so the start passes -o2.
            Assert.EndsWith("three.sid -o2", StartAndLog(Sub() CallPrivate(Main, "mnuStart_Click", New ToolStripMenuItem With {.Name = Player.ID & "\1"}, EventArgs.Empty)).Last)
            ' After a start, tbPlay's Tag is "P" and Stop and Next are enabled.
            Assert.Equal({" (2/3) - three.sid   ", "P", "True", "True"}, Toolbar("tbSong", "tbPlay", "tbStopSid", "tbNext"))
            Assert.EndsWith("three.sid -o3", StartAndLog(Sub() Tool("tbNext").PerformClick()).Last)
            Assert.Equal(" (3/3) - three.sid   ", Toolbar("tbSong")(0))
            Assert.EndsWith("three.sid -o2", StartAndLog(Sub() Tool("tbPrevious").PerformClick()).Last)
            ' Play, while a tune runs, sends -p and turns the button's Tag to "S".
            Assert.EndsWith("three.sid -p", StartAndLog(Sub() Tool("tbPlay").PerformClick()).Last)
            Assert.Equal({" (2/3) - three.sid   ", "S"}, Toolbar("tbSong", "tbPlay"))
            ' Stop sends -s and disables tbStopSid, and tbPlay stays at "S".
            Assert.EndsWith("three.sid -s", StartAndLog(Sub() Tool("tbStopSid").PerformClick()).Last)
            Assert.Equal({"S", "False"}, Toolbar("tbPlay", "tbStopSid"))
        Finally
            gEmulList.Remove(Player.ID)
        End Try
    End Sub

    <Fact> Public Sub PictureHomepageAndTextReachTheOpenerAndNotepad()
        Dim OldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", StubBin & Path.PathSeparator & OldPath)
        Try
            Choose(4, 8, FileType.PNG)
            ' Only the first two fields are compared: the program name and the file path.
            Assert.Equal("xdg-open" & vbTab & Folder & "pic.png", StartAndLog(Sub() Tool("tbStart").PerformClick()).Last.Split(vbTab(0)).Take(2).Aggregate(Function(a, b) a & vbTab & b))
            ' mnuPage is a WithEvents member, reached through its get_ property.
            Assert.StartsWith("xdg-open" & vbTab & "http://www.", StartAndLog(Sub() DirectCast(CallPrivate(Main, "get_mnuPage"), ToolStripMenuItem).PerformClick()).Last)
            Choose(3, 7, FileType.TXT)
            Assert.StartsWith("Notepad" & vbTab & Folder & "readme.txt", StartAndLog(Sub() Tool("tbStart").PerformClick()).Last)
        Finally
            Environment.SetEnvironmentVariable("PATH", OldPath)
        End Try
    End Sub

    <Fact> Public Sub ParametersExpandByTheirRules()
        Dim Ccs As strEmu = AddEmulator(Emutype.CCS), Vice As strEmu = AddEmulator(Emutype.VICE)
        Try
            ' CCS counts files from 0; <$path_only$> is the file's folder; "$" and "_" become "*"; a hidden
            ' SID player makes <$VSID_Console$> "-console".
            Assert.EndsWith(vbTab & Folder & "games.d64,2 " & Folder.TrimEnd("/"c) & " menu*" & If(GetBoolConfig("HideSideplayer"), " -console", ""),
                            StartWith(Ccs, 3, """<$filepath$>,<$c64fileindex$>""", """<$path_only$>""", "<$C64FileName$>", "<$VSID_Console$>"))
            ' VICE counts from 1, the first entry has no name, <$ShowWindow$> drops a later -console.
            Assert.Equal("x64" & vbTab & vbTab & "1", StartWith(Vice, 1, "<$C64FileIndex$>", "<$C64FileName$>", "<$ShowWindow$><$VSID_Console$>"))
            ' Unknown or unclosed parameters stop the start: no emulator, no history row.
            For Each Param As String In {"<$nothing$>", "-autostart <$filepath"}
                ' Counting before the start lets WaitFor notice the one message box that the
                ' fixture's answering thread records and closes.
                Dim Count As Integer = Messages.Count
                UI(Sub() Main.StartFile(1, 1, Vice.ID, Params(Param)))
                WaitFor(Function() Messages.Count > Count)
                Assert.StartsWith(If(Param.EndsWith(">"), "Unbekannter Parameter: <$nothing$>", "Unvollständiger Parameter: <$filepath"), Messages.Last)
            Next
            ' Only the two successful StartWith calls above left History rows; the rejected
            ' parameters added none.
            Assert.Equal("2", Query("Select count(*) from History"))
            ' A quote in the name is matched by "?", and the quoted argument holds.
            Using Connection As New SQLiteConnection(ConnectionPath)
                Connection.Open()
                ' In the SQL literal, VB's doubled quote becomes one double quote, so the stored
                ' name is SAY"HI.
                Execute(Connection, "Insert into C64Files (ID,MainFiles_ID,tProgram,iIndex,iSize) values (9,1,'SAY""HI',4,1)")
            End Using
            Assert.EndsWith(vbTab & "-autostart " & Folder & "games.d64:say?hi", StartWith(Vice, 9, "-autostart ""<$filepath$>:<$C64FileName$>"""))
        Finally
            gEmulList.Remove(Ccs.ID)
            gEmulList.Remove(Vice.ID)
        End Try
    End Sub

    <Fact> Public Sub AStartProfileThatIsGoneLeavesTheFileToTheDesktop()
        Dim Vice As strEmu = AddEmulator(Emutype.VICE)
        ' The D64 type's start program is shared state, so it is saved here and restored in
        ' Finally.
        Dim D64Type As FileProperty = FileTypes.GetFileProperty(FileType.D64), OldStart As String = D64Type.StartProgram
        Dim OldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", StubBin & Path.PathSeparator & OldPath)
        Try
            Choose(1, 1, FileType.D64)
            ' The file's own start, then its type's.
            D64Type.StartProgram = ""
            Using Connection As New SQLiteConnection(ConnectionPath)
                Connection.Open()
                Execute(Connection, "Update C64Files set tStartProg=@0 where ID=1", CreateStartParam(Emutype.VICE, Vice.ID, 99))
            End Using
            Assert.StartsWith("xdg-open" & vbTab, StartAndLog(Sub() Tool("tbStart").PerformClick()).Last)
            Using Connection As New SQLiteConnection(ConnectionPath)
                Connection.Open()
                ' The entry's own start is cleared, so the type's StartProgram, set next, is the
                ' one consulted.
                Execute(Connection, "Update C64Files set tStartProg=NULL where ID=1")
            End Using
            D64Type.StartProgram = CreateStartParam(Emutype.VICE, Vice.ID, 99)
            Assert.StartsWith("xdg-open" & vbTab, StartAndLog(Sub() Tool("tbStart").PerformClick()).Last)
        Finally
            D64Type.StartProgram = OldStart
            Environment.SetEnvironmentVariable("PATH", OldPath)
            gEmulList.Remove(Vice.ID)
        End Try
    End Sub

    Private Function StartWith(Emulator As strEmu, C64FileID As Integer, ParamArray Texts As String()) As String
        ' Returns the last log line, the one written for this start.
        Return StartAndLog(Sub() Main.StartFile(1, C64FileID, Emulator.ID, Params(Texts))).Last
    End Function

    Private Function Params(ParamArray Texts As String()) As Dictionary(Of Integer, strParam)
        ' Parameter IDs run from 1 in the order given, each with True as its second argument.
        Return Texts.Select(Function(t, i) New strParam(t, True, i + 1)).ToDictionary(Function(p) p.ID)
    End Function

    ''' <summary>
    ''' An emulator of the given type with its default profiles whose program is the stand-in emulator.
    ''' </summary>
    Private Function AddEmulator(EmulType As Emutype) As strEmu
        Dim Emulator As strEmu = CreateDefaultEmu(EmulType)
        ' Only the program path is replaced, so the default profiles of CreateDefaultEmu stay as
        ' they are.
        Emulator.Path = StubBin & "Emulator/x64.exe"
        UI(Sub() AddEmulToCol(gEmulList, Emulator))
        Return Emulator
    End Function

    ''' <summary>
    ''' The row a user selected in the C64 list (SelectedItem, set by the list's selection handler).
    ''' </summary>
    Private Sub Choose(MainID As Integer, C64ID As Integer, Type As FileType)
        UI(Sub()
               ' Sets the private field directly, without going through the list's selection
               ' handler. SetButtons then enables the toolbar for that selection.
               GetType(frmMain).GetField("SelectedItem", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Main, New ItemStructure With {.Mainfile_ID = MainID, .C64Files_ID = C64ID, .Type = Type})
               CallPrivate(Main, "SetButtons")
           End Sub)
    End Sub

    ''' <summary>
    ''' Runs Action on the program's thread and returns the stand-ins' log once a line was added.
    ''' </summary>
    Private Function StartAndLog(Action As Action) As List(Of String)
        Dim Lines As Integer = LogLines().Count
        UI(Action)
        WaitFor(Function() LogLines().Count > Lines, 20)
        Return LogLines()
    End Function

    Private Function LogLines() As List(Of String)
        Return If(File.Exists(LogPath), File.ReadAllLines(LogPath).ToList, New List(Of String))
    End Function

    Private Function Tool(Name As String) As ToolStripItem
        ' Toolbar items are WithEvents members, so their get_ getter is called by name.
        Return DirectCast(CallPrivate(Main, "get_" & Name), ToolStripItem)
    End Function

    ''' <summary>
    ''' tbSong's unrotated title, else the button's Tag (Play "S", Pause "P") or else its Enabled state.
    ''' </summary>
    Private Function Toolbar(ParamArray Names As String()) As String()
        ' Every name is read in one call on the program's thread. If Tag is Nothing, the Enabled
        ' state is returned as "True" or "False".
        Return UI(Function() Names.Select(Function(n) If(Tool(n).Tag, Tool(n).Enabled).ToString).ToArray)
    End Function

    Private Function Query(SQL As String) As String
        Using Connection As New SQLiteConnection(ConnectionPath)
            Connection.Open()
            ' GetValue's result is turned into text, so a count comes back as a string such as
            ' "6".
            Return GetValue(SQL, Connection).ToString
        End Using
    End Function

    Private Shared Sub Execute(Connection As SQLiteConnection, SQL As String, ParamArray Values As Object())
        Using Command As New SQLiteCommand(SQL, Connection)
            For i As Integer = 0 To Values.Length - 1
                ' The names @0, @1, … follow the order of Values, matching the placeholders in the
                ' SQL.
                Command.Parameters.AddWithValue("@" & i, Values(i))
            Next
            Command.ExecuteNonQuery()
        End Using
    End Sub

End Class
