Imports System.Data.SQLite
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The database jobs: an old archive converted (B4), an older 4.x database updated in place and
''' switched in the sidebar (B2), a sidebar entry removed with its file (B3), lost files restored
''' and deleted (B5), the database compacted when offered after opening (B6). New databases (B1):
''' StartupTests.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' Paths written into the SQL use the platform's separator, so they match the files created on
    ''' disk.
    ''' </summary>
    Private Shared ReadOnly Sep As Char = Path.DirectorySeparatorChar

    <Fact> Public Sub OldArchiveIsConvertedAndOpened()
        Dim Folder As String = NewFolder("mdb")
        ' The old tables of a 3.x archive, as frmDBUpdate reads them.
        RunSQL(Folder & "Old.mdb",
               "CREATE TABLE Config (ID INTEGER, tItem TEXT, mConfig TEXT)",
               "INSERT INTO Config VALUES (1,'Version','3.5.0')",
               "CREATE TABLE Category (ID INTEGER, iType INTEGER, tCategory TEXT, tFile TEXT, tPath TEXT, tUnpackPath TEXT, tImage TEXT, tsCreated DATETIME, tsLastStarted DATETIME, GB_ID INTEGER)",
               "INSERT INTO Category (ID,iType,tCategory) VALUES (1,3,'Spiele')",
               "INSERT INTO Category VALUES (2,1,NULL,'Hero.d64','C:\Games\Hero.d64',NULL,'HERO DISK','2010-05-01 12:00:00','2011-01-02 10:00:00',NULL)",
               "INSERT INTO Category VALUES (3,1,NULL,'Games.zip','C:\Games\Games.zip','Games\Bruce.prg',NULL,'2010-05-01 12:00:00',NULL,NULL)",
               "CREATE TABLE C64Files (ID INTEGER, tProgram TEXT, tRealProgram TEXT, tExtension TEXT, lIndex INTEGER, lSize INTEGER, lStartCount INTEGER, tsCreated DATETIME, tsLastStarted DATETIME, Category_File INTEGER, Category_User INTEGER, GB_ID INTEGER)",
               "INSERT INTO C64Files VALUES (10,'H.E.R.O.','H.E.R.O.','prg',1,120,3,'2010-05-01 12:00:00','2011-01-02 10:00:00',2,1,NULL)",
               "INSERT INTO C64Files VALUES (11,'BRUCE LEE','BRUCE LEE','prg',0,80,NULL,'2010-05-01 12:00:00',NULL,3,NULL,NULL)")

        ' The user starts the copy with OK and closes the dialog with OK when it is done.
        Answer("frmDBUpdate", Function(f) ClickOK(DirectCast(f, frmDBUpdate)))
        ' Answer runs on its own thread and must start before OpenDatabase, which stays blocked
        ' while the update dialog is shown modally.
        Assert.True(UI(Function() CBool(CallPrivate(Main, "OpenDatabase", Folder & "Old.mdb"))))

        Dim NewDB As String = Folder & "Old.db"
        ' The converted database sits beside the old one under the same name with the .db
        ' extension.
        Assert.Equal(NewDB, UI(Function() Config("DBPath").Value))
        Assert.Equal(2, UI(Function() Member(Of SQLDataGrid)("MainFileList").RowCount))
        ' Category rows of iType 1 become MainFiles with the same IDs. The zip entry with an
        ' unpack path gets file and archive type 12, while the d64 has type 1 and no archive type.
        Assert.Equal("2:Hero.d64:d64:1:;3:Games.zip:zip:12:12", Query(NewDB, "Select group_concat(ID||':'||tFileName||':'||tType||':'||iFileType||':'||ifnull(iArchivType,''),';') From MainFiles"))
        ' IDs are kept: Category_File becomes MainFiles_ID, Category_User becomes Category_ID and
        ' lStartCount becomes iStartCount. Extensions are upper-cased and tRealProgram goes to
        ' tOrgProgram; nulls stay empty.
        Assert.Equal("10:2:PRG:3:1:H.E.R.O.;11:3:PRG:::BRUCE LEE", Query(NewDB, "Select group_concat(ID||':'||MainFiles_ID||':'||tExtension||':'||ifnull(iStartCount,'')||':'||ifnull(Category_ID,'')||':'||tOrgProgram,';') From C64Files"))
        Assert.Equal("Spiele", Query(NewDB, "Select group_concat(tCategory) From Category"))
        ' The old archive's version is kept under the item 'Update'.
        Assert.Equal("3.5.0", Query(NewDB, "Select mConfig From Config where tItem='Update'"))
    End Sub

    <Fact> Public Sub OlderDatabaseIsUpdatedInPlaceAndSwitched()
        Dim Folder As String = NewFolder("db40")
        Dim Current As String = CreateNewDB(Folder & "Current.db", NewDBMode.NewDB_All, False)
        ' A 4.0 database: no favourites yet, archive types not set.
        Dim OldDB As String = CreateNewDB(Folder & "Old40.db", NewDBMode.NewDB_All, False)
        ' SQLite will not drop an indexed column, so the favourite indexes are dropped before the
        ' columns.
        RunSQL(OldDB, "DROP INDEX IDX_MainFiles_Favorite", "DROP INDEX IDX_C64Files_Favorite",
               "ALTER TABLE MainFiles DROP COLUMN iFavorite", "ALTER TABLE C64Files DROP COLUMN iFavorite",
               "UPDATE Config SET mConfig='4.0' WHERE tItem='Version'",
               "INSERT INTO MainFiles (ID,tFileName,tType,tPath,tUnpackPath,iFileType) VALUES (1,'Bruce.prg','prg','C:\Games\Games.zip','Games\Bruce.prg',4)")
        ' Current is opened first, so it has a sidebar entry to switch back to.
        UI(Function() CallPrivate(Main, "OpenDatabase", Current))

        Answer("frmDBUpdate", Function(f) ClickOK(DirectCast(f, frmDBUpdate)))
        Assert.True(UI(Function() CBool(CallPrivate(Main, "OpenDatabase", OldDB))))
        ' The update sets archive type 12 for the zipped program and adds iFavorite with 0.
        Assert.Equal("12:0", Query(OldDB, "Select iArchivType||':'||iFavorite From MainFiles"))
        ' Version rows are read newest ID first, and the newest must be the program's own version.
        Assert.Equal(GetVersion(), Query(OldDB, "Select mConfig From Config where tItem='Version' order by ID desc"))
        Assert.EndsWith(OldDB, UI(Function() Main.Text))

        ' Back to the other database through its sidebar entry.
        UI(Sub() SideBarClick(Current, MouseButtons.Left))
        Assert.Equal(Current, UI(Function() Config("DBPath").Value))
        Assert.True(UI(Function() Main.SideBar.Groups(GetViewText(View.Database)).Buttons(Current).Checked))
    End Sub

    <Fact> Public Sub DatabaseEntryIsRemovedWithItsFile()
        Dim Folder As String = NewFolder("remove")
        Dim Other As String = CreateNewDB(Folder & "Other.db", NewDBMode.NewDB_All, False)
        Dim Current As String = CreateNewDB(Folder & "Current.db", NewDBMode.NewDB_All, False)
        UI(Function() CallPrivate(Main, "OpenDatabase", Other))
        ' Both databases are opened so each has a sidebar entry; Current is the one left open.
        UI(Function() CallPrivate(Main, "OpenDatabase", Current))

        ' Löschen is disabled on the open database; a click on it must not offer the dialog.
        Dim Offered As Boolean = False
        Answer("frmDeleteFiles", Function(f)
                                     Offered = True
                                     DirectCast(f, frmDeleteFiles).cmdCancel.PerformClick()
                                     Return True
                                 End Function, 2)
        UI(Sub()
               SideBarClick(Current, MouseButtons.Right)
               ' The Click event is raised directly on the disabled item, so the program's handler
               ' itself must refuse.
               GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Main.popDeleteDB, {EventArgs.Empty})
               Main.popDeleteDB.Close()
           End Sub)
        Thread.Sleep(2500)
        Assert.False(Offered)

        ' Right click on the other database > Löschen, "DB + PC".
        Answer("frmDeleteFiles", Function(f)
                                     ' "DB + PC" removes the file from disk as well as the entry.
                                     DirectCast(f, frmDeleteFiles).optDBandPC.Checked = True
                                     DirectCast(f, frmDeleteFiles).cmdOK.PerformClick()
                                     Return True
                                 End Function)
        UI(Sub()
               SideBarClick(Other, MouseButtons.Right)
               Main.popDelete.PerformClick()
               Main.popDeleteDB.Close()
           End Sub)
        ' The file is gone, the open database is untouched, and the entry has left both Config and
        ' the sidebar.
        Assert.False(File.Exists(Other))
        Assert.True(File.Exists(Current))
        Assert.False(UI(Function() Config.Databases.ContainsValue(Other)))
        Assert.Null(UI(Function() Main.SideBar.Groups(GetViewText(View.Database)).Buttons(Other)))
    End Sub

    <Fact> Public Sub LostFilesAreRestoredAndDeleted()
        Dim Folder As String = NewFolder("lost")
        Directory.CreateDirectory(Folder & "moved")
        File.WriteAllText(Folder & "moved" & Sep & "Hero.d64", "")
        File.WriteAllText(Folder & "Here.prg", "")
        Dim DBPath As String = CreateNewDB(Folder & "Lost.db", NewDBMode.NewDB_All, False)
        ' ID 1 is lost but exists in "moved", ID 2 is at its stored path, IDs 3 and 4 are in a zip
        ' that does not exist, and ID 5 is lost and missing from "moved".
        RunSQL(DBPath, "INSERT INTO MainFiles (ID,tFileName,tType,tPath,tUnpackPath,iFileType,iBlocksfree) VALUES " &
               "(1,'Hero.d64','d64','" & Folder & "old" & Sep & "Hero.d64',NULL,1,600),(2,'Here.prg','prg','" & Folder & "Here.prg',NULL,4,NULL)," &
               "(3,'a.prg','prg','" & Folder & "Games.zip','a.prg',4,NULL),(4,'b.prg','prg','" & Folder & "Games.zip','b.prg',4,NULL)," &
               "(5,'Zap.d64','d64','" & Folder & "old" & Sep & "Zap.d64',NULL,1,NULL)",
               "INSERT INTO C64Files (ID,MainFiles_ID,tProgram,tExtension,iIndex,iSize) VALUES (1,1,'HERO','PRG',0,20),(2,3,'A','PRG',0,4)")
        UI(Function() CallPrivate(Main, "OpenDatabase", DBPath))

        ' The user points frmSearchPath from the old folder to the folder Hero.d64 moved to, where
        ' Zap.d64 is not, then deletes the rest.
        Dim SearchedPath As String = Nothing
        Answer("frmSearchPath", Function(f)
                                    With DirectCast(f, frmSearchPath)
                                        SearchedPath = .cboLostPath.Text
                                        ' Picks the lost folder "old" from the list of lost paths.
                                        .cboLostPath.SelectedItem = .cboLostPath.Items.Cast(Of String).Single(Function(Item) Item.TrimEnd(Sep).EndsWith("old"))
                                        .lblNewPath.Text = Folder & "moved"
                                        ' Setting the label in code does not enable OK, so it is
                                        ' enabled by hand.
                                        .cmdOK.Enabled = True
                                        .cmdOK.PerformClick()
                                    End With
                                    Return True
                                End Function)
        ' One button per finished run, clicked in this order.
        Dim Steps As New Queue(Of String)({"cmdRecoverPath", "cmdDelete", "cmdCancel"})
        Answer("frmProcess", Function(f)
                                 Dim Dialog As frmProcess = DirectCast(f, frmProcess)
                                 ' A finished run leaves OK on the cancel button.
                                 If Dialog.cmdCancel.Text = TranslateText("OK") Then
                                     DirectCast(Dialog.Controls.Find(Steps.Dequeue, True)(0), Button).PerformClick()
                                 End If
                                 ' Returning True once the queue is empty stops the player.
                                 Return Steps.Count = 0
                             End Function)
        UI(Sub() CallPrivate(Main, "DoCommand", "CHECKDB"))

        Assert.Empty(Steps)
        ' The lost-path combo first showed the "all" choice.
        Assert.Equal(TranslateText("Alle"), SearchedPath)
        Assert.True(File.Exists(CStr(Query(DBPath, "Select tPath From MainFiles where ID=1"))))
        ' Hero.d64 was restored and Here.prg was kept; the zip entries and Zap.d64 were deleted.
        Assert.Equal("1,2", Query(DBPath, "Select group_concat(ID) From MainFiles"))
        ' C64 row 2 belonged to deleted main file 3, so it is gone too.
        Assert.Equal("1", Query(DBPath, "Select group_concat(ID) From C64Files"))
    End Sub

    <Fact> Public Sub DatabaseIsCompactedWhenOffered()
        Dim DBPath As String = CreateNewDB(NewFolder("compact") & "Compact.db", NewDBMode.NewDB_All, False)
        ' A compaction date far older than the 30 days set below makes opening offer the
        ' compaction.
        RunSQL(DBPath, "INSERT INTO Config (tItem,mConfig) VALUES ('LastDBCompressed','2020-01-01 00:00:00')")
        Dim Days As String = Config("DaysToRemember").Value, CloseForm As String = Config("AfterActionCloseForm").Value
        UI(Sub()
               ' The settings are changed only around OpenDatabase and restored right after it.
               Config("DaysToRemember").Value = "30"
               Config("AfterActionCloseForm").Value = "True"
               CallPrivate(Main, "OpenDatabase", DBPath)
               Config("DaysToRemember").Value = Days
               Config("AfterActionCloseForm").Value = CloseForm
           End Sub)
        SyncLock Messages
            ' The offer names the last compaction date as stored.
            Assert.Contains(TranslateText("Letzte Aktion am: ") & "2020-01-01 00:00:00", Messages)
        End SyncLock
        ' Compacting stores today's date.
        Assert.StartsWith(Date.Now.ToString("yyyy-MM-dd"), CStr(Query(DBPath, "Select mConfig From Config where tItem='LastDBCompressed'")))
    End Sub

#Region "Helpers"

    Private Shared Sub RunSQL(DBPath As String, ParamArray Statements() As String)
        Using Connection As New SQLiteConnection("Data Source=" & DBPath)
            Connection.Open()
            Using Command As New SQLiteCommand(Connection)
                For Each Statement As String In Statements
                    ' The statements run in order on one connection, so tables exist before rows
                    ' are inserted into them.
                    ExecuteQuery(Command, Statement)
                Next
            End Using
        End Using
    End Sub

    Private Shared Function Query(DBPath As String, SQL As String) As Object
        Using Connection As New SQLiteConnection("Data Source=" & DBPath)
            Connection.Open()
            ' GetValue returns a single value, so the tests' queries aggregate with group_concat.
            Return GetValue(SQL, Connection)
        End Using
    End Function

    ''' <summary>
    ''' Clicks the dialog's OK once it can be clicked; True when that closed the dialog with OK.
    ''' </summary>
    Private Shared Function ClickOK(Dialog As frmDBUpdate) As Boolean
        ' Called on every poll: the first OK starts the copy, and once the copy is done OK is
        ' clickable again and closes the dialog.
        If Dialog.cmdOK.Visible AndAlso Dialog.cmdOK.Enabled Then Dialog.cmdOK.PerformClick()
        ' False while the copy runs keeps the player polling.
        Return Dialog.DialogResult = DialogResult.OK
    End Function

    Private Shared Sub SideBarClick(DBPath As String, MouseButton As MouseButtons)
        ' The sidebar button is looked up by its database path in the Database group; the click is
        ' placed at 10,10.
        CallPrivate(Main, "SideBar_Click", Main.SideBar, New SideBarEventArgs(Main.SideBar.Groups(GetViewText(View.Database)).Buttons(DBPath), MouseButton, 10, 10))
    End Sub

