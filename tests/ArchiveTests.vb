Imports System.Data.SQLite
Imports System.IO.Compression

''' <summary>
''' Job C3: archives imported as Datei > Datei importieren does it (frmProcess hands the
''' file to clsImport.ImportOneFile on its worker thread, then closes the transaction).
''' </summary>
Public Class ArchiveTests

    ''' <summary>
    ''' Each member is one MainFiles row (tPath the archive, tUnpackPath the inner path) with its
    ''' C64Files rows: the two directory entries of the D64, one row for the PRG. Without the library
    ''' 7z.exe unpacks each archive into a temp folder of its own (two such imports run here).
    ''' </summary>
    <Theory>
    <InlineData("zip", True)>
    <InlineData("tar.gz", True)>
    <InlineData("zip", False)>
    <InlineData("tar.gz", False)>
    Public Sub ArchiveMembersAreImported(ByVal Format As String, ByVal UseLibrary As Boolean)
        Dim Folder As String = NewFolder("archive" & Format & UseLibrary)
        Dim Archive As String = Folder & "games." & Format
        Dim Source As String = NewFolder("archivesource")
        MakeMembers(Source)
        If Format = "zip" Then
            ZipFile.CreateFromDirectory(Source, Archive)
        ElseIf Format = "7z" Then
            SevenZip(Source, "a", Archive, "disks", "hello.prg")
        Else
            SevenZip(Source, "a", "-ttar", Folder & "games.tar", "disks", "hello.prg")
            ' Packed as tar czf does it: the gzip header keeps no name.
            Using Tar As FileStream = File.OpenRead(Folder & "games.tar"), Packed As New GZipStream(File.Create(Archive), CompressionMode.Compress)
                Tar.CopyTo(Packed)
            End Using
            File.Delete(Folder & "games.tar")
        End If

        Assert.Empty(Import(Archive, UseLibrary))
        Dim Inner As String = If(Format = "tar.gz", "games.tar\", "")
        Assert.Equal({Archive & "|" & Inner & "disks\disk1.d64|GAME;INTRO", Archive & "|" & Inner & "hello.prg|hello"}, ImportedRows())
    End Sub

    <Fact> Public Sub ZipInZipMembersAreImported()
        Dim Folder As String = NewFolder("nested")
        Dim Source As String = NewFolder("nestedsource")
        MakeMembers(Source)
        ZipFile.CreateFromDirectory(Source, Folder & "inner.zip")
        File.Copy(Source & "hello.prg", Folder & "top.prg")
        Dim Archive As String = NewFolder("nestedarchive") & "nested.zip"
        ZipFile.CreateFromDirectory(Folder, Archive)

        Assert.Empty(Import(Archive, True))
        Assert.Equal({Archive & "|inner.zip\disks\disk1.d64|GAME;INTRO", Archive & "|inner.zip\hello.prg|hello", Archive & "|top.prg|top"}, ImportedRows())
    End Sub

    ''' <summary>
    ''' An empty file and a text named .zip give their error line and no row; in a damaged archive
    ''' the damaged member gives its error line with the result's name, the others are imported.
    ''' </summary>
    <Fact> Public Sub BrokenArchivesGiveAnErrorLine()
        Dim Folder As String = NewFolder("broken")
        File.WriteAllBytes(Folder & "empty.zip", {})
        File.WriteAllText(Folder & "text.zip", "no archive")
        For Each Name As String In {"empty.zip", "text.zip"}
            Dim Errors As List(Of String) = Import(Folder & Name, True)
            Assert.Equal(1, Errors.Count)
            Assert.EndsWith(Folder & Name, Errors(0))
            Assert.Empty(ImportedRows())
        Next

        Dim Source As String = NewFolder("brokensource")
        MakeMembers(Source)
        ZipFile.CreateFromDirectory(Source, Folder & "damaged.zip")
        Dim Data As Byte() = File.ReadAllBytes(Folder & "damaged.zip")
        ' A byte of the D64's packed data, behind its name in the first header naming it.
        Dim At As Integer = Text.Encoding.ASCII.GetString(Data).IndexOf("disk1.d64") + 19
        Data(At) = CByte(Data(At) Xor &HFF)
        File.WriteAllBytes(Folder & "damaged.zip", Data)
        Assert.Equal({"Fehler 'DataError' beim Entpacken: " & Folder & "damaged.zip\disks\disk1.d64"}, Import(Folder & "damaged.zip", True))
        Assert.Equal({Folder & "damaged.zip|hello.prg|hello"}, ImportedRows())
    End Sub

    ''' <summary>
    ''' Opens a new database and imports the file as frmProcess does for Datei importieren; returns
    ''' the error lines of its log.
    ''' </summary>
    Private Function Import(ByVal FilePath As String, ByVal UseLibrary As Boolean) As List(Of String)
        Dim Errors As New List(Of String)
        UI(Sub() CallPrivate(Main, "OpenDatabase", CreateNewDB(NewFolder("archivedb") & "Archiv.db", NewDBMode.NewDB_All, False)))
        Dim Collect As clsImport.ImportMessageEventHandler = Sub(e) If e.MessageTyp = ImportMessageTyp.Msg_Error Then Errors.Add(e.Message)
        Dim FileManager As clsImport = Main.FileManager, TempPath As String = Config("TempPath").Value
        AddHandler FileManager.ImportMessage, Collect
        ' Unpacked members go to a temp folder of the test's own, removed afterwards.
        Config("TempPath").Value = NewFolder("archivetemp")
        Config("UseSeven7zWrapper").Value = UseLibrary.ToString
        Try
            Dim Info As New FileSearchInfo With {.Path = FilePath, .UnpackPath = "", .FileName = Path.GetFileName(FilePath), .FileLen = New FileInfo(FilePath).Length, .FileChanged = File.GetLastWriteTime(FilePath)}
            FileManager.ImportOneFile(Info, ImportMods.AddAllFileTypes)
            FileManager.CloseTransaction()
        Finally
            Config("UseSeven7zWrapper").Value = "True"
            Config("TempPath").Value = TempPath
            Directory.Delete(WorkPath & "archivetemp", True)
            RemoveHandler FileManager.ImportMessage, Collect
        End Try
        Return Errors
    End Function

    ''' <summary>
    ''' "tPath|tUnpackPath|programs" of every MainFiles row, by tUnpackPath.
    ''' </summary>
    Private Function ImportedRows() As String()
        Dim Rows As New List(Of String)
        Using Connection As New SQLiteConnection(ConnectionPath)
            Connection.Open()
            Using Reader As SQLiteDataReader = New SQLiteCommand("Select M.tPath, M.tUnpackPath, group_concat(C.tProgram, ';') From MainFiles M Left Join C64Files C on C.MainFiles_ID = M.ID Group by M.ID Order by M.tUnpackPath", Connection).ExecuteReader
                While Reader.Read
                    Rows.Add(Reader.GetString(0) & "|" & Reader.GetString(1) & "|" & Reader.GetString(2))
                End While
            End Using
        End Using
        Return Rows.ToArray
    End Function

    ''' <summary>
    ''' disks/disk1.d64 (directory GAME, INTRO) and hello.prg.
    ''' </summary>
    Private Sub MakeMembers(ByVal Folder As String)
        Dim Image(174847) As Byte, Directory18 As Integer = 17 * 21 * 256 + 256
        Text.Encoding.ASCII.GetBytes("DISK ONE").CopyTo(Image, Directory18 - 256 + &H90)
        For Each Entry In {New With {.Name = "GAME", .Slot = 0}, New With {.Name = "INTRO", .Slot = 1}}
            Dim Offset As Integer = Directory18 + Entry.Slot * 32
            Image(Offset + 2) = &H82
            Text.Encoding.GetEncoding(28591).GetBytes(Entry.Name.PadRight(16, ChrW(160))).CopyTo(Image, Offset + 5)
            Image(Offset + 30) = 3
        Next
        Directory.CreateDirectory(Folder & "disks")
        File.WriteAllBytes(Folder & "disks/disk1.d64", Image)
        File.WriteAllBytes(Folder & "hello.prg", {1, 8, 0, 0, 0})
    End Sub

    Private Sub SevenZip(ByVal Folder As String, ParamArray Args() As String)
        Dim Info As New ProcessStartInfo("/usr/bin/7z", String.Join(" ", Args.Select(Function(a) """" & a & """"))) With {.WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using Run As Process = Process.Start(Info)
            Run.StandardOutput.ReadToEnd()
            Run.WaitForExit()
            Assert.Equal(0, Run.ExitCode)
        End Using
    End Sub

End Class
