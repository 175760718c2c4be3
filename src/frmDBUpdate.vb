' Upgrades an older database, either by copying it into a new SQLite file or by rewriting one
' column in place, while showing progress. Source versions below "4.0" are read through OleDb from
' a Jet file, and their rows are copied into a SQLite file created by CreateNewDB. Versions from
' "4.0" up to below "4.3.0" recompute MainFiles.iArchivType inside the existing SQLite file.
' StartUpdate resets the shared counters and flags and starts BGW, DoWork streams counts through
' ReportProgress into BGW_ProgressChanged, and BGW_RunWorkerCompleted decides whether the form
' closes itself or waits for OK. All version tests are plain string comparisons, so "3.4" >= "3.1"
' holds because the characters are compared one by one.
Option Explicit On

Imports System.Data.OleDb

Public Class frmDBUpdate
    ''' <summary>
    ''' Target file of the copy: built by the constructor, replaced by the cmdPath dialog, then
    ''' replaced again by the path CreateNewDB returns inside DoWork.
    ''' </summary>
    Public NewDBPath As String
    ''' <summary>
    ''' Set only by the worker after a complete run; cmdOK_Click reads it to choose between closing
    ''' with OK and starting the update.
    ''' </summary>
    Private mSucceded As Boolean = False
    ''' <summary>
    ''' ReportProgress is used with absolute row counts in the percentage argument and an
    ''' ImportMessageTyp in UserState; BGW_ProgressChanged relies on that pairing.
    ''' </summary>
    Private WithEvents BGW As New System.ComponentModel.BackgroundWorker With {
        .WorkerReportsProgress = True,
        .WorkerSupportsCancellation = True
    }
    ''' <summary>
    ''' Measures the run time that ShowTimer displays; StartUpdate resets it before each run.
    ''' </summary>
    Private PerfTimer As New Stopwatch
    ''' <summary>
    ''' Written by cmdCancel on the UI thread and read by the worker only at batch commits;
    ''' ImportMessages overwrites it with the user's answer.
    ''' </summary>
    Private mfCancel As Boolean = False
    ''' <summary>
    ''' Rows handled so far, reported as the progress bar value and reset by StartUpdate.
    ''' </summary>
    Private miRowCounter As Integer = 0
    ''' <summary>
    ''' True from StartUpdate until a failed completion; it switches the behaviour of Timer1_Tick,
    ''' cmdCancel_Click and the Activated handler.
    ''' </summary>
    Private mUpdateStarted As Boolean = False

    ''' <summary>
    ''' Runs on the UI thread once DoWork has returned; e.Result is the Boolean DoWork stores, or
    ''' Nothing when DoWork exits early, which CBool turns into False.
    ''' </summary>
    Private Sub BGW_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGW.RunWorkerCompleted

        Timer1.Stop()
        PerfTimer.Stop()
        ShowTimer()

        ' False after a cancel, after an error, and for versions from "4.3.0" on, because neither
        ' DoWork branch runs for them.
        If CBool(e.Result) Then
            lblUpdate.Text = TranslateText("Die Datenbank wurde erfolgreich aktualisiert!")

            ' From "4.2" the form closes itself with OK. Older copies instead show the OK button,
            ' which closes the dialog because mSucceded is now True.
            If mSourceVersion >= "4.2" Then
                ' The guard keeps the value from becoming -1 when Maximum is 0.
                If progTest.Maximum > 0 Then progTest.Value = progTest.Maximum - 1
                progTest.Value = progTest.Maximum
                progTest.Refresh()
                lblUpdate.Refresh()

                ' Blocks the UI thread so the full bar and the success text stay visible for a
                ' moment before the dialog closes.
                System.Threading.Thread.Sleep(1500)
                DialogResult = DialogResult.OK
                Close()
            Else
                cmdOK.Text = TranslateText("OK")
                cmdOK.Visible = True
                cmdOK.Enabled = True
                cmdCancel.Enabled = False
            End If

        Else
            ' Clearing the flag makes Timer1 and the Activated handler treat the form as idle
            ' again.
            mUpdateStarted = False

            ' Below "4.2" the user may retry or pick another path; from "4.2" only Cancel is
            ' offered. Either way the expression on the next line leaves cmdCancel enabled and
            ' visible.
            cmdOK.Enabled = mSourceVersion < "4.2"
            cmdPath.Enabled = mSourceVersion < "4.2"

            cmdCancel.Enabled = mSourceVersion >= "4.2" OrElse cmdOK.Enabled
            cmdCancel.Visible = cmdCancel.Enabled

        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        ' cmdOK and cmdCancel carry no DialogResult of their own: Mono closes a dialog as soon as a
        ' button sets one. The handler sets OK once the copy succeeded, otherwise None so the form
        ' stays open.
        If mSucceded = True Then
            DialogResult = DialogResult.OK
        Else
            ' StartUpdate can return without starting when the target file exists, and None keeps
            ' the form open in both cases.
            StartUpdate()
            DialogResult = DialogResult.None
        End If
    End Sub

    Private Sub cmdPath_Click(sender As Object, e As EventArgs) Handles cmdPath.Click

        Dim FileName As String
        Dim NewPath As String

        ' The countdown is stopped first so it cannot start the update while the save dialog is
        ' open.
        Timer1.Stop()
        FileName = GetOnlyFileName(My.Computer.FileSystem.GetName(mSourcePath))
        ' Offers the source file name with ".db" in place of its extension, starting in the
        ' source's location.
        NewPath = SaveFile("Neue Datenbank", ".db", "", mSourcePath, FileName & ".db")

        ' An empty result is treated as a cancelled dialog. Otherwise the new path is shown and
        ' the update starts at once.
        If NewPath <> "" Then
            NewDBPath = NewPath
            ShowDBText()

            StartUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Prepares a value for a SQLite parameter and returns it as Object. DBNull passes through
    ''' unchanged, "T" forces a string, and "D" formats the date with DateToSQL and strips its
    ''' single quotes, because the value is bound as a parameter and not spliced into SQL text.
    ''' </summary>
    Private Function CheckField(Value As Object, Optional t As String = "")
        If IsDBNull(Value) Then
            CheckField = DBNull.Value
        ElseIf t = "T" Then
            CheckField = CStr(Value)
        ElseIf t = "D" Then
            CheckField = Replace(DateToSQL(CDate(Value)), "'", "")
        Else
            CheckField = Value
        End If
    End Function

    ''' <summary>
    ''' Invoke marshals the call to the UI thread synchronously, so the worker waits until the
    ''' question is answered. Only Msg_MsgBox_OKCancel is acted on, and mfCancel becomes True only
    ''' for Yes.
    ''' </summary>
    Private Sub ImportMessages(MsgEvent As ImportMsgEvent)
        If progTest.InvokeRequired Then
            progTest.Invoke(Sub() Me.ImportMessages(MsgEvent))
        Else
            Select Case MsgEvent.MessageTyp
                Case ImportMessageTyp.Msg_MsgBox_OKCancel
                    mfCancel = (MessageBox.Show(Me, MsgEvent.Message, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes)
            End Select
        End If
    End Sub

    Private Sub StartUpdate()
        Timer1.Stop()

        ' The copy refuses an existing target file. The early exit leaves mUpdateStarted False and
        ' the buttons unchanged.
        If mSourceVersion < "4.0" Then
            If FileExists(NewDBPath) Then
                MsgBox(TranslateText("Datei ist schon vorhanden: ") & NewDBPath, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If
        End If

        ' The shared state must be reset before the worker starts, because the worker reads it
        ' from another thread.
        mfCancel = False
        miRowCounter = 0
        mUpdateStarted = True
        cmdOK.Enabled = False
        cmdPath.Enabled = False

        lblUpdate.Text = TranslateText("Bitte haben Sie einen Moment Geduld...")

        If mSourceVersion < "4.0" Then
            lblUpdate.Text = lblUpdate.Text & ControlChars.NewLine & ControlChars.NewLine & mSourcePath &
                             ControlChars.NewLine & ControlChars.NewLine & " -> " & ControlChars.NewLine & ControlChars.NewLine & NewDBPath
        End If

        ' From here on Timer1 ticks show elapsed time, because mUpdateStarted is True.
        PerfTimer.Reset()
        PerfTimer.Start()
        Timer1.Start()

        ' RunWorkerAsync throws if the worker is still busy, so this must only run when no update
        ' is in progress.
        BGW.RunWorkerAsync()

    End Sub

    Private Sub BGW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BGW.DoWork
        ' Stays False unless a branch finishes without cancel or error.
        Dim Result As Boolean = False

        ' The copy runs in three passes, each committed in batches of iMaxCount rows: Category
        ' rows with iType=3 go to Category, Category rows with iType=1 go to MainFiles, and every
        ' C64Files row goes to C64Files.
        If mSourceVersion < "4.0" Then

            Dim drv As DataRow
            Dim oArais As OleDbConnection
            Dim cmd As OleDbCommand
            Dim mainFileType As Object
            Dim mainFileArchivType As Object
            Dim mainFileGB As Object
            Dim lStartCount As Object
            Dim tsLastStart As Object
            Dim iFileCount As Integer
            Dim iCount As Integer
            Dim iValue As Object
            Dim TotalCount As Integer
            Dim iMaxCount As Integer
            Dim da As OleDbDataAdapter
            Dim dt As DataTable
            Dim cn As SQLite.SQLiteConnection
            Dim sTrans As SQLite.SQLiteTransaction
            Dim cmd2 As SQLite.SQLiteCommand


            Try
                ' Zähler für Transaktionsblöcke
                iCount = 0

                ' An empty return means the new file could not be created. The exit skips
                ' e.Result, which then stays Nothing and counts as failure.
                NewDBPath = CreateNewDB(NewDBPath, NewDBMode.CreateTables, True)
                If NewDBPath = "" Then Exit Sub

                oArais = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mSourcePath & ";")
                oArais.Open()

                ' Anzahl Programme und Kategorien ermitteln
                cmd = New OleDbCommand("Select Count(ID) From C64Files", oArais)
                ' The progress maximum is the number of C64Files rows plus all Category rows, of
                ' any iType.
                iFileCount = cmd.ExecuteScalar
                cmd.CommandText = "Select Count(ID) From Category"
                iValue = cmd.ExecuteScalar

                ' Progress festlegen
                TotalCount = CInt(iFileCount) + CInt(iValue)
                BGW.ReportProgress(TotalCount, ImportMessageTyp.Msg_Prog_Start)

                ' The batch size is about 1% of the total, and CInt rounds half to even. For
                ' 12,345 rows it is 123. For 50 rows or fewer it is 0, so iCount never equals it
                ' after incrementing: each pass then runs in one transaction and cancel is never
                ' checked.
                iMaxCount = CInt(TotalCount / 100)

                ' The adapter shares cmd, so the CommandText changes on the next lines also change
                ' what da.Fill reads.
                da = New OleDbDataAdapter(cmd)
                dt = New DataTable

                cn = New SQLite.SQLiteConnection("Data Source=" & NewDBPath & ";PRAGMA synchronous = 1;")
                cn.Open()
                sTrans = cn.BeginTransaction
                cmd2 = cn.CreateCommand
                cmd.CommandText = "Select * From Category where iType=3"
                da.Fill(dt)

                cmd2.CommandText = "INSERT INTO Category (ID,tCategory) VALUES (@ID,@tCategory)"
                cmd2.Transaction = sTrans

                ' This pass counts rows but reports no progress and does not check for cancel.
                For Each drv In dt.Rows
                    With cmd2.Parameters
                        .Clear()
                        .AddWithValue("@ID", CheckField(drv("ID")))
                        .AddWithValue("@tCategory", CheckField(drv("tCategory"), "T"))
                    End With

                    cmd2.ExecuteNonQuery()
                    iCount += 1
                    If iCount = iMaxCount Then
                        sTrans.Commit()
                        sTrans = cn.BeginTransaction
                        iCount = 0
                    End If
                    miRowCounter += 1

                Next drv

                ' The commit is skipped when the transaction has already completed and no longer
                ' holds a connection.
                If Not sTrans.Connection Is Nothing Then
                    sTrans.Commit()
                End If

                ' Zähler zurück setzen
                dt.Clear()
                da.SelectCommand.CommandText = "Select * From Category where iType=1"
                da.Fill(dt)
                iCount = 0
                sTrans = cn.BeginTransaction

                cmd2.CommandText = "INSERT INTO MainFiles (ID,tFileName,tType,tPath,tUnpackPath,tImage,iFileType,iArchivType,tsCreated,tsChanged,tsLastStarted,iGB) VALUES (@ID,@tFileName,@tType,@tPath,@tUnpackPath,@tImage,@iFileType,@iArchivType,@tsCreated,@tsChanged,@tsLastStarted,@iGB)"
                cmd2.Transaction = sTrans

                For Each drv In dt.Rows
                    mainFileGB = DBNull.Value
                    ' GB_ID is read only for sources not starting with "3.", and tsLastStarted
                    ' only from "3.4" on, so columns absent from older files are never touched.
                    If Not mSourceVersion.StartsWith("3.") Then
                        If Not IsDBNull(drv("GB_ID")) Then
                            mainFileGB = drv("GB_ID")
                        End If
                    End If

                    tsLastStart = DBNull.Value
                    If mSourceVersion >= "3.4" Then
                        If Not IsDBNull(drv("tsLastStarted")) Then
                            tsLastStart = CDate(drv("tsLastStarted"))
                        End If
                    End If

                    ' An unknown extension gives type 0. "CAB" files then become ZIP and
                    ' everything else TXT, so "demo.cab" is stored as ZIP.
                    mainFileType = FileTypes.GetFileTypeByExtension(GetFileExtension(drv("tFile").ToString))
                    If mainFileType = 0 Then
                        If GetFileExtension(drv("tFile").ToString).ToUpper = "CAB" Then
                            mainFileType = FileType.ZIP
                        Else
                            mainFileType = FileType.TXT
                        End If
                    End If

                    ' The archive type is set only when an unpack path exists, and it is taken
                    ' from the extension of tPath.
                    mainFileArchivType = DBNull.Value
                    If Not IsDBNull(drv("tUnpackPath")) Then
                        mainFileArchivType = FileTypes.GetFileTypeByExtension(GetFileExtension(drv("tPath").ToString))
                    End If

                    With cmd2.Parameters
                        .Clear()
                        .AddWithValue("@ID", CheckField(drv("ID")))
                        .AddWithValue("@tFileName", CheckField(drv("tFile"), "T"))
                        .AddWithValue("@tType", CheckField(GetFileExtension(drv("tFile").ToString).ToLower, "T"))
                        .AddWithValue("@tPath", CheckField(drv("tPath"), "T"))
                        .AddWithValue("@tUnpackPath", CheckField(drv("tUnpackPath"), "T"))
                        .AddWithValue("@tImage", CheckField(drv("tImage"), "T"))
                        .AddWithValue("@iFileType", CheckField(CInt(mainFileType)))
                        .AddWithValue("@iArchivType", CheckField(mainFileArchivType))
                        .AddWithValue("@tsCreated", CheckField(drv("tsCreated"), "D"))
                        .AddWithValue("@tsChanged", DBNull.Value)
                        .AddWithValue("@tsLastStarted", CheckField(tsLastStart, "D"))
                        .AddWithValue("@iGB", CheckField(mainFileGB))
                    End With

                    cmd2.ExecuteNonQuery()
                    iCount += 1
                    ' Each full batch reports progress, commits, and only then honours a cancel
                    ' request. Answering No resets mfCancel and the copy goes on.
                    If iCount = iMaxCount Then
                        BGW.ReportProgress(miRowCounter, ImportMessageTyp.Msg_Prog_Value)
                        sTrans.Commit()

                        If mfCancel Then
                            ImportMessages(New ImportMsgEvent(TranslateText("Möchten Sie den Vorgang wirklich abbrechen?"), 0, ImportMessageTyp.Msg_MsgBox_OKCancel))
                            If mfCancel Then
                                ' The rows already committed stay in the new file, and because
                                ' mfCancel remains True the later passes, the Config row and the
                                ' index creation are all skipped.
                                Exit For
                            End If
                        End If

                        sTrans = cn.BeginTransaction
                        iCount = 0
                    End If
                    miRowCounter += 1

                Next drv

                If Not mfCancel Then
                    If Not sTrans.Connection Is Nothing Then
                        sTrans.Commit()
                    End If

                    dt.Clear()
                    da.SelectCommand.CommandText = "Select * From C64Files"
                    da.Fill(dt)
                    sTrans = cn.BeginTransaction
                    iCount = 0

                    cmd2.CommandText = "INSERT INTO C64Files (ID,tProgram,tOrgProgram,tExtension,iIndex,iSize,iStartCount,MainFiles_ID,tsCreated,tsLastStarted,iGB_ID,Category_ID) VALUES (@ID,@tProgram,@tOrgProgram,@tExtension,@iIndex,@iSize,@iStartCount,@MainFiles_ID,@tsCreated,@tsLastStarted,@iGB_ID,@Category_ID)"
                    cmd2.Transaction = sTrans

                    For Each drv In dt.Rows
                        mainFileGB = DBNull.Value
                        If Not mSourceVersion.StartsWith("3.") Then
                            If Not IsDBNull(drv("GB_ID")) Then
                                mainFileGB = drv("GB_ID")
                            End If
                        End If

                        lStartCount = DBNull.Value
                        tsLastStart = DBNull.Value
                        ' lStartCount and tsLastStarted exist in sources from "3.1" on.
                        If mSourceVersion >= "3.1" Then
                            If Not IsDBNull(drv("lStartCount")) Then
                                lStartCount = CInt(drv("lStartCount"))
                            End If
                            If Not IsDBNull(drv("tsLastStarted")) Then
                                tsLastStart = CDate(drv("tsLastStarted"))
                            End If
                        End If

                        With cmd2.Parameters
                            .Clear()
                            .AddWithValue("@ID", CheckField(drv("ID")))
                            .AddWithValue("@tProgram", CheckField(drv("tProgram"), "T"))
                            .AddWithValue("@tOrgProgram", CheckField(drv("tRealProgram"), "T"))
                            .AddWithValue("@tExtension", CheckField(drv("tExtension").ToString.ToUpper, "T"))
                            .AddWithValue("@iIndex", CheckField(drv("lIndex")))
                            .AddWithValue("@iSize", CheckField(drv("lSize")))
                            .AddWithValue("@iStartCount", CheckField(lStartCount))
                            ' Category_File and Category_User link each program to the MainFiles
                            ' and Category rows copied by the earlier passes.
                            .AddWithValue("@MainFiles_ID", CheckField(drv("Category_File")))
                            .AddWithValue("@Category_ID", CheckField(drv("Category_User")))
                            .AddWithValue("@tsCreated", CheckField(drv("tsCreated"), "D"))
                            .AddWithValue("@tsLastStarted", CheckField(tsLastStart, "D"))
                            .AddWithValue("@iGB_ID", CheckField(mainFileGB))
                        End With

                        cmd2.ExecuteNonQuery()
                        iCount += 1
                        If iCount = iMaxCount Then
                            BGW.ReportProgress(miRowCounter, ImportMessageTyp.Msg_Prog_Value)
                            sTrans.Commit()

                            If mfCancel Then
                                ImportMessages(New ImportMsgEvent(TranslateText("Möchten Sie den Vorgang wirklich abbrechen?"), 0, ImportMessageTyp.Msg_MsgBox_OKCancel))
                                If mfCancel Then
                                    Exit For
                                End If
                            End If

                            sTrans = cn.BeginTransaction
                            iCount = 0
                        End If
                        miRowCounter += 1

                    Next drv

                End If

                ' After a full copy this commits the last batch, fills the bar, and records the
                ' source version and time in Config.
                If Not mfCancel Then
                    If Not sTrans.Connection Is Nothing Then
                        sTrans.Commit()
                    End If
                    miRowCounter = TotalCount
                    BGW.ReportProgress(miRowCounter, ImportMessageTyp.Msg_Prog_Value)
                    ExecuteQuery(New SQLite.SQLiteCommand(cn), "INSERT INTO Config (ID,tItem,mConfig,tsCreated) Values (NULL,'Update','" & mSourceVersion.ToString & "','" & DateToSQL(Date.Now) & "')")
                End If
                ' Both connections are closed before CreateNewDB reopens the new file to add
                ' indexes.
                da.Dispose()
                oArais.Close()
                oArais = Nothing
                cn.Close()
                cn = Nothing

                If Not mfCancel Then
                    ' Indexes are created only after the bulk load has finished.
                    CreateNewDB(NewDBPath, NewDBMode.CreateIndexes, True)
                    mSucceded = True
                    Result = True
                End If

            Catch ex As Exception
                ' Result stays False, so the completion handler re-enables the controls for
                ' another attempt.
                If oArais IsNot Nothing Then oArais.Close()
                If cn IsNot Nothing Then cn.Close()
                MessageBox.Show("Error: " & ex.Message, "UpdateDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        ElseIf mSourceVersion < "4.3.0" Then

            ' The in-place path recomputes iArchivType, from the extension of tPath, for each
            ' MainFiles row with a non-empty tUnpackPath.
            Try
                Dim TotalCount As Integer
                Dim iCount As Integer = 0
                Dim iMaxCount As Integer
                Dim cn As New SQLite.SQLiteConnection("Data Source=" & mSourcePath)

                Using cn
                    cn.Open()

                    ' Progress festlegen
                    TotalCount = CInt(New SQLite.SQLiteCommand("Select Count(*) From MainFiles", cn).ExecuteScalar)

                    BGW.ReportProgress(TotalCount, ImportMessageTyp.Msg_Prog_Start)

                    iMaxCount = CInt(TotalCount / 100)

                    Dim sTrans As SQLite.SQLiteTransaction = cn.BeginTransaction
                    Dim cmd2 As New SQLite.SQLiteCommand(cn)
                    cmd2.CommandText = "Update MainFiles Set iArchivType=@iArchivType where ID=@ID"
                    cmd2.Transaction = sTrans
                    Using rdr = GetDataReader("Select ID,tPath,tUnpackpath from Mainfiles", cn)

                        If rdr.HasRows Then
                            While rdr.Read
                                ' A null tUnpackPath converts to "", so such rows are skipped but
                                ' still counted toward progress.
                                If rdr.GetValue(2).ToString <> "" Then
                                    With cmd2.Parameters
                                        .Clear()
                                        .AddWithValue("@iArchivType", FileTypes.GetFileTypeByExtension(GetFileExtension(rdr.GetValue(1).ToString)))
                                        .AddWithValue("@ID", rdr.GetValue(0).ToString)
                                        cmd2.ExecuteNonQuery()
                                        iCount += 1
                                    End With
                                End If

                                miRowCounter += 1
                                ' Progress is reported every iMaxCount rows read, and the guard
                                ' avoids Mod by zero.
                                If iMaxCount > 0 AndAlso miRowCounter Mod iMaxCount = 0 Then
                                    BGW.ReportProgress(miRowCounter, ImportMessageTyp.Msg_Prog_Value)
                                End If
                                ' Batches count updated rows only. When iMaxCount is 0 this
                                ' commits an empty transaction on every row until the first
                                ' update, and after that it never commits before the end.
                                If iCount = iMaxCount Then
                                    sTrans.Commit()
                                    sTrans = cn.BeginTransaction
                                    iCount = 0
                                End If
                            End While
                        End If
                    End Using

                    If Not sTrans.Connection Is Nothing Then
                        sTrans.Commit()
                    End If
                    sTrans.Dispose()

                    ' Werte übertragen
                    miRowCounter = TotalCount
                    BGW.ReportProgress(miRowCounter, ImportMessageTyp.Msg_Prog_Value)

                End Using

                mSucceded = True
                Result = True

            Catch ex As Exception
                MessageBox.Show("Error: " & ex.Message, "UpdateDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

        ' The completion handler reads this as its success flag.
        e.Result = Result

    End Sub

    ''' <summary>
    ''' Handles both Activated and Shown. While a run is going it only calls RefreshProgBar. For
    ''' "4.0" and later, Cancel is hidden only before the first run, so a failed run that reveals it
    ''' prevents any automatic restart.
    ''' </summary>
    Private Sub frmDBUpdate_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated, Me.Shown
        If mUpdateStarted Then
            RefreshProgBar()
        ElseIf mSourceVersion >= "4.0" And cmdCancel.Visible = False Then
            StartUpdate()
        End If
    End Sub

    Private Sub frmDBUpdate_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Keeps ticks from starting the update or touching controls after the form begins to
        ' close.
        Timer1.Stop()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Private mSourceVersion As String
    Private mSourcePath As String
    Public Sub New(OldVersion As String, OldDBPath As String)

        ' Runs InitializeComponent first, so the controls exist before the code below sets them.
        Me.New
        mSourceVersion = OldVersion
        mSourcePath = OldDBPath

        ' For a copy this proposes the source name with ".db" in the source's directory. It then
        ' starts a countdown: from Tag 11, ten ticks show "OK (10)" down to "OK (1)", and the next
        ' tick starts the update.
        If mSourceVersion < "4.0" Then
            Dim sFilename As String
            sFilename = GetOnlyFileName(My.Computer.FileSystem.GetName(mSourcePath))
            NewDBPath = ExtractDir(mSourcePath) & sFilename & ".db"
            ShowDBText()

            Timer1.Tag = 11
            Timer1.Start()
        Else
            ' Newer versions hide all buttons, and the Activated handler starts the update on its
            ' own.
            lblUpdate.Text = TranslateText("Datenbank wird aktualisiert...")
            cmdOK.Visible = False
            cmdPath.Visible = False
            cmdCancel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' During a run this only requests cancel, and the worker asks for confirmation at its next
    ''' batch commit. Before a run it closes the dialog with Cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        If mUpdateStarted Then
            mfCancel = True
            DialogResult = DialogResult.None
        Else
            DialogResult = DialogResult.Cancel

            Timer1.Stop()
            Close()
        End If
    End Sub

    Private Sub RefreshProgBar()

        ' Goes through ImportMessages, which acts only on Msg_MsgBox_OKCancel, so this message
        ' causes no change.
        ImportMessages(New ImportMsgEvent(miRowCounter.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

    End Sub

    Private Sub ShowDBText()
        lblUpdate.Text = TranslateText("Die Datenbank muss in ein neues Format kopiert werden!")
        lblUpdate.Text = lblUpdate.Text & ControlChars.NewLine & ControlChars.NewLine & TranslateText("Alte Datenbank: ")
        lblUpdate.Text = lblUpdate.Text & ControlChars.NewLine & ControlChars.NewLine & mSourcePath
        lblUpdate.Text = lblUpdate.Text & ControlChars.NewLine & ControlChars.NewLine & TranslateText("Neue Datenbank: ")
        lblUpdate.Text = lblUpdate.Text & ControlChars.NewLine & ControlChars.NewLine & NewDBPath
    End Sub

    Private Sub ShowTimer()
        Dim ts As TimeSpan = PerfTimer.Elapsed
        Dim timestr As String

        ' Only the minute and second parts are used, so 1 h 2 min 5 s is shown as "02:05".
        timestr = String.Format("{0:00}:{1:00}", ts.Minutes, ts.Seconds)
        lblWork.Text = TranslateText("Dauer: ") & timestr
    End Sub

    ''' <summary>
    ''' Each tick updates the elapsed time while a run is going; otherwise it advances the countdown
    ''' that Tag holds.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If mUpdateStarted Then
            ShowTimer()

        ElseIf Timer1.Tag = 1 Then
            Timer1.Stop()
            StartUpdate()

        Else
            Timer1.Tag = Timer1.Tag - 1
            cmdOK.Text = TranslateText("OK") & " (" & Timer1.Tag.ToString & ")"
        End If

    End Sub

    Private Sub frmDBUpdate_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Translates the form's texts when it loads.
        TranslateForm(Me, True, False)
    End Sub

    ''' <summary>
    ''' ProgressPercentage holds absolute counts here: Msg_Prog_Start sets Maximum to the total
    ''' number of rows, and Msg_Prog_Value sets the current row count.
    ''' </summary>
    Private Sub BGW_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BGW.ProgressChanged
        Select Case CType(e.UserState, ImportMessageTyp)
            Case ImportMessageTyp.Msg_Prog_Start
                progTest.Maximum = e.ProgressPercentage
                progTest.Value = 0
                progTest.Visible = True
            Case ImportMessageTyp.Msg_Prog_Value
                progTest.Value = e.ProgressPercentage
        End Select
    End Sub

End Class