#End Region

End Class

''' <summary>
''' Lets a test answer modal dialogs without blocking itself: each Answer starts a polling thread
''' that finds the dialog by name and drives it on the program's thread.
''' </summary>
Friend Module DialogPlayer

    ''' <summary>
    ''' Plays the user on a dialog the program shows modally: while it is shown, Act runs on the
    ''' program's thread every 200 ms until it returns True (its part done). Gives up when the
    ''' dialog is not shown within Seconds.
    ''' </summary>
    Public Sub Answer(FormName As String, Act As Func(Of Form, Boolean), Optional Seconds As Integer = 60)
        ' A separate thread is needed because the call that shows a modal dialog does not return
        ' until it closes, so Answer must be called before that call.
        Dim Player As New Thread(Sub()
                                     Dim Until As Date = Now.AddSeconds(Seconds), Seen As Boolean = False
                                     Do
                                         ' Once seen, a closed dialog or a hidden one kept for the next call ends the play.
                                         Dim Dialog As Form = OpenForm(FormName)
                                         Dim Shown As Boolean = Dialog IsNot Nothing AndAlso Dialog.Visible
                                         ' Before the dialog is seen, only the deadline ends the
                                         ' loop; once it has been seen, its disappearance ends it
                                         ' and the deadline no longer counts.
                                         If If(Seen, Not Shown, Now > Until) Then Exit Do
                                         If Shown AndAlso Not Seen Then
                                             ' Mono reports it visible before its Load and VisibleChanged have run.
                                             Seen = True
                                             Thread.Sleep(300)
                                         ElseIf Shown Then
                                             Try
                                                 ' Act runs through Invoke on the dialog's own
                                                 ' thread; a dialog that closes meanwhile raises one
                                                 ' of the exceptions ignored below, and the loop then
                                                 ' finds it gone.
                                                 If CBool(Dialog.Invoke(Function() Act(Dialog))) Then Exit Do
                                             Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                                             Catch ex As Exception
                                                 ' A failed step closes the dialog, so the test goes on to fail on its checks.
                                                 Console.WriteLine(FormName & ": " & ex.ToString)
                                                 Dialog.Invoke(Sub() Dialog.Close())
                                                 Exit Do
                                             End Try
                                         End If
                                         ' Polling is quick until the dialog appears and slower
                                         ' while it is being answered.
                                         Thread.Sleep(If(Seen, 200, 50))
                                     Loop
                                 End Sub)
        ' A background thread does not keep the test process alive if its dialog never closes.
        Player.IsBackground = True
        Player.Start()
    End Sub

End Module
