Imports System.Data.SQLite
Imports System.IO.Compression
Imports System.Reflection

''' <summary>
''' The per-file commands of the Bearbeiten menu (properties, Basic/Hex view, delete, copy,
''' move, extract, compare, open path, clipboard), each started through frmMain.DoCommand as the menu
''' does, on a new database of its own with files made here; plus the rules of the viewer.
''' </summary>
Public Class FileCommandTests

    Private ReadOnly Folder As String
    Private Shared ReadOnly Hello As Byte() = Basic(&H801, {10, &H99, 34, &H93, 72, 69, 76, 76, 79, 34}, {20, &H89, 32, 49, 48})
    Private Shared ReadOnly Other As Byte() = Basic(&H801, {10, &H99, 34, 79, 84, 72, 69, 82, 34})

    Public Sub New()
        Folder = NewFolder("commands" & Guid.NewGuid.ToString("N").Substring(0, 6))
        Assert.True(UI(Function() CBool(CallPrivate(Main, "OpenDatabase", CreateNewDB(Folder & "Archiv.db", NewDBMode.NewDB_All, False)))))
        Directory.CreateDirectory(Folder & "files")
        Folder &= "files" & Path.DirectorySeparatorChar
        File.WriteAllBytes(Folder & "hello.prg", Hello)
        File.WriteAllBytes(Folder & "game.d64", D64({("HELLO", &H82, Hello), ("OTHER", &H82, Other), ("NOTES", &H81, Text.Encoding.ASCII.GetBytes("LINE ONE" & vbCr & "LINE TWO" & vbCr))}))
        File.WriteAllBytes(Folder & "tape.t64", T64(("TAPE", Hello), ("LATER", Other), ("FIRST", Basic(&H801, {10, &H80}))))
        Using Archive As New ZipArchive(File.Create(Folder & "arch.zip"), ZipArchiveMode.Create)
            Using Entry As Stream = Archive.CreateEntry("inner/hello2.prg").Open
                Entry.Write(Hello, 0, Hello.Length)
            End Using
        End Using
        AddFile("hello.prg", FileType.PRG, "", "hello.PRG")
        AddFile("game.d64", FileType.D64, "", "HELLO.PRG", "OTHER.PRG", "NOTES.SEQ")
        AddFile("tape.t64", FileType.T64, "", "TAPE.PRG", "LATER.PRG", "FIRST.PRG")
        AddFile("arch.zip", FileType.PRG, "inner\hello2.prg", "hello2.PRG")
        ' A temp folder of the run's own, as the options set it: other programs empty the shared one.
        If Not Config("TempPath").Value.StartsWith(WorkPath) Then UI(Sub() CallPrivate(Main, "CreateTempPath", WorkPath))
        ShowLists()
    End Sub

    ''' <summary>
    ''' Shows the rows written since the database was opened, as after an import.
    ''' </summary>
    Private Shared Sub ShowLists()
        UI(Sub()
               Main.FileManager.CountFiles()
               Member(Of SQLDataGrid)("MainFileList").Requery(False)
               Member(Of SQLDataGrid)("C64FileList").Requery(False)
               CallPrivate(Main, "BuildMainFileList", 7)
           End Sub)
        WaitFor(Function() UI(Function() Member(Of SQLDataGrid)("MainFileList").DataCount = Main.FileManager.MainFilesCount AndAlso Member(Of SQLDataGrid)("C64FileList").DataCount = Main.FileManager.C64Count), 15)
    End Sub

    <Fact> Public Sub PropertiesRenameTheFileOnDiskAndInTheDatabase()
        SelectRows("MainFileList", "tFilename", "hello.prg")
        Dim Dialog As Form = Opened("frmFile", Sub() CallPrivate(Main, "DoCommand", "DETAILS"))
        UI(Sub()
               Dialog.Controls.Find("txtFile", True)(0).Text = "renamed"
               Click(Dialog, "cmdOK")
           End Sub)
        WaitFor(Function() OpenForm("frmFile") Is Nothing)
        Assert.False(File.Exists(Folder & "hello.prg"))
        Assert.Equal(Hello, File.ReadAllBytes(Rows("Select tPath From MainFiles where tFileName='renamed.prg'").Single))
    End Sub

    <Fact> Public Sub C64PropertiesStoreMemoProfileAndAParameterFromTheCatalogue()
        My.Computer.FileSystem.CopyDirectory(ProgramPath & "Param", WorkPath & "Param", True)
        Dim Emu As strEmu = UI(Function() CreateDefaultEmu(Emutype.VICE))
        Emu.Path = Path.GetFullPath(Path.Combine(ProgramPath, "..", "..", "..", "stubs", "bin", "Emulator", "x64.exe"))
        UI(Sub() AddEmulToCol(gEmulList, Emu))
        Try
            SelectRows("C64FileList", "tProgram", "OTHER")
            Dim Properties As Form = Opened("frmC64File", Sub() CallPrivate(Main, "DoCommand", "DETAILS"))
            UI(Sub()
                   Properties.Controls.Find("txtMemo", True)(0).Text = "Mein Spiel"
                   Dim Profiles As ComboBox = DirectCast(Properties.Controls.Find("cboProfils", True)(0), ComboBox)
                   ' Profile 2 is chosen first, and the grid has the focus when profile 1 is chosen.
                   Profiles.SelectedItem = Profiles.Items.Cast(Of ComboItem).First(Function(Item) Item.Key = CreateStartParam(Emutype.VICE, Emu.ID, 2))
                   Dim Grid As DataGridView = DirectCast(Properties.Controls.Find("dvParams", True)(0), DataGridView)
                   Grid.Focus()
                   Grid.CurrentCell = Grid(1, 0)
                   Profiles.SelectedItem = Profiles.Items.Cast(Of ComboItem).First(Function(Item) Item.Key = CreateStartParam(Emutype.VICE, Emu.ID, 1))
                   ' The focus leaves the grid, as a click on a button takes it.
                   Properties.Controls.Find("cmdStart", True)(0).Focus()
               End Sub)
            Dim ParamDialog As Form = Opened("frmParam", Sub() Click(Properties, "cmdNewPos"))
            Dim Catalogue As Form = Opened("frmSelectParam", Sub() Click(ParamDialog, "cmdParam"))
            UI(Sub()
                   ' The VICE catalogue is chosen for the emulator; its entries are listed.
                   Assert.Equal("Vice", Catalogue.Controls.Find("cboParams", True)(0).Text)
                   Dim Entries As ListView = DirectCast(Catalogue.Controls.Find("lvParams", True)(0), ListView)
                   Assert.Equal(File.ReadAllLines(WorkPath & "Param/Vice.prm").Length, Entries.Items.Count)
                   Entries.Items.Cast(Of ListViewItem).First(Function(Item) Item.SubItems(1).Text = "-warp").Selected = True
                   Click(Catalogue, "cmdOK")
               End Sub)
            WaitFor(Function() UI(Function() ParamDialog.Controls.Find("cboParam", True)(0).Text = "-warp"))
            UI(Sub() Click(ParamDialog, "cmdOK"))
            ' The row is added once frmParam's ShowDialog has returned; a Start before that would miss it.
            WaitFor(Function() UI(Function() DirectCast(Properties.Controls.Find("dvParams", True)(0), DataGridView).Rows.Cast(Of DataGridViewRow).Any(Function(Row) CStr(Row.Cells(2).Value) = "-warp")))
            Main.BeginInvoke(Sub() Click(Properties, "cmdStart"))
            WaitFor(Function() File.Exists(WorkPath & "stub.log") AndAlso File.ReadAllText(WorkPath & "stub.log").Contains("-warp"))
            UI(Sub() Click(Properties, "cmdOK"))
            WaitFor(Function() OpenForm("frmC64File") Is Nothing)
            Assert.Equal({"Mein Spiel|1\" & Emu.ID & "|" & String.Join("@@@", Emu.Profils(1).Params.Values.Select(Function(Param) Param.Param & "=@=" & CInt(Param.Aktiv))) & "@@@-warp=@=-1"},
                         Rows("Select tMemo,tStartProg,tStartParam From C64Files where tProgram='OTHER'"))
        Finally
            UI(Sub() gEmulList.Remove(Emu.ID))
        End Try
    End Sub

    <Fact> Public Sub BasicAndHexViewShowAProgramReadFromTheDiskImage()
        Dim Viewer As Form = ShowViewer("HELLO")
        UI(Sub()
               Assert.Equal("10 PRINT""{CLR}HELLO""" & vbCrLf & "20 GOTO 10", Viewer.Controls.Find("txtBasic", True)(0).Text)
               Click(Viewer, "optHex")
               Assert.Equal("0801:", HexRow(Viewer, 0)(0))
               Assert.Equal(Hello.Skip(2).Take(16).Select(Function(b) b.ToString("X2")), HexRow(Viewer, 0).Skip(1).Take(16))
               Viewer.Close()
           End Sub)
        Viewer = ShowViewer("NOTES")
        UI(Sub()
               Assert.Equal("LINE ONE" & Environment.NewLine & "LINE TWO" & Environment.NewLine, Viewer.Controls.Find("txtBasic", True)(0).Text)
               Viewer.Close()
           End Sub)
        ' Another database numbers its programs anew: there OTHER has the number HELLO had here.
        Assert.True(UI(Function() CBool(CallPrivate(Main, "OpenDatabase", CreateNewDB(Folder & "Second.db", NewDBMode.NewDB_All, False)))))
        AddFile("game.d64", FileType.D64, "", "HELLO.PRG", "OTHER.PRG")
        ShowLists()
        Viewer = ShowViewer("OTHER")
        UI(Sub()
               Assert.Equal("10 PRINT""OTHER""", Viewer.Controls.Find("txtBasic", True)(0).Text)
               Viewer.Close()
           End Sub)
    End Sub

    <Fact> Public Sub DetokenizerReadsTheDialectOfTheLoadAddress()
        ' BASIC V2: tokens outside quotes, control names and shifted letters inside, codes without
        ' a keyword as {unknown}.
        Assert.Equal("10 PRINT""{RVON}a{F1}"";{pi}{unknown}", Listing(Basic(&H801, {10, &H99, 34, 18, &HC1, &H85, 34, 59, &HFF, &HCC})))
        ' BASIC 7.0 at $1C01: single-byte tokens up to $FD and the $CE and $FE pairs.
        Assert.Equal("10 ELSE BANK 1:X=POT(1):{unknown}", Listing(Basic(&H1C01, {10, &HD5, 32, &HFE, 2, 32, 49, 58, 88, &HB2, &HCE, 2, 40, 49, 41, 58, &HFE, &H27})))
        ' BASIC 4.0+ of the CBM-II at $0003.
        Assert.Equal("10 CONCAT INSTR", Listing(Basic(3, {10, &HCC, 32, &HE8})))
    End Sub

    <Fact> Public Sub HexViewSkipsTheHeaderAndShowsTextBytes()
        ' A P00 file: 26 bytes of header, then load address $C000 and 20 bytes of data.
        Dim Data As Byte() = {&H41, 1, &H85, &HA0, &HB0, &HC1, 0, &H7A, 9, 10, 11, 12, 13, 14, 15, 16, &H31, &H32, &H33, &H34}
        Dim P00 As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("C64File" & vbNullChar & "DATA".PadRight(18, vbNullChar)))
        P00.AddRange({0, &HC0})
        P00.AddRange(Data)
        File.WriteAllBytes(Folder & "data.p00", P00.ToArray)
        Dim Viewer As New frmViewer(New FileSearchInfo(Folder & "data.p00", "data.p00", "") With {.FileTyp = FileType.P00}, Folder & "data.p00")
        UI(Sub()
               Viewer.Show()
               Dim View As DataGridView = DirectCast(Viewer.Controls.Find("dView", True)(0), DataGridView)
               Assert.Equal(2, View.RowCount)
               ' The text column is asked first here, as the grid may do.
               Assert.StartsWith(String.Join(vbTab, {"A", ".", ".", "?", ".", "?", ".", "z"}), CStr(View.Rows(0).Cells("ASCII").Value))
               Assert.Equal({"C000:", "41", "01", "85", "A0", "B0", "C1", "00", "7A"}, HexRow(Viewer, 0).Take(9))
               Assert.Equal({"C010:", "31", "32", "33", "34", Nothing}, HexRow(Viewer, 1).Take(6))
               Viewer.Close()
           End Sub)
        ' Past 64 KB the last row of the first block of the file runs on into the second.
        P00.AddRange(Enumerable.Range(0, 70000).Select(Function(i) CByte(i Mod 251)))
        File.WriteAllBytes(Folder & "data.p00", P00.ToArray)
        Viewer = New frmViewer(New FileSearchInfo(Folder & "data.p00", "data.p00", "") With {.FileTyp = FileType.P00}, Folder & "data.p00")
        UI(Sub()
               Viewer.Show()
               Assert.Equal(Enumerable.Range(4095 * 16 - 20, 16).Select(Function(i) CByte(i Mod 251).ToString("X2")), HexRow(Viewer, 4095).Skip(1).Take(16))
               Viewer.Close()
           End Sub)
    End Sub

    <Fact> Public Sub DeleteRemovesRowsAndOnRequestTheFile()
        SelectRows("MainFileList", "tFilename", "tape.t64")
        Delete("optDB")
        Assert.Empty(Rows("Select ID From MainFiles where tFileName='tape.t64'"))
        Assert.True(File.Exists(Folder & "tape.t64"))
        SelectRows("MainFileList", "tFilename", "hello.prg")
        Delete("optDBandPC")
        Assert.Empty(Rows("Select ID From MainFiles where tFileName='hello.prg'"))
        Assert.False(File.Exists(Folder & "hello.prg"))
        ' A program of a disk image goes alone, after the question is answered.
        SelectRows("C64FileList", "tProgram", "OTHER")
        UI(Sub() CallPrivate(Main, "DoCommand", "DELETE"))
        Assert.Equal({"HELLO", "NOTES"}, Rows("Select tProgram From C64Files as C, MainFiles as F where C.MainFiles_ID=F.ID and tFileName='game.d64' order by tProgram"))
        Assert.Empty(Rows("Select ID From C64Files where MainFiles_ID not in (Select ID From MainFiles)"))
        ' A start of the chronicle, deleted without a question while the list has the focus.
        Using Connection As New SQLiteConnection(ConnectionPath)
            Connection.Open()
            Call New SQLiteCommand("Insert into History (MainFiles_ID,C64Files_ID,tProg,tsStarted) Select MainFiles_ID,ID,'x64',DateTime('now') From C64Files where tProgram='HELLO'", Connection).ExecuteNonQuery()
        End Using
        UI(Sub()
               Main.FileManager.CountFiles()
               Member(Of SQLDataGrid)("ChronicList").Requery(False)
               CallPrivate(Main, "ToggleView", GetViewText(View.Chronic))
               CallPrivate(Main, "BuildMainFileList", 4)
           End Sub)
        WaitFor(Function() UI(Function() {"MainFileList", "C64FileList", "ChronicList"}.All(Function(Name) Not Member(Of SQLDataGrid)(Name).IsLoading)))
        SelectRows("ChronicList", "tProgram", "HELLO")
        UI(Sub()
               Member(Of SQLDataGrid)("ChronicList").Focus()
               CallPrivate(Main, "DoCommand", "DELETE")
           End Sub)
        WaitFor(Function() UI(Function() {"MainFileList", "C64FileList", "ChronicList"}.All(Function(Name) Not Member(Of SQLDataGrid)(Name).IsLoading)))
        UI(Sub()
               ' The views as they were: the chronicle took the place of the main list.
               CallPrivate(Main, "ToggleView", GetViewText(View.Chronic))
               If Config("Active_Mainlist").Value = "0" Then CallPrivate(Main, "ToggleView", GetViewText(View.Mainlist))
           End Sub)
        Assert.Empty(Rows("Select ID From History"))
    End Sub

    <Fact> Public Sub CopyAndMoveCarryTheFilesToTheChosenFolder()
        Dim Target As String = NewFolder("target" & Guid.NewGuid.ToString("N").Substring(0, 6))
        SelectRows("MainFileList", "tFilename", "hello.prg", "hello2.prg")
        Dim Lines As List(Of String) = RunJob("COPY", Target)
        Assert.Contains("Anzahl kopierter Dateien: 2", Lines)
        Assert.Equal(Hello, File.ReadAllBytes(Target & "hello.prg"))
        Assert.Equal(Hello, File.ReadAllBytes(Target & "hello2.prg"))
        Assert.True(File.Exists(Folder & "hello.prg"))
        File.Delete(Target & "hello.prg")
        SelectRows("MainFileList", "tFilename", "hello.prg", "tape.t64")
        Lines = RunJob("MOVE", Target)
        Assert.Contains("Anzahl verschobener Dateien: 2", Lines)
        Assert.False(File.Exists(Folder & "tape.t64"))
        For Each Moved As String In Rows("Select tPath From MainFiles where tFileName in ('hello.prg','tape.t64')")
            Assert.StartsWith(Target, Moved)
            Assert.True(File.Exists(Moved))
        Next
    End Sub

    <Fact> Public Sub ExtractPRGSavesTheProgramsOfTheImages()
        Dim Target As String = NewFolder("extract" & Guid.NewGuid.ToString("N").Substring(0, 6))
        SelectRows("MainFileList", "tFilename", "game.d64", "tape.t64")
        Assert.Contains("Anzahl Dateien: 6", RunJob("EXTRACTPRG", Target, "cmdRecoverPath"))
        WaitFor(Function() File.ReadAllText(WorkPath & "stub.log").Contains("explorer" & vbTab & Target & vbTab))
        Assert.Equal(Hello, File.ReadAllBytes(Target & "game.d64/HELLO.prg"))
        Assert.Equal(Other, File.ReadAllBytes(Target & "game.d64/OTHER.prg"))
        Assert.Equal("LINE ONE" & vbCr & "LINE TWO" & vbCr, File.ReadAllText(Target & "game.d64/NOTES.seq"))
        Assert.Equal(Hello, File.ReadAllBytes(Target & "tape.t64/TAPE.prg"))
        Assert.Equal(Other, File.ReadAllBytes(Target & "tape.t64/LATER.prg"))
        ' A quote in a program's name does not end the name's argument to c1541.
        Dim Quoted As String = NewFolder("quoted" & Guid.NewGuid.ToString("N").Substring(0, 6))
        File.WriteAllBytes(Folder & "quote.d64", D64({("SAY""HI", &H82, Hello)}))
        AddFile("quote.d64", FileType.D64, "", "SAY""HI.PRG")
        ShowLists()
        SelectRows("MainFileList", "tFilename", "quote.d64")
        RunJob("EXTRACTPRG", Quoted, "cmdRecoverPath")
        Assert.Equal(Hello, File.ReadAllBytes(Directory.GetFiles(Quoted & "quote.d64").Single))
    End Sub

    <Fact> Public Sub CompareTellsEqualAndDifferentPrograms()
        SelectRows("C64FileList", "tProgram", "HELLO", "hello2")
        Assert.Contains("Die Programme sind gleich", RunJob("COMPARE", Nothing))
        SelectRows("C64FileList", "tProgram", "OTHER", "hello2")
        Assert.Contains("Die Programme sind nicht identisch", RunJob("COMPARE", Nothing))
    End Sub

    <Fact> Public Sub OpenPathShowsTheFileInTheFileManager()
        Dim Log As String = WorkPath & "stub.log"
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(ProgramPath, "..", "..", "..", "stubs", "bin")) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        SelectRows("MainFileList", "tFilename", "game.d64")
        UI(Sub() CallPrivate(Main, "DoCommand", "OPENPATH"))
        WaitFor(Function() File.Exists(Log) AndAlso File.ReadAllText(Log).Contains("explorer" & vbTab & Folder & "game.d64"))
        ' The path cell of the C64 list.
        Dim Row As Integer = SelectRows("C64FileList", "tProgram", "hello2")
        UI(Sub() CallPrivate(Main, "C64FileList_CellClick", Member(Of SQLDataGrid)("C64FileList"), New DataGridViewCellEventArgs(Member(Of SQLDataGrid)("C64FileList").Columns("tPath").Index, Row)))
        WaitFor(Function() File.ReadAllText(Log).Contains("explorer" & vbTab & Folder & "arch.zip"))
        ' An error of the error list names a member of an archive: the archive is shown.
        Using Errors As New frmError With {.ErrorList = New Dictionary(Of String, String) From {{Folder & "arch.zip\inner\x.prg", "Fehler"}}}
            UI(Sub()
                   Errors.Show()
                   DirectCast(Errors.Controls.Find("lvErrors", True)(0), ListView).Items(0).Selected = True
                   Click(Errors, "cmdPath")
                   Errors.Close()
               End Sub)
        End Using
        WaitFor(Function() Split(File.ReadAllText(Log), "explorer" & vbTab & Folder & "arch.zip" & vbTab).Length = 3)
    End Sub

    <Fact> Public Sub ClipboardGetsTheSelectedRowsTabSeparated()
        SelectRows("C64FileList", "tProgram", "OTHER", "NOTES")
        UI(Sub() CallPrivate(Main, "DoCommand", "CLIPBOARD"))
        Dim Lines As String() = UI(Function() Clipboard.GetText).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"C64-Datei|C64-Dateityp|Größe|Image|Disk, Tape,...|Dateipfad", "NOTES|SEQ|1| |game.d64|" & Folder & "game.d64", "OTHER|PRG|1| |game.d64|" & Folder & "game.d64"},
                     Lines.Select(Function(Line) String.Join("|", Line.Split(CChar(vbTab)).Take(6))))
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' A main file of the folder with its programs ("NAME.EXT"), as an import writes them.
    ''' </summary>
    Private Sub AddFile(Name As String, Typ As FileType, UnpackPath As String, ParamArray Programs As String())
        Using Connection As New SQLiteConnection(ConnectionPath)
            Connection.Open()
            Dim Command As New SQLiteCommand("Insert into MainFiles (tFileName,tPath,tUnpackPath,iFileType) values (@Name,@Path,@Unpack,@FileType)", Connection)
            Command.Parameters.AddWithValue("@Name", If(UnpackPath = "", Name, GetFileName(UnpackPath)))
            Command.Parameters.AddWithValue("@Path", Folder & Name)
            Command.Parameters.AddWithValue("@Unpack", If(UnpackPath = "", DBNull.Value, CObj(UnpackPath)))
            Command.Parameters.AddWithValue("@FileType", CInt(Typ))
            Command.ExecuteNonQuery()
            Dim ID As Long = Connection.LastInsertRowId
            For i As Integer = 0 To Programs.Length - 1
                Command = New SQLiteCommand("Insert into C64Files (MainFiles_ID,tProgram,tExtension,iIndex,iSize) values (@ID,@Name,@Ext,@Index,1)", Connection)
                Command.Parameters.AddWithValue("@ID", ID)
                Command.Parameters.AddWithValue("@Name", GetOnlyFileName(Programs(i)))
                Command.Parameters.AddWithValue("@Ext", GetFileExtension(Programs(i)))
                Command.Parameters.AddWithValue("@Index", i + 1)
                Command.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Selects the rows of a list whose Column holds the values, as clicks with Ctrl do, and makes
    ''' the first one the main window's selected item.
    ''' </summary>
    Private Shared Function SelectRows(GridName As String, Column As String, ParamArray Values As String()) As Integer
        ' The C64 list shows all programs, as the button "Alle C64" makes it.
        If GridName = "C64FileList" Then UI(Sub() CallPrivate(Main, "cmdAllC64_Click", Main, EventArgs.Empty))
        WaitFor(Function() UI(Function() Not Member(Of SQLDataGrid)(GridName).IsLoading))
        Return UI(Function()
               Dim List As SQLDataGrid = Member(Of SQLDataGrid)(GridName)
               List.SelectedRows.Clear()
               Dim Found As New List(Of Integer)
               For Each Value As String In Values
                   Found.Add(Enumerable.Range(0, List.RowCount).First(Function(i) List.GetCacheValue(i, Column) = Value))
                   List.SelectedRows.Add(Found.Last)
               Next
               CallPrivate(Main, "GetListItem", List, Found(0))
               Return Found(0)
           End Function)
    End Function

    ''' <summary>
    ''' The listing the viewer shows for a program file.
    ''' </summary>
    Private Function Listing(Program As Byte()) As String
        File.WriteAllBytes(Folder & "listing.prg", Program)
        Return UI(Function()
                      Using Viewer As New frmViewer(New FileSearchInfo(Folder & "listing.prg", "listing.prg", "") With {.FileTyp = FileType.PRG}, Folder & "listing.prg")
                          Viewer.Show()
                          Click(Viewer, "optBas")
                          Dim Text As String = Viewer.Controls.Find("txtBasic", True)(0).Text
                          Viewer.Close()
                          Return Text
                      End Using
                  End Function)
    End Function

    ''' <summary>
    ''' The cells of a row of the hex view, read in the order the grid asks for them.
    ''' </summary>
    Private Shared Function HexRow(Viewer As Form, Row As Integer) As List(Of String)
        Dim View As DataGridView = DirectCast(Viewer.Controls.Find("dView", True)(0), DataGridView)
        Return View.Columns.Cast(Of DataGridViewColumn).Select(Function(Column) CStr(View(Column.Index, Row).Value)).ToList
    End Function

    ''' <summary>
    ''' Deletes the selected main files with the choice of frmDeleteFiles.
    ''' </summary>
    Private Shared Sub Delete(Choice As String)
        Dim Done As Boolean = False
        Dim Dialog As Form = Opened("frmDeleteFiles", Sub()
                                                          CallPrivate(Main, "DoCommand", "DELETE")
                                                          Done = True
                                                      End Sub)
        UI(Sub()
               DirectCast(Dialog.Controls.Find(Choice, True)(0), RadioButton).Checked = True
               Click(Dialog, "cmdOK")
           End Sub)
        WaitFor(Function() Done)
    End Sub

    ''' <summary>
    ''' Runs a command that works in frmProcess, answering the folder dialog with Target when one is
    ''' given, and returns the lines the dialog listed; Button is clicked before OK.
    ''' </summary>
    Private Shared Function RunJob(Command As String, Target As String, Optional Button As String = Nothing) As List(Of String)
        Main.BeginInvoke(Sub() CallPrivate(Main, "DoCommand", Command))
        If Target IsNot Nothing Then ChooseFolder("Ziel-Ordner auswählen", Target)
        WaitFor(Function() OpenForm("frmProcess") IsNot Nothing)
        Dim Process As Form = OpenForm("frmProcess")
        Dim OK As Button = DirectCast(Process.Controls.Find("cmdCancel", True)(0), Button)
        WaitFor(Function() UI(Function() OK.Text = "OK"))
        Dim Lines As List(Of String) = UI(Function() DirectCast(GetType(frmProcess).GetField("RowCol", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Process), IEnumerable).Cast(Of Object).Select(Function(Row) CStr(Row.GetType.GetField("Text").GetValue(Row))).ToList)
        UI(Sub()
               If Button IsNot Nothing Then Click(Process, Button)
               OK.PerformClick()
           End Sub)
        WaitFor(Function() OpenForm("frmProcess") Is Nothing)
        Return Lines
    End Function

    Private Shared Sub Click(Dialog As Form, Name As String)
        CObj(Dialog.Controls.Find(Name, True)(0)).PerformClick()
    End Sub

    Private Shared Function ShowViewer(Program As String) As Form
        WaitFor(Function() OpenForm("frmViewer") Is Nothing)
        SelectRows("C64FileList", "tProgram", Program)
        Return Opened("frmViewer", Sub() CallPrivate(Main, "DoCommand", "BASHEX"))
    End Function

    ''' <summary>
    ''' Starts Action on the program's thread without waiting for it and returns the dialog it opens.
    ''' </summary>
    Private Shared Function Opened(Name As String, Action As Action) As Form
        Main.BeginInvoke(Action)
        WaitFor(Function() OpenForm(Name) IsNot Nothing)
        Return OpenForm(Name)
    End Function

    ''' <summary>
    ''' A BASIC program: the load address, then each line (number and bytes) linked to the next.
    ''' </summary>
    Private Shared Function Basic(Address As Integer, ParamArray Lines As Integer()()) As Byte()
        Dim Result As New List(Of Byte)({CByte(Address And 255), CByte(Address >> 8)})
        For Each Line As Integer() In Lines
            Dim NextLine As Integer = Address + Result.Count + Line.Length + 2
            Result.AddRange({CByte(NextLine And 255), CByte(NextLine >> 8), CByte(Line(0)), 0})
            Result.AddRange(Line.Skip(1).Select(Function(b) CByte(b)))
            Result.Add(0)
        Next
        Result.AddRange({0, 0})
        Return Result.ToArray
    End Function

    ''' <summary>
    ''' A T64 tape listing the programs in the order given, each with its load address in the entry;
    ''' after the directory come the last program's data, then the others' in order.
    ''' </summary>
    Private Shared Function T64(ParamArray Programs As (Name As String, Data As Byte())()) As Byte()
        Dim Tape(63 + 32 * Programs.Length + Programs.Sum(Function(Program) Program.Data.Length - 2)) As Byte
        Text.Encoding.ASCII.GetBytes("C64 tape image file").CopyTo(Tape, 0)
        Tape(34) = CByte(Programs.Length) : Tape(36) = CByte(Programs.Length)
        Dim Start As Integer = 64 + 32 * Programs.Length
        For Each i As Integer In {Programs.Length - 1}.Concat(Enumerable.Range(0, Programs.Length - 1))
            Dim Entry As Integer = 64 + 32 * i, Data As Byte() = Programs(i).Data
            Tape(Entry) = 1 : Tape(Entry + 1) = &H82 : Tape(Entry + 2) = Data(0) : Tape(Entry + 3) = Data(1)
            BitConverter.GetBytes(Start).CopyTo(Tape, Entry + 8)
            Text.Encoding.ASCII.GetBytes(Programs(i).Name.PadRight(16)).CopyTo(Tape, Entry + 16)
            Array.Copy(Data, 2, Tape, Start, Data.Length - 2)
            Start += Data.Length - 2
        Next
        Return Tape
    End Function

#End Region

End Class
