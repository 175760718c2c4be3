Imports System.Reflection
Imports System.Text

''' <summary>
''' Files and folders imported, converter formats, refresh and program search, each run
''' through frmProcess as the main window starts it; plus the rules of the format readers. Every
''' test works on a new database of its own and on images made here.
''' </summary>
Public Class ImportTests

    Private ReadOnly Folder As String

    Public Sub New()
        Folder = NewFolder("import" & Guid.NewGuid.ToString("N").Substring(0, 6))
        Dim DBPath As String = Folder & "Archiv.db"
        Assert.True(UI(Function() CBool(CallPrivate(Main, "OpenDatabase", CreateNewDB(DBPath, NewDBMode.NewDB_All, False)))))
        Directory.CreateDirectory(Folder & "files")
        Folder &= "files" & Path.DirectorySeparatorChar
    End Sub

    <Fact> Public Sub FileImportWritesTheDiskAndItsDirectory()
        File.WriteAllBytes(Folder & "game.d64", D64("GAME DISK", {(&H82, "INTRO", 3), (&H81, "DATA", 2), (&HC2, "LOCKED", 4)}, {1, 4, 2}, 21))
        Dim Lines As List(Of String) = RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Folder & "game.d64"))
        Assert.Contains(Lines, Function(Line) Line.StartsWith("Hinzugefügte C64-Files: 24"))
        ' The name is trimmed of its $A0 padding; the BAM counts 664 free blocks less the 9 used
        ' (track 18 does not count); the directory runs 18/1, 18/4, 18/2.
        Assert.Equal({Folder & "game.d64|game.d64|d64|1|GAME DISK|655"}, Rows("Select tPath,tFileName,tType,iFileType,tImage,iBlocksfree From MainFiles"))
        Dim Programs As List(Of String) = Rows("Select tProgram,tExtension,iIndex,iSize From C64Files order by iIndex")
        Assert.Equal(24, Programs.Count)
        Assert.Equal({"INTRO|PRG|1|3", "DATA|SEQ|2|2", "LOCKED|PRG<|3|4"}, Programs.Take(3))
        Assert.Equal("FILE 23|PRG|24|0", Programs.Last)
        ' The new files are shown in the main list.
        Assert.True(UI(Function() DirectCast(Main.Controls.Find("chkNewFiles", True)(0), CheckBox).Checked))
        Assert.Equal(1, UI(Function() Member(Of SQLDataGrid)("MainFileList").RowCount))
    End Sub

    <Fact> Public Sub FolderImportReportsBadFilesAndImportsTheRest()
        File.WriteAllBytes(Folder & "game.d64", D64("GAME", {(&H82, "GAME", 10)}))
        File.WriteAllBytes(Folder & "broken.d64", New Byte(999) {})
        File.WriteAllText(Folder & "notes.xyz", "no C64 file")
        Directory.CreateDirectory(Folder & "tapes")
        File.WriteAllBytes(Folder & "tapes" & Path.DirectorySeparatorChar & "tape.t64", T64("MY TAPE", {("FIRST", 128, 1000), ("SECOND", 1128, 300)}))
        File.WriteAllBytes(Folder & "tune.sid", Sid("MY TUNE", "AUTHOR", "1987", 3))
        File.WriteAllBytes(Folder & "arch.lnx", Lynx({("LYNXONE", 353, "P"), ("LYNXTWO", 49, "S")}))
        File.WriteAllBytes(Folder & "prog.prg", New Byte(601) {})
        File.WriteAllBytes(Folder & "two.d71", D64("TWO SIDES", {(&H82, "SIDE", 4)}, Sides:=2))
        File.WriteAllBytes(Folder & "big.d81", D81("BIG DISK", {(&H82, "BIG ONE", 20), (&H85, "PARTITION", 10)}))
        ' Files of one program each: name, content (a header where the type has one) and length.
        For Each Sample In {("game.p00", "C64File" & ChrW(0) & "P00 GAME", 279), ("tape.tap", "C64-TAPE-RAW", 100), ("snap.vsf", "VICE Snapshot File", 50),
                            ("list.vfl", "# Vice fliplist file", 40), ("prog.c64", "C64", 30), ("read.txt", "text", 5), ("pic.png", "", 70), ("song.mp3", "", 90),
                            ("cart.crt", "C64 CARTRIDGE" & New String(" "c, 19) & "MY CART", 508)}
            File.WriteAllBytes(Folder & Sample.Item1, Latin1(Sample.Item2.PadRight(Sample.Item3, ChrW(0))))
        Next
        ' A file imported on its own before is found again under the same path, not doubled.
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Folder & "tapes" & Path.DirectorySeparatorChar & "tape.t64"))
        ' A Lynx file that another program holds open is reported, and the import goes on.
        File.WriteAllBytes(Folder & "held.lnx", Lynx({("HELD", 10, "P")}))
        Dim Lines As List(Of String)
        Using Held As New FileStream(Folder & "held.lnx", FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Lines = RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFolder, Folder))
        End Using
        Assert.Contains(Lines, Function(Line) Line.StartsWith("Fehler in der Datei: " & Folder & "held.lnx ("))
        Assert.Contains("Datei ist schon vorhanden: tape.t64", Lines)
        Assert.Contains(Lines, Function(Line) Line.StartsWith("Kein korrektes 'D64'-File: " & Folder & "broken.d64 ("))
        Assert.Contains("Unbekannte Dateiendung: notes.xyz", Lines)
        Assert.Equal({"arch.lnx|28|ARCH|661", "big.d81|11|BIG DISK|3130", "cart.crt|8||", "game.d64|1|GAME|654", "game.p00|5||", "list.vfl|25||", "pic.png|16||", "prog.c64|23||",
                      "prog.prg|4||", "read.txt|9||", "snap.vsf|19||", "song.mp3|22||", "tape.t64|3|MY TAPE|", "tape.tap|6||", "tune.sid|37|AUTHOR/1987|3", "two.d71|2|TWO SIDES|1000"},
                     Rows("Select tFileName,iFileType,tImage,iBlocksfree From MainFiles order by tFileName"))
        Assert.Equal({"arch.lnx|LYNXONE|PRG|2", "arch.lnx|LYNXTWO|SEQ|1", "big.d81|BIG ONE|PRG|20", "big.d81|PARTITION|CBM|10", "cart.crt|MY CART|PRG|2", "game.d64|GAME|PRG|10",
                      "game.p00|P00 GAME|PRG|1", "list.vfl|list|VFL|40", "pic.png|pic|PNG|70", "prog.c64|prog|PRG|30", "prog.prg|prog|PRG|3", "read.txt|read|TXT|5", "snap.vsf|snap|PRG|50",
                      "song.mp3|song|MP3|90", "tape.t64|FIRST|PRG|4", "tape.t64|SECOND|PRG|2", "tape.tap|tape|PRG|100",
                      "tune.sid|1-MY TUNE|PSID2|0", "tune.sid|2-MY TUNE|PSID2|0", "tune.sid|3-MY TUNE|PSID2|0", "two.d71|SIDE|PRG|4"},
                     Rows("Select tFileName,tProgram,tExtension,iSize From C64Files as C, MainFiles as F where C.MainFiles_ID=F.ID order by tFileName,iIndex"))
    End Sub

    <Fact> Public Sub ConvertersMakeAD64OrReportWhyNot()
        ZipCode(Folder, "zipgame", D64("ZIPPED DISK", {(&H82, "ZIPPED", 3)}))
        File.WriteAllBytes(Folder & "packed.arc", Arc({("ARCONE", "P", 600), ("ARCTWO", "S", 100)}))
        File.WriteAllBytes(Folder & "copy.nib", New Byte(8191) {})
        File.WriteAllBytes(Folder & "packed.sfx", New Byte(999) {})
        Dim Lines As List(Of String) = RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFolder, Folder))
        Assert.Equal({Folder & "1!zipgame|29", Folder & "packed.arc|34"}, Rows("Select tPath,iFileType From MainFiles order by tPath"))
        Assert.Equal({"packed.arc|ARCONE|PRG|3", "packed.arc|ARCTWO|SEQ|1", "zipgame|ZIPPED|PRG|3"},
                     Rows("Select tFileName,tProgram,tExtension,iSize From C64Files as C, MainFiles as F where C.MainFiles_ID=F.ID order by tFileName,iIndex"))
        Assert.Contains(Lines, Function(Line) Line.Contains(": " & Folder & "copy.nib ("))
        Assert.Contains("Kein korrektes 'SFX'-File: " & Folder & "packed.sfx", Lines)
    End Sub

    <Fact> Public Sub RefreshRereadsAChangedDisk()
        Dim Disk As String = Folder & "game.d64"
        File.WriteAllBytes(Disk, D64("OLD NAME", {(&H82, "KEEP", 3), (&H82, "GONE", 5), (&H82, "MOVED", 2)}))
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Disk))
        File.WriteAllBytes(Disk, D64("NEW NAME", {(&H82, "KEEP", 4), (&H82, "MOVED", 6), (&H82, "NEW", 7)}))
        File.SetLastWriteTime(Disk, Now.AddMinutes(5))
        SelectMainRows(1)
        Dim Lines As List(Of String) = RunJob(Sub() CallPrivate(Main, "DoCommand", "REFRESHFILE"))
        Assert.Contains("Anzahl aktualisierter Dateien: 1", Lines)
        Assert.Equal({"NEW NAME|647"}, Rows("Select tImage,iBlocksfree From MainFiles"))
        ' Rows kept by name keep their ID; the gone one is deleted, the new one added.
        Assert.Equal({"1|KEEP|1|4", "3|MOVED|2|6", "4|NEW|3|7"}, Rows("Select ID,tProgram,iIndex,iSize From C64Files order by iIndex"))
    End Sub

    <Fact> Public Sub ProgramSearchListsHitsAndWritesNothing()
        File.WriteAllBytes(Folder & "hit.d64", D64("DISK ONE", {(&H82, "LOADER", 2), (&H82, "SECRET GAME", 3)}))
        File.WriteAllBytes(Folder & "other.d64", D64("DISK TWO", {(&H82, "SECRETARY", 2)}))
        File.WriteAllBytes(Folder & "miss.d64", D64("DISK THREE", {(&H82, "NOTHING", 2)}))
        ' A disk imported before is searched as well.
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Folder & "hit.d64"))
        ' The folder dialog opens in the folder imported from last.
        UI(Sub() Config("ImportFolder").Value = Folder)
        Dim Lines As List(Of String) = RunJob(Sub() CallPrivate(Main, "DoCommand", "SEARCHPRG"), "secret g", Folder)
        Assert.Contains(Folder & "hit.d64", Lines)
        Assert.DoesNotContain(Lines, Function(Line) Line.Contains("other.d64") OrElse Line.Contains("miss.d64"))
        Assert.Equal({"hit.d64"}, Rows("Select tFileName From MainFiles"))
        Assert.Equal(2, Rows("Select ID From C64Files").Count)
    End Sub

    <Fact> Public Sub RefreshOfTwoDisksKeepsTheirDirectoriesApart()
        File.WriteAllBytes(Folder & "a.d64", D64("DISK A", {(&H82, "ONE", 1)}))
        File.WriteAllBytes(Folder & "b.d64", D64("DISK B", {(&H82, "TWO", 2)}))
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFolder, Folder))
        File.WriteAllBytes(Folder & "a.d64", D64("DISK A", {(&H82, "ONE", 1), (&H82, "ADDED", 3)}))
        File.WriteAllBytes(Folder & "b.d64", D64("DISK B", {(&H82, "TWO", 5)}))
        File.SetLastWriteTime(Folder & "a.d64", Now.AddMinutes(5))
        File.SetLastWriteTime(Folder & "b.d64", Now.AddMinutes(5))
        SelectMainRows(2)
        Assert.Contains("Anzahl aktualisierter Dateien: 2", RunJob(Sub() CallPrivate(Main, "DoCommand", "REFRESHFILE")))
        Assert.Equal({"a.d64|ONE|1", "a.d64|ADDED|3", "b.d64|TWO|5"}, Rows("Select tFileName,tProgram,iSize From C64Files as C, MainFiles as F where C.MainFiles_ID=F.ID order by tFileName,iIndex"))
    End Sub

    <Fact> Public Sub RefreshRereadsADiskInAnArchive()
        ' The member is asked for in the case the archive gives it (file names are case-sensitive here).
        Zip(Folder & "pack.zip", "Inner.d64", D64("PACKED", {(&H82, "OLD", 1)}), Now)
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Folder & "pack.zip"))
        Zip(Folder & "pack.zip", "Inner.d64", D64("PACKED", {(&H82, "OLD", 1), (&H82, "NEW", 2)}), Now.AddMinutes(5))
        SelectMainRows(1)
        Assert.Contains("Anzahl aktualisierter Dateien: 1", RunJob(Sub() CallPrivate(Main, "DoCommand", "REFRESHFILE")))
        Assert.Equal({"Inner.d64|OLD|1", "Inner.d64|NEW|2"}, Rows("Select tUnpackPath,tProgram,iSize From C64Files as C, MainFiles as F where C.MainFiles_ID=F.ID order by iIndex"))
    End Sub

    <Fact> Public Sub DiskDirectoryMarksOpenAndLockedFiles()
        File.WriteAllBytes(Folder & "types.d64", D64("TYPES", {(&H2, "OPEN", 1), (&H42, "OPEN LOCKED", 1), (&HC1, "LOCKED", 1), (&H80, "DELETED", 1), (&H83, "USER", 1), (&H84, "RELATIVE", 1)}))
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Folder & "types.d64"))
        Assert.Equal({"OPEN|*PRG", "OPEN LOCKED|*PRG<", "LOCKED|SEQ<", "DELETED|DEL", "USER|USR", "RELATIVE|REL"}, Rows("Select tProgram,tExtension From C64Files order by iIndex"))
    End Sub

    <Fact> Public Sub TapeEntriesAreSizedInFileOrder()
        ' The directory lists the files in another order than their data follows in the file.
        File.WriteAllBytes(Folder & "tape.t64", T64("TAPE", {("A", 260, 1000), ("B", 1260, 300), ("C", 160, 100)}))
        RunJob(Sub() CallPrivate(Main, "ShowProcess", Actions.Action_ImportFile, Folder & "tape.t64"))
        Assert.Equal({"A|4", "B|2", "C|1"}, Rows("Select tProgram,iSize From C64Files order by iIndex"))
    End Sub

#Region "Test data"

    Private Const Track18 As Integer = 17 * 21 * 256

    ''' <summary>
    ''' A 35-track D64 (a D71 with Sides 2): the BAM on 18/0 with every block free but those the
    ''' entries use on track 1, the disk name padded with $A0, the entries (type byte, name,
    ''' blocks) on the track-18 sectors of Chain, eight to a sector; Extra adds entries "FILE n" of
    ''' no blocks.
    ''' </summary>
    Private Shared Function D64(DiskName As String, Entries As (Type As Integer, Name As String, Blocks As Integer)(), Optional Chain As Integer() = Nothing, Optional Extra As Integer = 0, Optional Sides As Integer = 1) As Byte()
        Dim Image(174848 * Sides - 1) As Byte
        If Chain Is Nothing Then Chain = {1}
        Dim All As List(Of (Type As Integer, Name As String, Blocks As Integer)) = Entries.ToList
        For i As Integer = 1 To Extra
            All.Add((&H82, "FILE " & (Entries.Length + i - 1), 0))
        Next
        Image(Track18) = 18
        Image(Track18 + 1) = 1
        Image(Track18 + 2) = &H41
        For Track As Integer = 1 To 35
            Image(Track18 + Track * 4) = CByte(SectorsPerTrack(Track) - If(Track = 18, 2, 0))
        Next
        Image(Track18 + 4) = CByte(21 - All.Sum(Function(Entry) Entry.Blocks))
        ' A D71 counts tracks 36 to 70 from byte 221 on, its directory track 53 left out.
        For Track As Integer = 36 To 35 * Sides
            Image(Track18 + 185 + Track) = 10
        Next
        Latin1(DiskName.PadRight(16, ChrW(&HA0))).CopyTo(Image, Track18 + 144)
        For i As Integer = 0 To All.Count - 1
            Dim Sector As Integer = Track18 + Chain(i \ 8) * 256, Entry As Integer = Sector + (i Mod 8) * 32
            If i Mod 8 = 0 Then
                Image(Sector) = CByte(If(i \ 8 + 1 < Chain.Length, 18, 0))
                Image(Sector + 1) = CByte(If(i \ 8 + 1 < Chain.Length, Chain(i \ 8 + 1), 255))
            End If
            Image(Entry + 2) = CByte(All(i).Type)
            Image(Entry + 3) = 1
            Latin1(All(i).Name.PadRight(16, ChrW(&HA0))).CopyTo(Image, Entry + 5)
            Image(Entry + 30) = CByte(All(i).Blocks)
        Next
        Return Image
    End Function

    Private Shared Function SectorsPerTrack(Track As Integer) As Integer
        Return If(Track <= 17, 21, If(Track <= 24, 19, If(Track <= 30, 18, 17)))
    End Function

    ''' <summary>
    ''' A D81: the header on 40/0 with the name, the BAM on 40/1 and 40/2 (six bytes a track, 40
    ''' free on each but track 40, less the blocks used on track 1), the entries on 40/3.
    ''' </summary>
    Private Shared Function D81(DiskName As String, Entries As (Type As Integer, Name As String, Blocks As Integer)()) As Byte()
        Dim Image(819199) As Byte, Header As Integer = 39 * 40 * 256
        Latin1(DiskName.PadRight(16, ChrW(&HA0))).CopyTo(Image, Header + 4)
        For Track As Integer = 1 To 80
            Image(Header + If(Track <= 40, 256, 512) + 16 + ((Track - 1) Mod 40) * 6) = CByte(If(Track = 40, 0, 40) - If(Track = 1, Entries.Sum(Function(Entry) Entry.Blocks), 0))
        Next
        Image(Header + 3 * 256 + 1) = 255
        For i As Integer = 0 To Entries.Length - 1
            Dim Entry As Integer = Header + 3 * 256 + i * 32
            Image(Entry + 2) = CByte(Entries(i).Type)
            Image(Entry + 3) = 1
            Latin1(Entries(i).Name.PadRight(16, ChrW(&HA0))).CopyTo(Image, Entry + 5)
            Image(Entry + 30) = CByte(Entries(i).Blocks)
        Next
        Return Image
    End Function

    ''' <summary>
    ''' A T64 with its entries (name, offset of the data, data length) in the order given.
    ''' </summary>
    Private Shared Function T64(TapeName As String, Entries As (Name As String, Start As Integer, Length As Integer)()) As Byte()
        Dim Tape(Entries.Max(Function(Entry) Entry.Start + Entry.Length) - 1) As Byte
        Latin1("C64S tape image file").CopyTo(Tape, 0)
        Tape(34) = CByte(Entries.Length)
        Tape(36) = CByte(Entries.Length)
        Latin1(TapeName.PadRight(24)).CopyTo(Tape, 40)
        For i As Integer = 0 To Entries.Length - 1
            Tape(64 + i * 32) = 1
            Tape(65 + i * 32) = &H82
            Tape(67 + i * 32) = 8
            BitConverter.GetBytes(Entries(i).Start).CopyTo(Tape, 72 + i * 32)
            Latin1(Entries(i).Name.PadRight(16)).CopyTo(Tape, 80 + i * 32)
        Next
        Return Tape
    End Function

    ''' <summary>
    ''' A PSID header with the number of tunes, name, author and release text.
    ''' </summary>
    Private Shared Function Sid(Name As String, Author As String, Released As String, Tunes As Integer) As Byte()
        Dim Tune(223) As Byte
        Latin1("PSID").CopyTo(Tune, 0)
        Tune(5) = 2
        Tune(7) = &H7C
        Tune(&HF) = CByte(Tunes)
        Latin1(Name).CopyTo(Tune, &H16)
        Latin1(Author).CopyTo(Tune, &H36)
        Latin1(Released).CopyTo(Tune, &H56)
        Return Tune
    End Function

    ''' <summary>
    ''' A Lynx archive: the BASIC loader, the signature line, the file count and per file name,
    ''' blocks, type and last block size + 1, then the files in whole 254-byte blocks.
    ''' </summary>
    Private Shared Function Lynx(Files As (Name As String, Length As Integer, Type As String)()) As Byte()
        Dim Text As New StringBuilder(ChrW(1) & ChrW(8) & ChrW(&H5B) & ChrW(8) & ChrW(10) & ChrW(0) & ChrW(&H97) & "53280,0:" & ChrW(&H97) & "53281,0:" & ChrW(&H97) & "646," & ChrW(&HC2) &
                                      "(162):" & ChrW(&H99) & """" & ChrW(&H93) & New String(ChrW(&H11), 8) & """:" & ChrW(&H99) & """     USE LYNX TO DISSOLVE THIS FILE"":" & ChrW(&H89) & "10" & New String(ChrW(0), 3))
        Text.Append(vbCr & " 1  *LYNX XV  BY WILL CORLEY" & vbCr & " " & Files.Length & " " & vbCr)
        For Each Entry In Files
            Text.Append(Entry.Name.PadRight(16, ChrW(&HA0)) & vbCr & " " & ((Entry.Length + 253) \ 254) & " " & vbCr & Entry.Type & vbCr & " " & ((Entry.Length - 1) Mod 254 + 2) & " " & vbCr)
        Next
        Dim Archive As New List(Of Byte)(Latin1(Text.ToString.PadRight(254, ChrW(0))))
        For Each Entry In Files
            Archive.AddRange(New Byte(((Entry.Length + 253) \ 254) * 254 - 1) {})
        Next
        Return Archive.ToArray
    End Function

    ''' <summary>
    ''' A Zipcode set of a 35-track D64, the parts 1!Name to 4!Name holding tracks 1-8, 9-16, 17-25 and
    ''' 26-35: a load address (part 1 also the disk ID), then each sector stored plain as track, sector
    ''' and its 256 bytes.
    ''' </summary>
    Private Shared Sub ZipCode(Folder As String, Name As String, Disk As Byte())
        Dim Block As Integer = 0
        For Part As Integer = 1 To 4
            Dim Zip As New List(Of Byte)(New Byte() {0, 4, 65, 66}.Take(If(Part = 1, 4, 2)))
            For Track As Integer = {1, 9, 17, 26}(Part - 1) To {8, 16, 25, 35}(Part - 1)
                For Sector As Integer = 0 To SectorsPerTrack(Track) - 1
                    Zip.AddRange({CByte(Track), CByte(Sector)})
                    Zip.AddRange(New ArraySegment(Of Byte)(Disk, Block, 256))
                    Block += 256
                Next
            Next
            File.WriteAllBytes(Folder & Part & "!" & Name, Zip.ToArray)
        Next
    End Sub

    ''' <summary>
    ''' A C64 ARC of version 2 with its files (name, type letter, length) stored: per file a header
    ''' (version, mode 0, checksum, length in three bytes, blocks of 254 bytes the entry takes, type,
    ''' name length, name, record length, date) and the data (byte i is i mod 256), the entry padded to
    ''' whole blocks. The checksum adds each byte XOR its position counted from 1 (mod 256).
    ''' </summary>
    Private Shared Function Arc(Files As (Name As String, Type As String, Length As Integer)()) As Byte()
        Dim Archive As New List(Of Byte)
        For Each Entry In Files
            Dim Data As Byte() = Enumerable.Range(0, Entry.Length).Select(Function(i) CByte(i And 255)).ToArray
            Dim Sum As Integer = Enumerable.Range(0, Entry.Length).Sum(Function(i) Data(i) Xor ((i + 1) And 255)) And &HFFFF
            Dim Blocks As Integer = (14 + Entry.Name.Length + Entry.Length + 253) \ 254
            Archive.AddRange(New Byte() {2, 0, CByte(Sum And 255), CByte(Sum >> 8), CByte(Entry.Length And 255), CByte(Entry.Length >> 8), 0, CByte(Blocks), 0})
            Archive.AddRange(Latin1(Entry.Type & ChrW(Entry.Name.Length) & Entry.Name & ChrW(254) & ChrW(0) & ChrW(0)))
            Archive.AddRange(Data)
            Archive.AddRange(New Byte(Blocks * 254 - 14 - Entry.Name.Length - Entry.Length - 1) {})
        Next
        Return Archive.ToArray
    End Function

    Private Shared Sub Zip(ZipPath As String, Name As String, Content As Byte(), Changed As Date)
        File.Delete(ZipPath)
        Using Archive As New Compression.ZipArchive(File.Create(ZipPath), Compression.ZipArchiveMode.Create)
            Dim Member As Compression.ZipArchiveEntry = Archive.CreateEntry(Name)
            Member.LastWriteTime = Changed
            Using Data As Stream = Member.Open
                Data.Write(Content, 0, Content.Length)
            End Using
        End Using
    End Sub

    Private Shared Function Latin1(Text As String) As Byte()
        Return Encoding.GetEncoding(28591).GetBytes(Text)
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Starts a job on the program's thread as its menu does, chooses the folder in the program's
    ''' folder dialog when one is given, types the program name and presses Suchen when one is
    ''' given, waits until the dialog offers OK, closes it and returns its lines.
    ''' </summary>
    Private Function RunJob(Start As Action, Optional SearchFor As String = Nothing, Optional Chosen As String = Nothing) As List(Of String)
        Main.BeginInvoke(Start)
        If Chosen IsNot Nothing Then ChooseFolder("Ordner importieren", Chosen)
        WaitFor(Function() OpenForm("frmProcess") IsNot Nothing)
        Dim Dialog As Form = OpenForm("frmProcess")
        If SearchFor IsNot Nothing Then
            UI(Sub()
                   Dialog.Controls.Find("txtSearch", True)(0).Text = SearchFor
                   DirectCast(Dialog.Controls.Find("cmdStartSearch", True)(0), Button).PerformClick()
               End Sub)
        End If
        Dim OK As Button = DirectCast(Dialog.Controls.Find("cmdCancel", True)(0), Button)
        WaitFor(Function() UI(Function() OK.Text = "OK"))
        Dim Lines As List(Of String) = UI(Function() DirectCast(GetType(frmProcess).GetField("RowCol", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog), IEnumerable).Cast(Of Object).Select(Function(Row) CStr(Row.GetType.GetField("Text").GetValue(Row))).ToList)
        UI(Sub() OK.PerformClick())
        WaitFor(Function() OpenForm("frmProcess") Is Nothing)
        ' The main window's requery after the dialog runs before this returns.
        UI(Sub() Application.DoEvents())
        Return Lines
    End Function

    ''' <summary>
    ''' Selects the first Count rows of the main list as clicks do, once the list has loaded them.
    ''' </summary>
    Private Shared Sub SelectMainRows(Count As Integer)
        WaitFor(Function() UI(Function() Not Member(Of SQLDataGrid)("MainFileList").IsLoading AndAlso Member(Of SQLDataGrid)("MainFileList").RowCount >= Count))
        UI(Sub()
               Member(Of SQLDataGrid)("MainFileList").SelectedRows.Clear()
               For Row As Integer = 0 To Count - 1
                   Member(Of SQLDataGrid)("MainFileList").SelectedRows.Add(Row)
               Next
               CallPrivate(Main, "GetListItem", Member(Of SQLDataGrid)("MainFileList"), 0)
           End Sub)
    End Sub

#End Region

End Class
