' Runs one long catalog job chosen by clsProcess.Action on a BackgroundWorker and lists its
' progress in a virtual-mode grid. The first Activated/Shown starts the worker, except for
' SearchPrg, which waits for the search button. DoWork calls the routine for the action, and
' RunWorkerCompleted writes summary rows, sets Params.Result flags and may close the form. Worker
' code and the import object report through ImportMessages, which runs on the UI thread. VerifyDB
' fills dsLostFiles, whose X column links missing paths to grid rows for the later delete and
' restore-path jobs.
Imports System.Data.SQLite
Imports System.IO
Imports System.Threading
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports System.Reflection

Public Class frmProcess
  ''' <summary>
  ''' One line of the result grid. Since dvResult is in virtual mode, CellValueNeeded and
  ''' RowPrePaint read these items from RowCol by row index. IconType 0 shows no icon, and any other
  ''' value picks Params.ImageLst image IconType - 1. _Font stays Nothing unless a message strikes
  ''' the row out or makes it bold.
  ''' </summary>
  Private Class GridItem

    Sub New(FileType As Integer, Message As String)
      Me.IconType = FileType
      Me.Text = Message
    End Sub

    Public IconType As Integer
    Public Text As String
    Public _Font As Font

  End Class

  ''' <summary>
  ''' WorkerSupportsCancellation lets CancelProcess call CancelAsync. The work routines stop on
  ''' mCancelSearch rather than on CancellationPending.
  ''' </summary>
  Private WithEvents BGW As New BackgroundWorker With {.WorkerSupportsCancellation = True}
  ''' <summary>
  ''' Filled by VerifyDB with one row per single file and one row per archive path (ID 0, ZipFiles =
  ''' number of entries). Column X holds the RowCol index of the row showing a missing path. It is
  ''' DBNull for files that exist and for rows already deleted or relocated, so later passes skip
  ''' them.
  ''' </summary>
  Private dsLostFiles As DataSet
  Private ImportProcess As clsImport
  ''' <summary>
  ''' Describes the single file for Action_ImportFile, filled by CreateSearchInfo, and is replaced
  ''' for each file in RefreshFiles.
  ''' </summary>
  Private ImportInfo As New FileSearchInfo
  Private Params As clsProcess
  ''' <summary>
  ''' Backing list of the grid. dvResult.RowCount may lag behind its count, because InsertRow only
  ''' syncs at some counts; ShowLastRow and RunWorkerCompleted catch it up.
  ''' </summary>
  Private RowCol As List(Of GridItem)
  Private PerfTimer As New Stopwatch
  ''' <summary>
  ''' Polled by every work loop and set by CancelProcess or by a Cancel answer to an OK/Cancel
  ''' message. CancelPressed is True once a job has finished or been cancelled, so the next Cancel
  ''' press or close goes through. mCloseWhenDone asks RunWorkerCompleted to close the form.
  ''' </summary>
  Private mCancelSearch As Boolean
  Private CancelPressed As Boolean
  Private mCloseWhenDone As Boolean
  Private mfActivated As Boolean        'Dialog wurde bereits angezeigt
  Private mMsgCount As Integer
  ''' <summary>
  ''' Number of missing entries found by VerifyDB. Archive rows count every entry inside them, not
  ''' once per path. The delete and restore jobs lower it, and SetOKButton shows the delete button
  ''' only while it is above zero.
  ''' </summary>
  Private mNotFound As Integer
  Private SearchOptions As ImportMods = 0
  ''' <summary>
  ''' Activated stores MaxC64FileID and MaxMainFileID here so that RunWorkerCompleted can count new
  ''' rows after an import. The other jobs reuse lFileCount as their own counter or result, for
  ''' example the copied files, the compare verdict, the clipboard row index and the VerifyDB
  ''' progress.
  ''' </summary>
  Private lC64Count As Integer
  Private lFileCount As Integer
  ''' <summary>
  ''' Reused per job: the file total of the folder pre-count, then the files imported, the files
  ''' refreshed, or the entries whose path was restored.
  ''' </summary>
  Private mFilesSearched As Integer
  ''' <summary>
  ''' Number of files between progress-bar updates during a folder import, set in DoWork and at
  ''' least 1.
  ''' </summary>
  Private miStepProgressBar As Integer
  Private miSelectedRow As Integer
  ''' <summary>
  ''' mNewPath and mOldPath are the folder to scan and the old-folder filter for restoring lost
  ''' paths. CopyDataGridViewToClipboard also uses mNewPath to hand its text to RunWorkerCompleted.
  ''' </summary>
  Private mNewPath As String
  Private mOldPath As String
  Private Const Col_Icon As Integer = 0
  Private Const Col_Text As Integer = 1

  Public Event WindowIsMinimized(sender As Object, e As EventArgs)

  ''' <summary>
  ''' Shows the errors gathered by the import object in a modal dialog. The button only appears
  ''' after a Msg_Error message while that list has entries.
  ''' </summary>
  Private Sub btnError_Click(sender As Object, e As EventArgs) Handles btnError.Click

    Using frmErr As New frmError
      frmErr.ErrorList = ImportProcess.ErrorList
      frmErr.ShowDialog()
    End Using

  End Sub

  Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
    CancelProcess()
  End Sub

  ''' <summary>
  ''' Starts the search for the program name typed; an empty name would import instead, so it is
  ''' not started.
  ''' </summary>
  Private Sub cmdStartSearch_Click(sender As Object, e As EventArgs) Handles cmdStartSearch.Click
    If txtSearch.Text.Trim = "" Then Exit Sub
    ' Disabling the group blocks a second start while BGW is busy, since RunWorkerAsync throws on
    ' a busy worker. Nothing in this form enables the group again.
    grpSearch.Enabled = False
    Timer1.Start()
    ' The trimmed text arrives in DoWork as e.Argument and becomes the import object's
    ' SearchString.
    BGW.RunWorkerAsync(txtSearch.Text.Trim)
  End Sub

  Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click

    ' The count shown is mNotFound, so an archive path adds one for each of its entries.
    If MessageBox.Show(TranslateText("Anzahl der zu löschenden Dateien: ") + mNotFound.ToString, TranslateText("Löschen"),
                       MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

      ' SetOKButton left CancelPressed True after the verify run. Resetting it makes the Cancel
      ' button stop this new job instead of closing the form.
      mCancelSearch = False
      CancelPressed = False
      cmdDelete.Enabled = False
      cmdRecoverPath.Enabled = False
      cmdCancel.Text = TranslateText("Abbrechen")
      ' Switching the action reroutes both DoWork and RunWorkerCompleted to the delete branch for
      ' this second run of the same form.
      Params.Action = Actions.Action_DeleteLostFiles
      Timer1.Start()
      BGW.RunWorkerAsync()

    End If

  End Sub

  Private Sub cmdRecoverPath_Click(sender As Object, e As EventArgs) Handles cmdRecoverPath.Click

    ' After a copy, move or extraction, RunWorkerCompleted relabels this button to open the target
    ' folder. After VerifyDB it starts the search for a new location of the missing files.
    Select Case Params.Action
      Case Actions.Action_CopyFile, Actions.Action_ExtractPRG, Actions.Action_MoveFile
        ' This opens the target folder of the finished copy, move or extraction in Explorer. Its
        ' closing backslash would escape the quote in Mono's argument split.
        Process.Start("explorer", "/e,""" + GetShortPath(Params.Path).TrimEnd("\"c) + """")
      Case Else
        Dim frm As New frmSearchPath(dsLostFiles, mNewPath)

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
          ' NewPath is the folder tree to scan. SearchPath limits matching to rows whose stored
          ' folder starts with it, and an empty value matches all rows.
          mNewPath = frm.NewPath
          mOldPath = frm.SearchPath
          mCancelSearch = False
          CancelPressed = False
          cmdDelete.Enabled = False
          cmdRecoverPath.Enabled = False
          cmdCancel.Text = TranslateText("Abbrechen")
          Params.Action = Actions.Action_RestoreLostPath
          Timer1.Start()
          BGW.RunWorkerAsync()
        End If

        frm.Dispose()
    End Select

  End Sub

  ''' <summary>
  ''' Walks the folder tree under sNewPath depth first and calls CheckLostFiles once for each
  ''' folder, the start folder before its subfolders. A row matched in one folder gets X cleared
  ''' there, so folders visited later cannot match it again. In effect, the first folder in this
  ''' order that holds the file name wins.
  ''' </summary>
  Private Function SearchLostFiles(ByVal sNewPath As String, ByVal tOldPath As String) As Integer

    Dim hSearchHandle As SafeFindHandle = Nothing
    Dim W32FindData As W32Find_Data

    ' The file names below are appended straight to sNewPath, so it is qualified first.
    sNewPath = QualifyPath(sNewPath)
    W32FindData = New W32Find_Data((sNewPath + "*.*"))
    ShowProcess(sNewPath)
    ' The folder itself is checked before its subfolders are listed.
    SearchLostFiles = SearchLostFiles + CheckLostFiles(sNewPath, tOldPath)

    ' Stops before listing subfolders once the summed return value reaches mNotFound. With
    ' mNotFound at zero it returns at once.
    If SearchLostFiles >= mNotFound Then Exit Function

    hSearchHandle = FindFirstFile((sNewPath + "*.*"), W32FindData)
    ' An invalid handle, for example on a folder that cannot be read, is only shown in the path
    ' label, and that subtree is skipped.
    If hSearchHandle.IsInvalid Then
      ShowProcess("Error to search: " + sNewPath)
    Else
      Dim AllDone As Boolean = True
      While AllDone
        If mCancelSearch Then Exit While

        ' Only folders matter here. Files are not listed, because CheckLostFiles tests each wanted
        ' name directly with FileExists.
        If CBool(W32FindData.dwFileAttributes And FileAttributes.Directory) Then
          '-- folder
          If W32FindData.cFileName.StartsWith(".") = False Then
            ' Skipping names that start with "." leaves out "." and "..", and also any other
            ' folder whose name starts with a dot.
            SearchLostFiles = SearchLostFiles + SearchLostFiles(sNewPath & W32FindData.cFileName & "\", tOldPath)
          End If
        End If

        ' Each FindNextFile call gets a fresh structure.
        W32FindData = New W32Find_Data(sNewPath)
        AllDone = FindNextFile(hSearchHandle, W32FindData)
      End While
    End If

    hSearchHandle.Close()

  End Function

  ''' <summary>
  ''' Checks each open row of dsLostFiles against one folder. The candidate path is the folder plus
  ''' the file name of the stored path. If the old-folder filter passes and the file exists there,
  ''' MainFiles.tPath is rewritten. An ID 0 row updates every MainFiles row with that old path, so
  ''' all entries of one archive move together. Other rows update by ID. Hits open transactions as
  ''' needed and commit them in batches.
  ''' </summary>
  Private Function CheckLostFiles(ByVal tSearchPath As String, ByVal tOldPath As String) As Integer

    Dim sCurPath As String
    Dim FileFound As Boolean
    Dim IsProceed As Boolean
    Dim SearchCount As Integer
    Dim PossibleFiles As Integer
    Dim Steps As Integer
    Dim MainFile_ID As Integer
    Dim tSearchFile As String = ""
    Dim TransCount As Integer
    Dim SQTrans As SQLiteTransaction

    TransCount = 0
    ' One progress update per fiftieth of mNotFound: 230 missing gives a step of 4, and fewer than
    ' 50 gives a step of 1.
    Steps = mNotFound \ 50
    If Steps < 1 Then Steps = 1

    Try

      Using SqLite As New SQLite.SQLiteConnection(ConnectionPath)
        SqLite.Open()

        Using SqLCmd As New SQLite.SQLiteCommand(SqLite)

          ' The progress bar restarts for every folder visited, because this runs once per folder.
          ImportMessages(New ImportMsgEvent(mNotFound.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
          For Each DRow As DataRow In dsLostFiles.Tables(0).Rows

            If mCancelSearch Then Exit For
            ' Rows whose file exists or that were already handled have no X and are neither
            ' checked nor counted.
            If IsDBNull(DRow("X")) Then Continue For

            FileFound = False
            sCurPath = ExtractDir(DRow("tPath").ToString)
            tSearchFile = tSearchPath + GetFileName(DRow("tPath").ToString)
            ' StartsWith compares the stored folder text as it is, so the filter must match its
            ' case and spelling.
            If tOldPath = "" OrElse sCurPath.StartsWith(tOldPath) Then
              FileFound = FileExists(tSearchFile)
            End If

            If FileFound Then
              ' The transaction opens on the first hit. The Connection test opens a new one after
              ' a commit, since a committed transaction no longer refers to a connection.
              If IsNothing(SQTrans) OrElse IsNothing(SQTrans.Connection) Then
                SQTrans = SqLite.BeginTransaction()
                SqLCmd.Transaction = SQTrans
                IsProceed = True
              End If

              MainFile_ID = CInt(DRow("ID"))
              If MainFile_ID = 0 Then
                ' Single quotes are doubled so that the paths fit into the SQL string literals.
                ExecuteQuery(SqLCmd, "Update MainFiles Set tPath='" + Replace(tSearchFile, "'", "''") + "' where tPath='" + Replace(DRow("tPath").ToString, "'", "''") + "'")
              Else
                ExecuteQuery(SqLCmd, "Update MainFiles Set tPath='" + Replace(tSearchFile, "'", "''") + "' where ID=" + MainFile_ID.ToString)
              End If

              ' X is the grid row index, which the message handler prefixes with the found text
              ' and sets in bold.
              ImportMessages(New ImportMsgEvent(DRow("X").ToString, 0, ImportMessageTyp.Msg_File_NewPath))
              ' Clearing X marks the row as resolved for the rest of the scan and for a later
              ' delete.
              DRow("X") = DBNull.Value
              ' ZipFiles is 1 for a single file and the entry count for an archive path. The sum
              ' in mFilesSearched is later taken off mNotFound.
              PossibleFiles = CInt(DRow("ZipFiles"))
              TransCount = TransCount + PossibleFiles
              mFilesSearched = mFilesSearched + PossibleFiles

            End If

            SearchCount += 1
            ' The commit waits for a progress step after more than 100 updated entries. With a
            ' step of 4, the check runs at rows 4, 8, 12 and so on.
            If SearchCount Mod Steps = 0 Then
              If TransCount > 100 Then
                TransCount = 0
                SQTrans.Commit()
                IsProceed = False
              End If
              ImportMessages(New ImportMsgEvent(SearchCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
            End If

          Next

          ' Commits whatever the last batch left open.
          If IsProceed Then SQTrans.Commit()
          ImportMessages(New ImportMsgEvent(mNotFound.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

        End Using
      End Using
      Exit Function

    Catch ex As Exception
      ' Any failure rolls back the open batch. Batches committed earlier stay, while the X values
      ' of the rolled-back rows are already cleared.
      MessageBox.Show("Error: " + ex.Message, "CheckLostFiles", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      If SQTrans IsNot Nothing Then
        Try
          SQTrans.Rollback()
        Catch SqlEx As SQLiteException
          MessageBox.Show("CheckLostFiles-Transaction rollback failed: " + SqlEx.ToString)
        Finally
          SQTrans.Dispose()
        End Try
      End If
    Finally
      If SQTrans IsNot Nothing Then
        SQTrans.Dispose()
        SQTrans = Nothing
      End If
    End Try

  End Function

  ''' <summary>
  ''' Compares the two programs of the first two selected grid rows. Each row yields file info from
  ''' the file manager. Anything that is not a plain PRG is first extracted with ExtractPRG, whose
  ''' path then replaces the original. Lengths are compared first, then bytes. lFileCount ends as -1
  ''' (no verdict), 0 (different) or 1 (equal), which RunWorkerCompleted turns into its message.
  ''' </summary>
  Private Sub ComparePRGs()

    Dim PrgFiles(1) As FileSearchInfo
    Dim Dg As SQLDataGrid
    Dim ID As Integer
    Dim tExtractPath As String
    Dim IsError As Boolean
    Dim UseMarkedFiles As Boolean
    Dim iFileType As FileType
    Dim MainfileID As Integer
    Dim tProgName As String

    ' -1 stays when an error stops the comparison, and RunWorkerCompleted then prints no verdict.
    lFileCount = -1
    Try
      Using SqlLite As New SQLiteConnection(ConnectionPath)
        SqlLite.Open()

        If TypeOf Params.ProcessObj Is SQLDataGrid Then
          Dg = CType(Params.ProcessObj, SQLDataGrid)
          UseMarkedFiles = True
        End If

        ' Reads SelectedRows(0) and SelectedRows(1). With fewer selected rows the access throws
        ' and the outer Catch shows the message.
        For i As Integer = 0 To 1

          If mCancelSearch Then Exit For
          If UseMarkedFiles Then
            iFileType = CType(Dg.SelectedRows(i).Item("iFiletype"), FileType)
            MainfileID = CInt(Dg.SelectedRows(i).Item("F.ID"))
            ID = CInt(Dg.SelectedRows(i).Item("C.ID"))
          End If

          PrgFiles(i) = Params.FileManager.CreateImageAndFileInfo(MainfileID, ID, "", False)
          ' An empty path means the file manager could not locate the file, so the comparison
          ' stops with a message.
          If PrgFiles(i).Path = "" Then
            IsError = True
            ImportMessages(New ImportMsgEvent(TranslateText("Datei nicht gefunden: ") + PrgFiles(i).FileName, 0, ImportMessageTyp.Msg_Text))
            Exit For
          End If

          Using ds As DataSet = GetDataSet("Select ID,tProgram,tExtension From C64Files where ID=" + ID.ToString)
            Dim dr As DataRow = ds.Tables(0).Rows(0)


            If mCancelSearch Then Exit For
            tProgName = dr("tProgram").ToString
            PrgFiles(i).C64ImageName = tProgName

            ImportMessages(New ImportMsgEvent(TranslateText("Datei") + " " + i.ToString + ": " + tProgName + " - " + PrgFiles(i).FileName, 0, ImportMessageTyp.Msg_Text))
            ' A PRG row is compared as it is; every other type is extracted to a file first.
            If iFileType <> FileType.PRG Then

              tExtractPath = Params.FileManager.ExtractPRG(PrgFiles(i), tProgName, dr("tExtension").ToString, -1, CInt(dr("ID").ToString), "")
              If tExtractPath = "" Then
                IsError = True
                Exit For
              Else
                PrgFiles(i).Path = tExtractPath
              End If

            End If
          End Using
        Next

      End Using

      If IsError Then Exit Sub
      Dim fInfo0 As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(PrgFiles(0).Path)
      Dim fInfo1 As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(PrgFiles(1).Path)

      ' Different sizes settle the result at once, and both sizes are listed.
      If fInfo0.Length <> fInfo1.Length Then
        lFileCount = 0
        ImportMessages(New ImportMsgEvent(PrgFiles(0).C64ImageName + ": " + CStr(fInfo0.Length) + " Bytes", 0, ImportMessageTyp.Msg_Text))
        ImportMessages(New ImportMsgEvent(PrgFiles(1).C64ImageName + ": " + CStr(fInfo1.Length) + " Bytes", 0, ImportMessageTyp.Msg_Text))
        Exit Sub
      End If

      ' New Byte(MaxLen) holds MaxLen + 1 bytes. Only the first MaxLen bytes of each file are read
      ' and compared, and past the end of a shorter file both buffers keep zeros.
      Dim MaxLen As Integer = 65536
      Dim buffer0 As Byte() = New Byte(MaxLen) {}
      Dim buffer1 As Byte() = New Byte(MaxLen) {}
      Dim File_SourceStream As FileStream

      File_SourceStream = File.Open(PrgFiles(0).Path, FileMode.Open, FileAccess.Read)
      File_SourceStream.Read(buffer0, 0, MaxLen)
      File_SourceStream.Close()

      File_SourceStream = File.Open(PrgFiles(1).Path, FileMode.Open, FileAccess.Read)
      File_SourceStream.Read(buffer1, 0, MaxLen)
      File_SourceStream.Close()

      For i As Integer = 0 To MaxLen - 1

        If buffer0(i) <> buffer1(i) Then
          lFileCount = 0
          IsError = True
          Exit For
        End If

      Next

      If IsError = False Then
        lFileCount = 1
      End If

    Catch ex As Exception
      MessageBox.Show(TranslateText("Fehler: ") + ex.Message, "", MessageBoxButtons.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Copies or moves each selected file into Params.Path. Missing sources and existing targets are
  ''' skipped with a message. Archive members are first unpacked to a temp path and can only be
  ''' copied, not moved. A Z64 entry stands for four files handled as one set. A move also rewrites
  ''' MainFiles.tPath inside batched transactions, and lFileCount counts the files done.
  ''' </summary>
  Private Sub CopyOrMoveFiles()

    Dim tPath As String
    Dim tFileName As String
    Dim iFiletype As FileType
    Dim TruncatedFileNames As Boolean
    Dim DoProOpen As Boolean
    Dim TransCount As Integer
    Dim MaxFiles As Integer
    Dim Step_ProgBar As Integer
    Dim Param_ID As Integer
    Dim Hash_Files As Hashtable
    Dim IsMarkedFiles As Boolean
    Dim SQTrans As SQLiteTransaction

    Try
      lFileCount = 0
      Using SqlLite As New SQLiteConnection(ConnectionPath)
        SqlLite.Open()
        ' One parameterized update serves every moved file.
        Using SQCmd As New SQLiteCommand("Update MainFiles Set tPath=@tPath where ID=@ID", SqlLite)

          Dim DG As SQLDataGrid = CType(Params.ProcessObj, SQLDataGrid)
          MaxFiles = DG.SelectedRows.Count

          ' The C64FileList grid shows C64 entries, so several rows can belong to one main file.
          ' Hash_Files makes each main file count once.
          IsMarkedFiles = DG.Name = "C64FileList"
          If IsMarkedFiles Then Hash_Files = New Hashtable
          ImportMessages(New ImportMsgEvent(TranslateText("Anzahl markierter Dateien: ") + MaxFiles.ToString, 0, ImportMessageTyp.Msg_Text))
          ImportMessages(New ImportMsgEvent("", 0, ImportMessageTyp.Msg_Text))

          If MaxFiles > 0 Then
            ImportMessages(New ImportMsgEvent(MaxFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
            Step_ProgBar = MaxFiles \ 50
            If Step_ProgBar < 1 Then Step_ProgBar = 1

            For i As Integer = 0 To MaxFiles - 1

              If mCancelSearch Then Exit For

              TransCount += 1
              TruncatedFileNames = False
              Param_ID = CInt(DG.SelectedRows(i).Item("F.ID"))
              tPath = DG.SelectedRows(i).Item("tPath")
              tFileName = DG.SelectedRows(i).Item("tFilename")
              iFiletype = CType(DG.SelectedRows(i).Item("iFiletype"), FileType)

              If IsMarkedFiles = False OrElse Hash_Files.ContainsKey(Param_ID) = False Then
                If IsMarkedFiles Then Hash_Files.Add(Param_ID, 0)

                If FileExists(tPath) = False Then
                  ImportMessages(New ImportMsgEvent(TranslateText("Datei nicht gefunden: ") + tPath, ICON_Error, ImportMessageTyp.Msg_Error))
                Else

                  ' The set's main file carries the "1!" prefix, so the target name gets it too.
                  If iFiletype = FileType.Z64 Then tFileName = "1!" + tFileName

                  Dim tNewFile As String = Params.Path + tFileName
                  If FileExists(tNewFile) Then
                    ImportMessages(New ImportMsgEvent(TranslateText("Datei ist schon vorhanden: ") + tNewFile, 0, ImportMessageTyp.Msg_Text))
                  Else

                    Dim tUnpackPath As Object
                    If IsMarkedFiles Then
                      ' The C64 list has no unpack-path column, so the value is read from
                      ' MainFiles.
                      tUnpackPath = GetValue("Select tUnpackPath From MainFiles where ID=" + Param_ID.ToString, SqlLite)
                    Else
                      tUnpackPath = DG.SelectedRows(i).Item("tUnpackPath")
                    End If

                    ' A non-empty unpack path marks a file inside an archive.
                    If tUnpackPath.ToString <> "" Then
                      If Params.Action = Actions.Action_MoveFile Then
                        ImportMessages(New ImportMsgEvent("File inside zip file can't be moved: " + tPath, 0, ImportMessageTyp.Msg_Text))
                        tPath = ""
                      Else
                        TruncatedFileNames = IsLHAFiles(tPath, tUnpackPath.ToString)
                        tPath = Params.FileManager.GetUnzipTempPath(tPath, tUnpackPath.ToString, iFiletype, "")
                      End If
                    End If

                    If tPath <> "" Then

                      If iFiletype = FileType.Z64 Then
                        If TruncatedFileNames Then
                          ' For LHA-truncated names, "_ _" turns back into a dot, and a resulting
                          ' trailing dot becomes "_". For example "a_ _b" gives "a.b", and "x_ _"
                          ' gives "x." and then "x_".
                          tFileName = Replace(tFileName, "_ _", ".")
                          If tFileName.EndsWith(".") Then tFileName = tFileName.Substring(0, tFileName.Length - 1) + "_"
                        End If

                        ' Without all four files of the set, the entry is skipped.
                        If CheckExistZ64Files(tPath, tFileName, False) = False Then
                          ImportMessages(New ImportMsgEvent(TranslateText("No 4 files: ") + tFileName, 0, ImportMessageTyp.Msg_Text))
                          tPath = ""
                        End If
                      End If

                      If tPath <> "" Then
                        If Params.Action = Actions.Action_MoveFile Then
                          ' The transaction opens with the first move and is committed at the next
                          ' progress step.
                          If DoProOpen = False Then
                            SQTrans = SqlLite.BeginTransaction()
                            SQCmd.Transaction = SQTrans
                            DoProOpen = True
                          End If
                          If iFiletype = FileType.Z64 Then
                            'Z64 files are not zipped, because of: a) zip compress. and b) 2 files have the same name
                            'only ONE file has "1!" as prefix.
                            Dim MainPath As String
                            Dim tDir As String
                            Dim tNewDir As String

                            tDir = ExtractDir(tNewFile)
                            tNewDir = ExtractDir(tPath)
                            ' K runs from 4 down to 1, and MakeZ64FileName gives each member's
                            ' name. Existing targets are left untouched. Afterward tNewFile holds
                            ' the K = 1 name, which is stored and reported.
                            Dim K As Integer = 4
                            Do
                              MainPath = MakeZ64FileName(tPath, K)
                              tNewFile = tDir + MainPath
                              If FileExists(tNewFile) = False Then
                                File.Move(tNewDir + MainPath, tNewFile)
                              End If
                              K -= 1
                            Loop Until K < 1
                          Else
                            File.Move(tPath, tNewFile)
                          End If

                          SQCmd.Parameters.AddWithValue("@ID", Param_ID)
                          SQCmd.Parameters.AddWithValue("@tPath", tNewFile)
                          SQCmd.ExecuteNonQuery()
                        Else

                          If iFiletype = FileType.Z64 Then
                            'Z64 files are not zipped, because of: a) zip compress. and b) 2 files have the same name
                            'only ONE file has "1!" as prefix.
                            Dim MainPath As String
                            Dim tDir As String
                            Dim tNewDir As String

                            tDir = ExtractDir(tNewFile)
                            tNewDir = ExtractDir(tPath)
                            Dim K As Integer = 4
                            Do
                              MainPath = MakeZ64FileName(tPath, K)
                              tNewFile = tDir + MainPath
                              If FileExists(tNewFile) = False Then
                                File.Copy(tNewDir + MainPath, tNewFile)
                              End If
                              K -= 1
                            Loop Until K < 1
                          Else
                            File.Copy(tPath, tNewFile)
                          End If

                        End If

                        ' Only files that really were copied or moved are counted.
                        lFileCount = lFileCount + 1
                        ImportMessages(New ImportMsgEvent(tNewFile, CType(DG.SelectedRows(i).Item("iFiletype"), FileType), ImportMessageTyp.Msg_File))
                      End If
                    End If
                  End If
                End If
              End If

              ' TransCount counts every selected row, skipped ones too. With 120 rows the step is
              ' 2, so the bar and the commit advance every second row.
              If TransCount Mod Step_ProgBar = 0 Then
                If DoProOpen Then
                  SQTrans.Commit()
                  DoProOpen = False
                End If
                ImportMessages(New ImportMsgEvent(TransCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
              End If
            Next

            ' Commits the moves made since the last step.
            If DoProOpen Then SQTrans.Commit()
            ImportMessages(New ImportMsgEvent(TransCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

          End If

          DG = Nothing
        End Using

        If Params.Action = Actions.Action_MoveFile And Not IsNothing(SQTrans) Then SQTrans.Dispose()

      End Using

    Catch ex As Exception
      MessageBox.Show("Error: " + ex.Message, "CopyOrMove", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try

  End Sub

  ''' <summary>
  ''' Builds tab-separated text from the visible columns in display order: a header line, then one
  ''' line per selected row. The text goes into mNewPath, and RunWorkerCompleted puts it on the
  ''' clipboard from the UI thread.
  ''' </summary>
  Private Sub CopyDataGridViewToClipboard(ByRef dgv As SQLDataGrid)

    Dim FileCount As Integer
    Dim Columns As List(Of String)

    FileCount = dgv.SelectedRows.Count
    ImportMessages(New ImportMsgEvent(FileCount.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
    ImportMessages(New ImportMsgEvent(TranslateText("Anzahl markierter Dateien: ") + FileCount.ToString, 0, ImportMessageTyp.Msg_Text))

    Try
      Dim s As New StringBuilder()
      Columns = New List(Of String)
      ' First throws when no column is visible, and the Catch shows the message.
      Dim col As DataGridViewColumn = dgv.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).First

      Columns.Add(col.Name)
      Do
        s.Append(col.HeaderText + Chr(9))
        ' Takes the visible column with the next higher DisplayIndex. Nothing ends the loop.
        col = dgv.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible AndAlso c.DisplayIndex > col.DisplayIndex).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault
        If Not IsNothing(col) Then Columns.Add(col.Name)
      Loop Until col Is Nothing

      s.Append(Environment.NewLine)

      Dim tField As String
      Dim tMax As Integer
      Dim ColName As String

      lFileCount = 0
      Do
        If mCancelSearch Then Exit Do
        tMax = Columns.Count - 1
        For i As Integer = 0 To tMax
          If i <> 0 Then s.Append(ControlChars.Tab)
          ColName = Columns(i)
          tField = dgv.SelectedRows(lFileCount)(ColName)

          ' Empty fields become one space, and NUL characters are replaced by spaces.
          If tField = "" Then
            tField = " "
          ElseIf tField.Contains(ControlChars.NullChar) Then
            tField = tField.Replace(ControlChars.NullChar, " ")
          End If
          s.Append(tField)

        Next
        s.Append(Environment.NewLine)
        lFileCount += 1
        ' Progress moves every 99 rows.
        If lFileCount Mod 99 = 0 Then
          ImportMessages(New ImportMsgEvent(lFileCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
        End If
      Loop Until lFileCount >= FileCount
      mNewPath = s.ToString

    Catch ex As Exception
      MessageBox.Show(TranslateText("Fehler: ") + ex.Message, "", MessageBoxButtons.OK)
    End Try

  End Sub

  ''' <summary>
  ''' Counts the files under ImportPath recursively into mFilesSearched, which DoWork uses to size
  ''' the progress bar before the import walk.
  ''' </summary>
  Private Function CountImportFolder(ByVal ImportPath As String) As Boolean

    Dim hSearchHandle As SafeFindHandle = Nothing
    Dim W32FindData As W32Find_Data

    ImportPath = QualifyPath(ImportPath)
    W32FindData = New W32Find_Data((ImportPath + "*.*"))
    hSearchHandle = FindFirstFile((ImportPath + "*.*"), W32FindData)

    If hSearchHandle.IsInvalid = False Then

      Dim AllDone As Boolean = True
      While AllDone

        If CBool(W32FindData.dwFileAttributes And FileAttributes.Directory) Then
          '-- folder
          If W32FindData.cFileName.StartsWith(".") = False Then
            CountImportFolder(ImportPath & W32FindData.cFileName & "\")
          End If
        Else
          mFilesSearched += 1
        End If

        W32FindData = New W32Find_Data(ImportPath)
        AllDone = FindNextFile(hSearchHandle, W32FindData)

      End While

    End If

    hSearchHandle.Close()

  End Function

  ''' <summary>
  ''' Saves programs from disc-type images. A row with a C64 entry ID saves that one entry into
  ''' Params.Path. A row without one saves every PRG, SEQ and REL entry of the image, in index
  ''' order, into a new subfolder named after the image. ProcessObj is either the grid with its
  ''' selected rows or a single ItemStructure, and lFileCount counts the saved files.
  ''' </summary>
  Private Sub ExtractPRGFromImages()

    Dim Dg As SQLDataGrid
    Dim IsGrid As Boolean
    Dim cnt As Integer
    Dim C64Info As FileSearchInfo
    Dim MainfileID As Integer
    Dim tExtractPath As String
    Dim SearchParam As String
    Dim FileCount As Integer
    Dim AllFiles As Integer
    Dim tProgName As String


    Try
      lFileCount = 0
      Using SqlLite As New SQLiteConnection(ConnectionPath)
        SqlLite.Open()
        Dim iFileType As FileType

        If TypeOf Params.ProcessObj Is SQLDataGrid Then
          Dg = CType(Params.ProcessObj, SQLDataGrid)
          IsGrid = True
          AllFiles = Dg.SelectedRows.Count
        Else
          AllFiles = 1
        End If

        ImportMessages(New ImportMsgEvent(TranslateText("Anzahl markierter Dateien: ") + AllFiles.ToString, 0, ImportMessageTyp.Msg_Text))
        ImportMessages(New ImportMsgEvent("", 0, ImportMessageTyp.Msg_Text))

        If AllFiles > 0 Then

          For i As Integer = 0 To AllFiles - 1

            If mCancelSearch Then Exit For

            FileCount = 0
            If IsGrid Then
              iFileType = CType(Dg.SelectedRows(i).Item("iFiletype"), FileType)
              MainfileID = CInt(Dg.SelectedRows(i).Item("F.ID"))
              ' Only the C64FileList grid drives an overall bar over all rows. Otherwise the bar
              ' restarts for the entries of each image.
              If i = 0 AndAlso Dg.Name = "C64FileList" Then
                ImportMessages(New ImportMsgEvent(AllFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
              End If
              ' A missing or empty C.ID leaves FileCount at 0, which means the whole image.
              If Dg.Columns.Contains("C.ID") AndAlso Dg.SelectedRows(i).Item("C.ID") <> "" Then
                FileCount = CInt(Dg.SelectedRows(i).Item("C.ID"))
              End If
            Else

              With CType(Params.ProcessObj, ItemStructure)
                FileCount = .C64Files_ID
                MainfileID = .Mainfile_ID
                iFileType = .Type
              End With

            End If


            If IsDiscTyp(iFileType) Then

              If FileCount <> 0 Then
                SearchParam = " ID=" + FileCount.ToString
                C64Info = Params.FileManager.CreateImageAndFileInfo(MainfileID, FileCount, "", False)
              Else
                SearchParam = " Mainfiles_ID=" + CStr(MainfileID) + " and (tExtension like '%PRG%' or tExtension like '%SEQ%' or tExtension like '%REL%') order by iIndex"
                C64Info = Params.FileManager.CreateImageAndFileInfo(MainfileID, 0, "", False)
              End If

              If C64Info.Path <> "" Then
                ' A single entry is refused when its extension is DEL or USR.
                If FileCount = 0 OrElse (FileCount <> 0 AndAlso C64Info.C64Extension.Contains("DEL") = False AndAlso C64Info.C64Extension.Contains("USR") = False) Then

                  Using ds As DataSet = GetDataSet("Select ID,tProgram,tExtension From C64Files where " + SearchParam)

                    If Not IsNothing(ds) AndAlso ds.Tables(0).Rows.Count > 0 AndAlso ds.Tables(0).Rows(0)("ID").ToString <> "" Then
                      If FileCount <> 0 Then
                        tExtractPath = Params.Path
                      Else
                        Dim DirAdd As String = ""
                        Dim SaveFile As String
                        ImportMessages(New ImportMsgEvent("(" + (i + 1).ToString + "/" + AllFiles.ToString + ") " + C64Info.FileName, iFileType, ImportMessageTyp.Msg_File))
                        Dim FileNo As Integer = 0

                        ' Characters that are not allowed in file names become "_".
                        SaveFile = Regex.Replace(C64Info.FileName, "[\\/:?*^""<>|]", "_")
                        ' Counts up until the folder name is free: if "Game" exists, "Game (1)" is
                        ' tried, then "Game (2)".
                        Do While Directory.Exists(Params.Path + SaveFile + DirAdd)
                          FileNo = FileNo + 1
                          DirAdd = " (" & FileNo.ToString & ")"
                        Loop
                        tExtractPath = Params.Path + SaveFile + DirAdd

                        Directory.CreateDirectory(tExtractPath)
                        tExtractPath = QualifyPath(tExtractPath)
                      End If

                      If FileCount = 0 Then
                        cnt = 0
                        ImportMessages(New ImportMsgEvent(ds.Tables(0).Rows.Count.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
                      End If

                      For Each dr As DataRow In ds.Tables(0).Rows

                        If mCancelSearch Then Exit For
                        tProgName = dr("tProgram").ToString

                        If Params.FileManager.ExtractPRG(C64Info, tProgName, dr("tExtension").ToString, -1, CInt(dr("ID").ToString), tExtractPath) <> "" Then
                          lFileCount += 1
                          ' tProgName was equal to the stored name before the call. If ExtractPRG
                          ' changed it, the message shows the saved name with the stored one in
                          ' quotes.
                          If tProgName <> dr("tProgram").ToString Then
                            tProgName = tProgName + "." + dr("tExtension").ToString + " (" + Chr(34) + dr("tProgram").ToString + Chr(34) + ")"
                          Else
                            tProgName = tProgName + "." + dr("tExtension").ToString
                          End If
                          ImportMessages(New ImportMsgEvent(tProgName, 0, ImportMessageTyp.Msg_File))
                        End If

                        If FileCount = 0 Then
                          cnt += 1
                          ImportMessages(New ImportMsgEvent(cnt.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
                        End If

                      Next
                    End If

                  End Using
                Else
                  ImportMessages(New ImportMsgEvent("Not supported: " + C64Info.C64Extension, 0, ImportMessageTyp.Msg_Error))
                End If
              End If
            Else
              ImportMessages(New ImportMsgEvent("Not supported: " + FileTypes.GetFileProperty(iFileType).Extension, ICON_Error, ImportMessageTyp.Msg_Error))
            End If

            ' One step of the overall bar per selected row of the C64 list.
            If IsGrid AndAlso Dg.Name = "C64FileList" Then
              cnt += 1
              ImportMessages(New ImportMsgEvent(cnt.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
            End If

          Next

        End If
      End Using
    Catch ex As Exception
      MessageBox.Show(TranslateText("Fehler: ") + ex.Message, "", MessageBoxButtons.OK)
    End Try


  End Sub

  Private Sub frmProcess_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.Shown

    ' Activated fires whenever the form regains focus; Shown starts the job where no window manager
    ' activates the form (Xvfb). This flag keeps the job from starting more than once.
    If mfActivated = False Then 'Wird nur einmal ausgeführt
      mfActivated = True
      CancelPressed = False
      ' These snapshots let RunWorkerCompleted find out whether an import added rows and how many.
      lC64Count = Params.FileManager.MaxC64FileID
      lFileCount = Params.FileManager.MaxMainFileID

      Select Case Params.Action

        Case Actions.Action_ImportFile, Actions.Action_ImportFolder

          If CBool(Config("RefreshExistingFiles").Value) Then
            SearchOptions = ImportMods.RefreshExistingFiles
            If CBool(Config("RefreshZipFiles").Value) Then
              SearchOptions = SearchOptions Or ImportMods.RefreshExistingZIPFiles
            End If
          End If

          If Params.Action = Actions.Action_ImportFolder Then
            SearchOptions = SearchOptions Or ImportMods.CheckExtensions
            Using conn As New SQLiteConnection(ConnectionPath)
              conn.Open()
              ' When no stored path starts with the folder, the folder is new to the catalog and
              ' NoDBCheck is added. ExecuteScalar returns Nothing when there is no row, and CInt
              ' turns that into 0.
              Dim cmd As New SQLiteCommand("Select ID From MainFiles where tPath like '" + Replace(Params.Path, "'", "''") + "%' LIMIT 1", conn)

              If CInt(cmd.ExecuteScalar) = 0 Then
                SearchOptions = SearchOptions Or ImportMods.NoDBCheck
              End If
            End Using
          Else
            ' A single-file import describes the one file and accepts every file type.
            CreateSearchInfo(Params.Path)
            SearchOptions = SearchOptions Or ImportMods.AddAllFileTypes
            ImportInfo.FileName = GetFileName(Params.Path)
          End If

        Case Actions.Action_SearchPrg
          ' The search sets its options here but starts only from the search button, which passes
          ' the typed name.
          SearchOptions = ImportMods.RefreshExistingFiles Or ImportMods.RefreshExistingZIPFiles Or ImportMods.FirstFileImport Or ImportMods.LastFileImport Or ImportMods.NoDateCheck
          txtSearch.Focus()
          Exit Sub
        Case Actions.Action_VerifyDB
          mNotFound = 0
        Case Actions.Action_DeleteTempPath
        Case Actions.Action_MoveFile
        Case Actions.Action_CopyFile
        Case Actions.Action_ExtractPRG
        Case Actions.Action_CopyToClipboard
        Case Actions.Action_ComparePRGs
      End Select

      Timer1.Start()
      BGW.RunWorkerAsync()
    End If

  End Sub

  Private Sub frmProcess_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    If e.CloseReason = CloseReason.UserClosing Then
      Select Case Params.Action
        Case Actions.Action_ImportFolder, Actions.Action_VerifyDB, Actions.Action_ImportFile,
             Actions.Action_DeleteLostFiles, Actions.Action_RestoreLostPath, Actions.Action_SearchPrg,
             Actions.Action_MoveFile, Actions.Action_CopyFile, Actions.Action_ExtractPRG, Actions.Action_CopyToClipboard,
             Actions.Action_ComparePRGs

          ' Closing the window acts like Cancel. The first attempt stops the work and keeps the
          ' dialog open; once CancelPressed is set and the worker has ended, the close goes
          ' through.
          If CancelPressed = False OrElse BGW.IsBusy Then
            CancelProcess()
            e.Cancel = True
          End If

        Case Actions.Action_CompactDB
          ' Compacting cannot be interrupted, so closing is refused while it runs.
          If BGW.IsBusy Then
            MessageBox.Show(TranslateText("Bitte haben Sie einen Moment Geduld..."), Text)
            e.Cancel = True
            Exit Sub
          End If
      End Select
    End If

    ' The two small-window actions save no position, matching the skip in Load.
    If Params.Action <> Actions.Action_DeleteTempPath AndAlso Params.Action <> Actions.Action_CopyToClipboard AndAlso Not e.Cancel Then

      If Not IsNothing(dsLostFiles) Then
        dsLostFiles.Dispose()
        dsLostFiles = Nothing
      End If

      ' File counts are recalculated after a job deleted catalog rows.
      If (Params.Result And ResultMods.Result_MainFileDeleted) = ResultMods.Result_MainFileDeleted OrElse
         (Params.Result And ResultMods.Result_C64FileDeleted) = ResultMods.Result_C64FileDeleted Then
        ImportProcess.CountFiles()
      End If

      Config.Windows(Me.Name).SavePos(Me)

    End If

  End Sub

  Private Sub frmProcess_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    miSelectedRow = -1
    ' The two actions that shrink the window keep no place of their own, as FormClosing saves none
    ' for them; registered first, their small size would be every later dialog's.
    If Params.Action <> Actions.Action_DeleteTempPath AndAlso Params.Action <> Actions.Action_CopyToClipboard Then SetWindowPos(Me, False)
    With dvResult

      .Columns(Col_Icon).DefaultCellStyle.NullValue = Nothing
      .Columns(Col_Text).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
      ' DoubleBuffered is protected on DataGridView, so it is set through reflection to cut
      ' flicker while rows are added quickly.
      .GetType().InvokeMember("DoubleBuffered", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.SetProperty, Nothing, dvResult, New Object() {True})
      ' In virtual mode the grid holds no data and asks CellValueNeeded for each cell from RowCol.
      .VirtualMode = True
      .SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End With

    Select Case Params.Action

      Case Actions.Action_ImportFile, Actions.Action_ImportFolder

        InsertRow(0, TranslateText("Optionen:"))
        If CBool(Config("RefreshExistingFiles").Value) Then
          InsertRow(0, TranslateText("Bestehende Dateien erneut aktualisieren (langsam)"))
          If CBool(Config("RefreshZipFiles").Value) Then
            ' @1 in the text is filled with the list of archive extensions.
            InsertRow(0, TranslateText("Bestehende komprimierte Dateien '@1' erneut aktualisieren (langsam)", ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO", False))
          End If
        End If

        InsertRow(0, TranslateText("Dateiendungen: ") + FileTypes.ImportedFileTypes)
        InsertRow(0, "")
        dvResult.EditMode = DataGridViewEditMode.EditOnEnter

      Case Actions.Action_CompactDB
        ShowDBSize()
        InsertRow(0, TranslateText("Bitte haben Sie einen Moment Geduld..."))
        cmdCancel.Enabled = False

      Case Actions.Action_CopyToClipboard
        Me.Size = New Size(200, 100)
        StartPosition = FormStartPosition.CenterParent

      Case Actions.Action_DeleteTempPath
        InsertRow(0, TranslateText("Temp-Verzeichnis wird gelöscht..."))
        InsertRow(0, TranslateText("Bitte haben Sie einen Moment Geduld..."))
        cmdCancel.Enabled = False
        ControlBox = False
        Me.Size = New Size(200, 100)
        StartPosition = FormStartPosition.CenterParent

      Case Actions.Action_SearchPrg
        grpSearch.Visible = True

      Case Actions.Action_VerifyDB
        InsertRow(0, TranslateText("Bitte haben Sie einen Moment Geduld..."))
        ShowProcess(TranslateText("Datenbank wird überprüft..."))

    End Select

  End Sub

  ''' <summary>
  ''' Rows are kept in RowCol at once, but the grid's RowCount is raised only for the first 40
  ''' messages and at every 100th. For example, after 150 messages the grid shows 100 rows until
  ''' ShowLastRow or RunWorkerCompleted syncs it. This keeps a fast import from redrawing on every
  ''' message.
  ''' </summary>
  Private Sub InsertRow(ByVal iFileType As Integer, ByVal tMsg As String)

    RowCol.Add(New GridItem(iFileType, tMsg))
    mMsgCount += 1

    If mMsgCount Mod 100 = 0 OrElse mMsgCount <= 40 Then
      dvResult.RowCount = mMsgCount
      dvResult.FirstDisplayedScrollingRowIndex = mMsgCount - 1
    End If

  End Sub

  Public Sub New()
    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
  End Sub

  Public Sub New(ProcessParams As clsProcess)

    ' Dieser Aufruf ist für den Designer erforderlich.
    Me.New()

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    Dim ActionID As String
    Dim tPath As String

    RowCol = New List(Of GridItem)
    tPath = ProcessParams.Path
    Params = ProcessParams
    ImportProcess = Params.FileManager
    ' A cancel flag left from an earlier job would stop the new one at once.
    ImportProcess.mCancel = False
    ' Messages raised by the file manager reach the same handler as this form's own.
    AddHandler ImportProcess.ImportMessage, AddressOf ImportMessages

    Select Case Params.Action
      Case Actions.Action_CopyFile : ActionID = "Datei kopieren"
      ' The clipboard window shows the wait text instead of a path.
      Case Actions.Action_CopyToClipboard : ActionID = "In Zwischenablage kopieren" : tPath = TranslateText("Bitte haben Sie einen Moment Geduld...")
      Case Actions.Action_ImportFile : ActionID = "Datei importieren"
      Case Actions.Action_ImportFolder : ActionID = "Ordner importieren"
      Case Actions.Action_MoveFile : ActionID = "Datei verschieben"
      Case Actions.Action_CompactDB : ActionID = "Datenbank komprimieren"
      Case Actions.Action_ComparePRGs : ActionID = "Programme vergleichen"
      Case Actions.Action_DeleteTempPath : ActionID = "Temp-Verzeichnis löschen" : Me.Size = New Size(200, 100)
      Case Actions.Action_ExtractPRG : ActionID = "Als PRG-Datei speichern"
      Case Actions.Action_RefreshFile : ActionID = "Datei aktualisieren"
      Case Actions.Action_SearchPrg : ActionID = "Programm suchen"
      Case Actions.Action_VerifyDB : ActionID = "Dateien überprüfen"
    End Select

    Me.Text = TranslateText(ActionID)
    If Params.Action = Actions.Action_ImportFile OrElse Params.Action = Actions.Action_ImportFolder OrElse
       Params.Action = Actions.Action_ExtractPRG Then
      InsertRow(0, Me.Text + ": " + tPath)
    End If

    lblPath.Text = tPath
    TranslateForm(Me, False, False)

  End Sub

  Private Sub ImportMessages(ByVal MsgEvent As ImportMsgEvent)

    If InvokeRequired Then
      ' Invoke waits until the UI thread has handled the message. The dialog cases rely on this,
      ' because the worker reads UnzipUserAnswer right after the call returns.
      Invoke(Sub() ImportMessages(MsgEvent))
    Else
      Select Case MsgEvent.MessageTyp
        Case ImportMessageTyp.Msg_Text
          InsertRow(0, MsgEvent.Message)
        Case ImportMessageTyp.Msg_Error
          ' For an error, FileTyp gives the icon of the row.
          InsertRow(CInt(MsgEvent.FileTyp), MsgEvent.Message)
          Params.Result = Params.Result Or ResultMods.Result_Error
          If ImportProcess.ErrorList.Count > 0 Then btnError.Visible = True
        Case ImportMessageTyp.Msg_MsgBox_OK
          ImportProcess.UnzipUserAnswer = MessageBox.Show(Me, MsgEvent.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Case ImportMessageTyp.Msg_MsgBox_OKCancel
          ImportProcess.UnzipUserAnswer = MessageBox.Show(Me, MsgEvent.Message, Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
          If ImportProcess.UnzipUserAnswer = DialogResult.Cancel Then
            ImportProcess.CancelProcess()
            mCancelSearch = True
          End If
        Case ImportMessageTyp.Msg_MsgBox_YesNoCancel
          ImportProcess.UnzipUserAnswer = MessageBox.Show(Me, MsgEvent.Message, Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
        Case ImportMessageTyp.Msg_Path
          InsertRow(0, MsgEvent.Message)
          ' A nonzero FileTyp also scrolls to the new row.
          If MsgEvent.FileTyp <> 0 Then ShowLastRow()
          ShowProcess(MsgEvent.Message)
        Case ImportMessageTyp.Msg_Prog_Start
          ' The message text carries the bar's maximum.
          ProgBar.Maximum = CInt(MsgEvent.Message)
          ProgBar.Value = 0
          ProgBar.Visible = True
        Case ImportMessageTyp.Msg_Prog_Value
          ProgBar.Value = CInt(MsgEvent.Message)
        Case ImportMessageTyp.Msg_File_Deleted
          ' The message is the grid row index stored in X by VerifyDB.
          SetRowFont(CInt(MsgEvent.Message), Col_Text, New Font(dvResult.DefaultCellStyle.Font, FontStyle.Strikeout))
          dvResult.FirstDisplayedScrollingRowIndex = CInt(MsgEvent.Message) - 1
        Case ImportMessageTyp.Msg_File_NewPath
          SetRowValue(CInt(MsgEvent.Message), Col_Text, TranslateText("Datei gefunden: ") + GetRowValue(CInt(MsgEvent.Message), Col_Text).ToString)
          SetRowFont(CInt(MsgEvent.Message), Col_Text, New Font(dvResult.DefaultCellStyle.Font, FontStyle.Bold))
          dvResult.FirstDisplayedScrollingRowIndex = CInt(MsgEvent.Message)
        Case ImportMessageTyp.Msg_File_NoChange
          InsertRow(0, MsgEvent.Message)
          Params.Result = Params.Result Or ResultMods.Result_NoChange
        Case ImportMessageTyp.Msg_File_NotFound
          InsertRow(ICON_Error, MsgEvent.Message)
        Case ImportMessageTyp.Msg_File_UpdateInfo
          ' The message text holds a ResultMods value that is added to the result flags.
          Params.Result = Params.Result Or CType(MsgEvent.Message, ResultMods)
        Case ImportMessageTyp.Msg_Unzip_Start
          progZip.Maximum = CInt(MsgEvent.Message)
          progZip.Value = 0
          ' A maximum of 0 hides the archive bar.
          progZip.Visible = CBool(progZip.Maximum)
        Case ImportMessageTyp.Msg_Unzip_Value
          progZip.Value = CInt(MsgEvent.Message)
        Case ImportMessageTyp.Msg_SetStatusBar
          ' The text is "maximum/value": "200/35" gives a maximum of 200 and a value of 35.
          Dim tVal() As String = Split(MsgEvent.Message, "/")
          progZip.Maximum = CInt(tVal(0))
          progZip.Value = CInt(tVal(1))
          progZip.Visible = True
        Case Else
          ' Other types, for example Msg_File, add a row with FileTyp as the icon.
          InsertRow(MsgEvent.FileTyp, MsgEvent.Message)
      End Select
    End If

  End Sub

  ''' <summary>
  ''' Walks sRoot depth first and passes every file to the import object's LoadFile with the current
  ''' SearchOptions. Size and change time come from the find data. mFilesSearched counts the files,
  ''' and the bar moves every miStepProgressBar files.
  ''' </summary>
  Private Sub ImportPath(ByVal sRoot As String)

    Dim hSearchHandle As SafeFindHandle = Nothing
    Dim W32FindData As W32Find_Data

    sRoot = QualifyPath(sRoot)
    W32FindData = New W32Find_Data((sRoot + "*.*"))
    ShowProcess(sRoot)
    hSearchHandle = FindFirstFile((sRoot + "*.*"), W32FindData)

    If hSearchHandle.IsInvalid = False Then

      Dim AllDone As Boolean = True
      While AllDone

        If mCancelSearch Then Exit While

        Dim searchInfo As FileSearchInfo

        If CBool(W32FindData.dwFileAttributes And FileAttributes.Directory) Then
          '-- Unterverzeichnisse
          If W32FindData.cFileName.StartsWith(".") = False Then
            ImportPath(sRoot & W32FindData.cFileName & IO.Path.DirectorySeparatorChar)
          End If
        Else
          searchInfo = New FileSearchInfo(W32FindData.DirectoryName & W32FindData.cFileName, W32FindData.cFileName, "")
          searchInfo.FileLen = W32FindData.Length
          searchInfo.FileChanged = W32FindData.LastWriteTime
          mFilesSearched += 1
          ImportProcess.LoadFile(searchInfo, SearchOptions)

          If mFilesSearched Mod miStepProgressBar = 0 Then
            ImportMessages(New ImportMsgEvent(mFilesSearched.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
          End If
        End If

        W32FindData = New W32Find_Data(sRoot)
        AllDone = FindNextFile(hSearchHandle, W32FindData)

      End While

    End If

    hSearchHandle.Close()

  End Sub

  Private Sub BGW_DoWork(sender As Object, e As DoWorkEventArgs) Handles BGW.DoWork

    PerfTimer.Reset()
    PerfTimer.Start()
    Select Case Params.Action
      Case Actions.Action_ImportFile
        ' A single-file import counts as one searched file for the summary.
        mFilesSearched = 1
        Params.FileManager.ImportOneFile(ImportInfo, SearchOptions)

      Case Actions.Action_ImportFolder, Actions.Action_SearchPrg
        Params.FileManager.InitImport(Params.Path)
        If Params.Action = Actions.Action_SearchPrg Then Params.FileManager.SearchString = e.Argument.ToString
        ImportMessages(New ImportMsgEvent(TranslateText("Bitte haben Sie einen Moment Geduld..."), 0, ImportMessageTyp.Msg_Text))
        CountImportFolder(Params.Path)
        ImportMessages(New ImportMsgEvent(mFilesSearched.ToString, 0, ImportMessageTyp.Msg_Prog_Start))

        If mFilesSearched > 0 Then
          If mFilesSearched < 10000 Then
            ' About 51 updates over the whole folder: 2550 files give a step of 50. Below 51 files
            ' the value rounds to 0, and it is then raised to 1. Exactly 10000 files hits neither
            ' branch and keeps the earlier value.
            miStepProgressBar = CInt(mFilesSearched / 51)
          ElseIf mFilesSearched > 10000 Then
            miStepProgressBar = 99
          End If
        End If
        If miStepProgressBar < 1 Then miStepProgressBar = 1

        ' After the pre-count, the counter restarts to count the files actually passed to the
        ' import.
        mFilesSearched = 0
        ImportPath(Params.Path)
        ImportMessages(New ImportMsgEvent(mFilesSearched.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

      Case Actions.Action_CopyFile, Actions.Action_MoveFile
        CopyOrMoveFiles()

      Case Actions.Action_CopyToClipboard

        Dim DG As SQLDataGrid = CType(Params.ProcessObj, SQLDataGrid)
        CopyDataGridViewToClipboard(DG)

      Case Actions.Action_ExtractPRG
        ExtractPRGFromImages()

      Case Actions.Action_CompactDB

        ImportMessages(New ImportMsgEvent(TranslateText("Indizes neu erstellen"), 0, ImportMessageTyp.Msg_Text))
        Using SqlLite As New SQLiteConnection(ConnectionPath)
          SqlLite.Open()
          ' REINDEX rebuilds the indexes, then VACUUM compacts the file. VACUUM returns no row, so
          ' ExecuteScalar gives Nothing, and that is taken as success.
          Dim cmd As New SQLiteCommand("REINDEX", SqlLite)
          cmd.ExecuteNonQuery()

          ImportMessages(New ImportMsgEvent(TranslateText("Datenbank wird komprimiert..."), 0, ImportMessageTyp.Msg_Text))
          Dim cmd1 As New SQLiteCommand("VACUUM", SqlLite)
          Dim Result As Object = cmd1.ExecuteScalar
          If IsNothing(Result) Then
            Result = TranslateText("Datenbank wurde erfolgreich komprimiert!")
            ' The compaction time is stored, inserting the config row the first time and updating
            ' it afterward.
            If Config("LastDBCompressed").Value = "" Then
              ExecuteQuery(cmd1, "INSERT INTO Config (ID,tItem,mConfig,tsCreated) Values (NULL,'LastDBCompressed','" + DateToSQL(Date.Now) + "','')")
            Else
              ExecuteQuery(cmd1, "Update Config Set mConfig='" + DateToSQL(Date.Now) + "' where tItem='LastDBCompressed'")
            End If
            Config("LastDBCompressed").Value = Date.Now.ToString

          End If

          e.Result = Result
        End Using

      Case Actions.Action_ComparePRGs
        ComparePRGs()

      Case Actions.Action_DeleteTempPath
        Dim FileCount As Integer
        ' ProcessObj carries the number of items to delete, which becomes the bar's maximum.
        ImportMessages(New ImportMsgEvent(Params.ProcessObj.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
        Try
          Dim di As New IO.DirectoryInfo(Params.Path)

          'Entferne alle Dateien
          For Each File As FileInfo In di.EnumerateFiles
            File.Delete()
            FileCount += 1
            If (FileCount Mod 21) = 0 Then
              ImportMessages(New ImportMsgEvent(FileCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
            End If

            ' The loop waits until the file no longer reports as existing.
            Do While File.Exists
              Thread.Sleep(10)
              File.Refresh()
            Loop
          Next

          For Each Folder As IO.DirectoryInfo In di.EnumerateDirectories
            ' Deletes each subfolder with its contents and counts it as one item.
            Folder.Delete(True)
            FileCount += 1
            If (FileCount Mod 21) = 0 Then
              ImportMessages(New ImportMsgEvent(FileCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
            End If

            Do While Folder.Exists
              Thread.Sleep(10)
              Folder.Refresh()
            Loop
          Next

        Catch ex As Exception
          ' The error is shown in a dialog on the UI thread through the message handler.
          ImportMessages(New ImportMsgEvent(TranslateText("Temp-Verzeichnis kann nicht gelöscht werden: ") + Params.Path + vbCrLf + "-> " + ex.Message, 0, ImportMessageTyp.Msg_MsgBox_OK))
        End Try

      Case Actions.Action_DeleteLostFiles
        Dim Sp As Integer = mNotFound
        Dim NoOfTRZipFiles As Integer
        Dim NoOfTRZipFilesT As Integer
        Dim NotFound As Integer
        Dim IsProceed As Boolean
        Dim SQTrans As SQLiteTransaction

        Try

          Using SqlLite As New SQLiteConnection(ConnectionPath)
            SqlLite.Open()

            Using SqLCmd As New SQLiteCommand(SqlLite)

              ImportMessages(New ImportMsgEvent(mNotFound.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
              ' The step is one hundredth of the missing entries, at least 1.
              Dim DeleteStep As Integer = Sp \ 100
              If DeleteStep < 1 Then DeleteStep = 1

              For Each DRow As DataRow In dsLostFiles.Tables(0).Rows
                If mCancelSearch Then Exit For
                If IsDBNull(DRow("X")) Then Continue For

                If IsNothing(SQTrans) OrElse IsNothing(SQTrans.Connection) Then
                  SQTrans = SqlLite.BeginTransaction()
                  SqLCmd.Transaction = SQTrans
                  IsProceed = True
                End If

                Dim MainfileID As Integer = CInt(DRow("ID"))
                If MainfileID = 0 Then
                  ' The literal ends with ")" to close the subqueries below. The last statement
                  ' opens "(tPath=" itself, so its brackets balance too.
                  Dim tPath As String = "'" + Replace(DRow("tPath").ToString, "'", "''") + "')"
                  SqLCmd.CommandText = "Delete From C64Files where MainFiles_ID in (Select ID From MainFiles where tPath=" + tPath
                  SqLCmd.ExecuteNonQuery()

                  SqLCmd.CommandText = "Delete From History where MainFiles_ID in (Select ID From MainFiles where tPath=" + tPath
                  SqLCmd.ExecuteNonQuery()

                  SqLCmd.CommandText = "Delete From MainFiles where (tPath=" + tPath
                  SqLCmd.ExecuteNonQuery()

                Else
                  DeleteMainFile(SqLCmd, MainfileID)
                End If

                ImportMessages(New ImportMsgEvent(DRow("X").ToString, 0, ImportMessageTyp.Msg_File_Deleted))
                DRow("X") = DBNull.Value

                NoOfTRZipFilesT = CInt(DRow("ZipFiles"))
                NoOfTRZipFiles = NoOfTRZipFiles + NoOfTRZipFilesT
                NotFound = NotFound + NoOfTRZipFilesT

                ' Commits whenever the running entry total hits a multiple of the step. With a
                ' step of 3, an archive row that adds 2 entries can jump over a multiple, which
                ' pushes the commit to a later row.
                If NoOfTRZipFiles Mod DeleteStep = 0 Then
                  SQTrans.Commit()
                  ' mNotFound goes down only by entries whose delete was committed.
                  mNotFound = mNotFound - NotFound
                  NotFound = 0
                  IsProceed = False
                  ImportMessages(New ImportMsgEvent(NoOfTRZipFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
                End If

              Next

              If IsProceed Then
                SQTrans.Commit()
                mNotFound = mNotFound - NotFound
              End If

              ImportMessages(New ImportMsgEvent(NoOfTRZipFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
            End Using

          End Using

        Catch ex As Exception
          MessageBox.Show("Error to delete files: " + ex.Message, "Delete", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          If SQTrans IsNot Nothing Then
            Try
              SQTrans.Rollback()
            Catch SqlEx As SQLiteException
              MessageBox.Show("Delete-Transaction rollback failed: " + SqlEx.ToString)
            Finally
              SQTrans.Dispose()
            End Try
          End If
        Finally
          If SQTrans IsNot Nothing Then
            SQTrans.Dispose()
            SQTrans = Nothing
          End If
        End Try

      Case Actions.Action_RefreshFile
        mFilesSearched = 0
        RefreshFiles()

      Case Actions.Action_RestoreLostPath
        Dim SQTrans As SQLiteTransaction
        mFilesSearched = 0
        Try
          ' CheckLostFiles handles its own transactions, and the number of relocated entries ends
          ' in mFilesSearched.
          SearchLostFiles(mNewPath, mOldPath)
        Catch ex As Exception
          MessageBox.Show("Error : " + ex.Message, "Restore file path", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          If SQTrans IsNot Nothing Then
            Try
              SQTrans.Rollback()
            Catch SqlEx As SQLiteException
              MessageBox.Show("Transaction rollback failed: " + SqlEx.ToString)
            Finally
              SQTrans.Dispose()
            End Try
          End If
        Finally
          If SQTrans IsNot Nothing Then
            SQTrans.Dispose()
            SQTrans = Nothing
          End If
        End Try

      Case Actions.Action_VerifyDB
        VerifyDB()

    End Select

  End Sub

  Private Sub BGW_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BGW.RunWorkerCompleted

    Dim tMsg As String = ""
    Dim sAllMsg As New StringBuilder

    ' Catches the grid up with messages that InsertRow did not yet show.
    If RowCol.Count > dvResult.RowCount Then dvResult.RowCount = RowCol.Count
    btnError.Enabled = btnError.Visible
    If btnError.Enabled Then
      ' The old "(n)" suffix is removed before the current error count is appended, so repeated
      ' runs do not stack suffixes.
      btnError.Text = Regex.Replace(btnError.Text, " \(\d+\)$", "") + " (" + CStr(ImportProcess.ErrorList.Keys.Count) + ")"
    End If

    Params.ProcessObj = Nothing
    PerfTimer.Stop()
    Timer1.Stop()
    ShowTimer()

    Select Case Params.Action

      Case Actions.Action_ImportFolder, Actions.Action_RefreshFile, Actions.Action_ImportFile, Actions.Action_SearchPrg

        ' Ends the import object's open transaction before the results are read.
        ImportProcess.CloseTransaction()
        progZip.Visible = False
        If dvResult.SelectedRows.Count = 0 Then
          miSelectedRow = dvResult.RowCount - 1
        Else
          miSelectedRow = dvResult.SelectedRows(0).Index
        End If

        InsertRow(0, "")
        If Params.Action = Actions.Action_RefreshFile Then
          tMsg = TranslateText("Anzahl aktualisierter Dateien: ") + CStr(mFilesSearched)
          sAllMsg.Append(" - " + tMsg)
          InsertRow(0, tMsg)
        Else
          sAllMsg.Append(TranslateText("Durchsuchte Dateien: ") + mFilesSearched.ToString)
          InsertRow(0, sAllMsg.ToString)
        End If

        ' A changed maximum ID means rows were added.
        If lFileCount <> Params.FileManager.MaxMainFileID Then Params.Result = Params.Result Or ResultMods.Result_MainFilesImported
        If lC64Count <> Params.FileManager.MaxC64FileID Then Params.Result = Params.Result Or ResultMods.Result_C64FilesImported

        If (Params.Result And ResultMods.Result_MainFilesImported) <> 0 OrElse (Params.Result And ResultMods.Result_C64FilesImported) <> 0 Then

          If Params.Action <> Actions.Action_RefreshFile Then

            ' The difference of the maximum IDs is the number added: 500 before and 530 after
            ' gives 30.
            tMsg = TranslateText("Hinzugefügte Dateien: ") + CStr(ImportProcess.MaxMainFileID - lFileCount)
            sAllMsg.Append(" - " + tMsg)
            InsertRow(0, tMsg)
            'Append Result only for Files and C64Files

            tMsg = TranslateText("Hinzugefügte C64-Files: ") + CStr(ImportProcess.MaxC64FileID - lC64Count)
            sAllMsg.Append(" - " + tMsg)
            InsertRow(0, tMsg)

          End If
        End If

      Case Actions.Action_CompactDB
        If e.Error IsNot Nothing Then
          Params.Result = Params.Result Or ResultMods.Result_Error
          sAllMsg.Append(e.Error.Message)
          InsertRow(ICON_Error, e.Error.Message)
        Else
          sAllMsg.Append(e.Result.ToString)
          InsertRow(0, e.Result.ToString)
        End If
        ShowDBSize()

      Case Actions.Action_ComparePRGs

        InsertRow(0, "")
        ' With lFileCount at -1 no verdict applies, and an empty row is added.
        If lFileCount = 0 Then
          tMsg = TranslateText("Die Programme sind nicht identisch")
        ElseIf lFileCount = 1 Then
          tMsg = TranslateText("Die Programme sind gleich")
        End If
        sAllMsg.Append(tMsg)
        InsertRow(0, tMsg)

      Case Actions.Action_CopyFile

        InsertRow(0, "")
        tMsg = TranslateText("Anzahl kopierter Dateien: ") + lFileCount.ToString
        sAllMsg.Append(tMsg)
        InsertRow(0, tMsg)

      Case Actions.Action_CopyToClipboard
        ' The clipboard is set here because this handler runs on the UI thread.
        If Not IsNothing(mNewPath) Then Clipboard.SetText(mNewPath)
        tMsg = TranslateText("Anzahl Datensätze: ") + lFileCount.ToString
        sAllMsg.Append(tMsg)
        Me.Close()

      Case Actions.Action_DeleteTempPath
        Me.Close()

      Case Actions.Action_DeleteLostFiles
        Params.Result = Params.Result Or ResultMods.Result_MainFileDeleted
        ' The last row is overwritten with the new count instead of adding a line.
        SetRowValue(dvResult.RowCount - 1, Col_Text, TranslateText("Nicht gefundene Dateien: ") + mNotFound.ToString)
        cmdDelete.Enabled = mNotFound <> 0
        cmdRecoverPath.Enabled = cmdDelete.Enabled

      Case Actions.Action_ExtractPRG

        InsertRow(0, "")
        tMsg = TranslateText("Anzahl Dateien: ") + lFileCount.ToString
        sAllMsg.Append(tMsg)
        InsertRow(0, tMsg)

      Case Actions.Action_MoveFile
        InsertRow(0, "")
        tMsg = TranslateText("Anzahl verschobener Dateien: ") + lFileCount.ToString
        If lFileCount > 0 Then Params.Result = Params.Result Or ResultMods.Result_MainFileUpdated
        sAllMsg.Append(tMsg)
        InsertRow(0, tMsg)

      Case Actions.Action_RestoreLostPath
        If mFilesSearched > 0 Then
          Params.Result = Params.Result Or ResultMods.Result_MainFileUpdated
          mNotFound = mNotFound - mFilesSearched
        End If

        SetRowValue(dvResult.RowCount - 1, Col_Text, TranslateText("Gefundene Dateien: ") + mFilesSearched.ToString + " - " + TranslateText("Nicht gefundene Dateien: ") + mNotFound.ToString)
        cmdDelete.Enabled = mNotFound <> 0
        cmdRecoverPath.Enabled = cmdDelete.Enabled

      Case Actions.Action_VerifyDB
        InsertRow(0, "")
        tMsg = TranslateText("Nicht gefundene Dateien: ") + mNotFound.ToString
        sAllMsg.Append(tMsg)
        InsertRow(0, tMsg)
        ' Any nonzero count shows the delete and restore buttons.
        If mNotFound Then
          cmdDelete.Visible = True
          cmdRecoverPath.Visible = True
        End If
    End Select

    If dvResult.RowCount > 0 Then
      ShowLastRow()
      dvResult.Refresh()
    End If

    ' Closes automatically only when the option is on, nothing was cancelled and no error
    ' occurred. For VerifyDB, nothing may be missing either. The clipboard job always closes. The
    ' summary is handed back through ProcessObj, and CancelPressed lets FormClosing allow the
    ' close.
    If (CBool(Config("AfterActionCloseForm").Value) AndAlso CancelPressed = False AndAlso (Params.Result And ResultMods.Result_Error) = 0 AndAlso
        (Params.Action = Actions.Action_CompactDB OrElse
         Params.Action = Actions.Action_ComparePRGs OrElse
         Params.Action = Actions.Action_CopyFile OrElse
         Params.Action = Actions.Action_ExtractPRG OrElse
         Params.Action = Actions.Action_ImportFile OrElse
         Params.Action = Actions.Action_ImportFolder OrElse
         Params.Action = Actions.Action_MoveFile OrElse
         Params.Action = Actions.Action_RefreshFile OrElse
         (Params.Action = Actions.Action_VerifyDB AndAlso mNotFound = 0))) OrElse
        Params.Action = Actions.Action_CopyToClipboard Then

      sAllMsg.Insert(0, Me.Text + ": " + vbCrLf)
      Params.ProcessObj = sAllMsg.ToString
      CancelPressed = True
      Me.Close()

    End If

    Select Case Params.Action
      Case Actions.Action_CopyFile, Actions.Action_ExtractPRG, Actions.Action_MoveFile
        ' For copy, move and extract, the restore button is reused to open the target folder.
        cmdRecoverPath.Left = cmdDelete.Left
        cmdRecoverPath.Text = TranslateText("Dateipfad öffnen")
        cmdRecoverPath.Visible = True
    End Select

    SetOKButton()
    ' Set by a second Cancel press while the worker was still running.
    If mCloseWhenDone Then Me.Close()

  End Sub

  Private Function GetRowValue(ByVal RowIndex As Integer, ByVal Column As Integer) As Object

    Dim RowItem As GridItem = RowCol(RowIndex)

    If Column = Col_Icon Then
      GetRowValue = RowItem.IconType
    Else
      GetRowValue = RowItem.Text
    End If

  End Function

  ''' <summary>
  ''' Refreshes each selected main file by importing it again. Params.Result is reset to NoChange
  ''' before each file, so that file's flags can be told apart. Each flag it gains is added into
  ''' hlpResult. The Finally block writes the total back, even after an error.
  ''' </summary>
  Private Sub RefreshFiles()

    Dim SelectedFiles As Integer
    Dim tFileType As FileType
    Dim hlpResult As ResultMods = Params.Result
    Dim mainfileId As Integer
    Dim DGrid As SQLDataGrid
    Dim MaxFiles As Integer
    Dim UseMarkedFiles As Boolean
    Dim Hash_Files As Hashtable
    Dim DeleteStep As Integer
    Dim tFileInfo As FileSearchInfo
    Dim C64LastID As Integer
    Dim tOldPath As String
    Dim fInfo As IO.FileInfo

    Try

      DGrid = CType(Params.ProcessObj, SQLDataGrid)
      MaxFiles = DGrid.SelectedRows.Count
      UseMarkedFiles = DGrid.Name = "C64FileList"
      If UseMarkedFiles Then Hash_Files = New Hashtable
      ImportMessages(New ImportMsgEvent(TranslateText("Anzahl markierter Dateien: ") + MaxFiles.ToString, 0, ImportMessageTyp.Msg_Text))
      ImportMessages(New ImportMsgEvent("", 0, ImportMessageTyp.Msg_Text))

      If MaxFiles > 0 Then
        ImportMessages(New ImportMsgEvent(MaxFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
        DeleteStep = MaxFiles \ 50
        If DeleteStep < 1 Then DeleteStep = 1

        For i As Integer = 0 To MaxFiles - 1

          If mCancelSearch Then Exit For

          SelectedFiles += 1
          C64LastID = Params.FileManager.MaxC64FileID
          Params.Result = ResultMods.Result_NoChange

          mainfileId = CInt(DGrid.SelectedRows(i).Item("F.ID"))
          tFileType = CType(DGrid.SelectedRows(i).Item("iFiletype"), FileType)

          ' Each main file is refreshed once, even when several C64 rows of the list belong to it.
          If UseMarkedFiles = False OrElse Hash_Files.ContainsKey(mainfileId) = False Then
            If UseMarkedFiles Then Hash_Files.Add(mainfileId, 0)

            tFileInfo = Params.FileManager.CreateImageAndFileInfo(mainfileId, 0, "", True)
            If tFileInfo.Path <> "" Then
              tFileInfo.FileID = mainfileId

              SearchOptions = ImportMods.RefreshExistingFiles Or ImportMods.RefreshExistingZIPFiles Or
                              ImportMods.CheckExtensions Or ImportMods.DoNotImportAllByte00Units

              fInfo = FileIO.FileSystem.GetFileInfo(tFileInfo.Path)
              ' Each file starts from empty info, or it would take over the last one's directory.
              ImportInfo = New FileSearchInfo
              ImportInfo.Path = tFileInfo.Path
              ImportInfo.UnpackPath = ""
              ImportInfo.FileLen = fInfo.Length
              ImportInfo.FileChanged = fInfo.LastWriteTime
              ImportInfo.FileID = tFileInfo.FileID
              ImportInfo.OriginalZipFilePath = tFileInfo.OriginalZipFilePath
              ImportInfo.UnpackPath = tFileInfo.UnpackPath
              ImportInfo.FileName = GetFileName(tFileInfo.Path)

              If tFileInfo.UnpackPath = "" Then
                tOldPath = tFileInfo.OriginalZipFilePath
              Else
                tOldPath = GetActPath(ImportInfo)
              End If

              ' When the file name and tOldPath have different extensions, the stored change time
              ' is kept. If there is no unpack path, OriginalZipFilePath is split into its folder
              ' and its file name.
              If GetFileExtension(ImportInfo.FileName).ToUpper <> GetFileExtension(tOldPath).ToUpper Then
                ImportInfo.FileChanged = tFileInfo.FileChanged
                If tFileInfo.UnpackPath = "" Then
                  ImportInfo.UnpackPath = GetFileName(ImportInfo.OriginalZipFilePath)
                  ImportInfo.OriginalZipFilePath = ExtractDir(ImportInfo.OriginalZipFilePath)
                End If
              End If

              ImportMessages(New ImportMsgEvent(TranslateText("Datei wird aktualisiert: ") + GetActPath(ImportInfo), tFileType, ImportMessageTyp.Msg_File))
              Params.FileManager.ImportOneFile(ImportInfo, SearchOptions)

              ' Only files whose import changed something count as refreshed.
              If Params.Result <> ResultMods.Result_NoChange Then
                mFilesSearched += 1
                If C64LastID < Params.FileManager.MaxC64FileID Then
                  ImportMessages(New ImportMsgEvent(TranslateText("Hinzugefügte C64-Files: ") + CStr(ImportProcess.MaxC64FileID - C64LastID), 0, ImportMessageTyp.Msg_Text))
                  C64LastID = Params.FileManager.MaxC64FileID
                End If

                For Each tItem As ResultMods In GetType(ResultMods).GetEnumValues
                  If (Params.Result And tItem) = tItem Then
                    hlpResult = hlpResult Or tItem
                  End If
                Next
              End If
            End If
          End If

          If SelectedFiles Mod DeleteStep = 0 Then
            ImportMessages(New ImportMsgEvent(SelectedFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Value))
          End If

        Next

        ImportMessages(New ImportMsgEvent(SelectedFiles.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

      End If

      DGrid = Nothing

    Catch ex As Exception
      MessageBox.Show("Error: " + ex.Message, "RefreshFiles", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    Finally
      Params.Result = hlpResult
    End Try

  End Sub

  Private Sub SetRowValue(ByVal RowIndex As Integer, ByVal Column As Integer, ByVal Value As Object)

    Dim RowItem As GridItem = RowCol(RowIndex)

    If Column = Col_Icon Then
      RowItem.IconType = CInt(Value)
    Else
      RowItem.Text = Value.ToString
    End If
    RowItem = Nothing

  End Sub

  Private Sub SetRowFont(ByVal RowIndex As Integer, ByVal Column As Integer, ByVal RowFont As Font)

    RowCol(RowIndex)._Font = RowFont

  End Sub

  ''' <summary>
  ''' Adds a row with the size of the database file given by the DBPath setting.
  ''' </summary>
  Private Sub ShowDBSize()

    Dim DBSize As Long

    Dim fInfo As IO.FileInfo = FileIO.FileSystem.GetFileInfo(Config("DBPath").Value)
    DBSize = fInfo.Length
    InsertRow(0, TranslateText("Datenbank-Größe: ") + GetFileSize(DBSize, FileType.PDF))

  End Sub

  ''' <summary>
  ''' Syncs the grid row count with RowCol and scrolls to the end.
  ''' </summary>
  Private Sub ShowLastRow()
    If RowCol.Count <> dvResult.RowCount Then dvResult.RowCount = RowCol.Count
    dvResult.FirstDisplayedScrollingRowIndex = dvResult.RowCount - 1

  End Sub

  ''' <summary>
  ''' Can be called from the worker, so the label is updated on the UI thread.
  ''' </summary>
  Private Sub ShowProcess(ByVal tMsg As String)

    If Me.InvokeRequired Then
      Invoke(Sub() ShowProcess(tMsg))
    Else
      lblPath.Text = tMsg
    End If

  End Sub

  Private Sub ShowTimer()

    Dim ts As TimeSpan = PerfTimer.Elapsed
    ' Shows the elapsed time as hours, minutes and seconds.
    Dim result As String = String.Format("{0:00}:{1:00}:{2:00}",
                              ts.Hours, ts.Minutes, ts.Seconds)

    lblWork.Text = TranslateText("Dauer: ") + result

  End Sub

  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    ShowTimer()
  End Sub

  ''' <summary>
  ''' Handles Cancel presses and window closes. While a job runs, the first press asks the import
  ''' object and the loops to stop. During archive extraction it only adds notice rows, so the
  ''' extraction can close its file. A press after CancelPressed is set stops a running worker and
  ''' closes once it ends, or closes at once if the worker is idle.
  ''' </summary>
  Private Sub CancelProcess()

    If CancelPressed Then
      Try
        If BGW.IsBusy Then
          ImportProcess.CancelProcess()
          mCancelSearch = True
          BGW.CancelAsync()
          ' The form is closed from RunWorkerCompleted once the worker has ended.
          mCloseWhenDone = True
          Exit Sub
        End If
      Catch
      End Try
      Me.Close()
      Exit Sub
    End If

    If BGW.IsBusy Then
      ImportProcess.CancelProcess()
      ' During archive extraction, mCancelSearch stays False so that the import object can finish
      ' closing the archive.
      If ImportProcess.ZipExtractStarted = False Then
        mCancelSearch = True
      Else
        InsertRow(0, TranslateText("Abbruch: ") + TranslateText("Datei wird geschlossen: ") + "(" + CStr(progZip.Value) + "/" + CStr(progZip.Maximum) + ")")
        InsertRow(0, TranslateText("Bitte haben Sie einen Moment Geduld..."))
        ShowLastRow()
        Exit Sub
      End If

    Else
      If Params.Action = Actions.Action_SearchPrg Then
        CancelPressed = True
        Me.Close()
      End If
    End If

    ' The delete and restore jobs write their summary over the last row, so a cancel row would be
    ' overwritten.
    If Params.Action <> Actions.Action_DeleteLostFiles AndAlso
       Params.Action <> Actions.Action_RestoreLostPath Then
      InsertRow(0, TranslateText("Abbruch"))
      ShowLastRow()
    End If
    ' Setting CancelPressed here makes the next press close the form.
    SetOKButton()

  End Sub

  Private Sub CreateSearchInfo(ByVal Path As String)

    Dim fInfo As IO.FileInfo = FileIO.FileSystem.GetFileInfo(Path)
    ImportInfo.Path = Path
    ImportInfo.UnpackPath = ""
    ImportInfo.FileLen = fInfo.Length
    ImportInfo.FileChanged = fInfo.LastWriteTime

  End Sub

  Private Sub SetOKButton()

    CancelPressed = True
    cmdCancel.Enabled = True
    cmdCancel.Text = TranslateText("OK")
    ' The delete button stays visible only while missing entries remain.
    cmdDelete.Visible = mNotFound > 0

  End Sub

  ''' <summary>
  ''' Checks the catalog against the disk. It first deletes C64Files rows whose main file no longer
  ''' exists. It then lists each single file and each archive path once, and adds a grid row for
  ''' every path that is not on disk. The row index goes into column X of dsLostFiles, and mNotFound
  ''' is raised by the number of entries behind the path.
  ''' </summary>
  Private Sub VerifyDB()

    Dim FileFound As Boolean
    Dim PreviousFile As String = ""

    Try
      Using SqlLite As New SQLiteConnection(ConnectionPath)
        SqlLite.Open()

        Using SqLCmd As New SQLiteCommand(SqlLite)
          Dim nr1 As Integer = 0
          ' The left join gives a null tPath for C64 rows without a main file.
          Using rdr As SQLiteDataReader = GetDataReader("Select C.ID from C64files as c Left Join Mainfiles as F on C.MainFiles_ID=F.ID where tPath isnull", SqlLite)

            While rdr.Read
              nr1 = nr1 + 1
              DeleteC64File(SqLCmd, rdr.GetInt32(0))
            End While

          End Using

          If nr1 > 0 Then Params.Result = Params.Result Or ResultMods.Result_C64FileDeleted
          ImportMessages(New ImportMsgEvent(TranslateText("C64-Dateien") + " -> " + TranslateText("Nicht gefundene Dateien: ") + nr1.ToString, 0, ImportMessageTyp.Msg_Text))

        End Using

        dsLostFiles = New DataSet
        lFileCount = 0
        ' Single files come with their ID and 1. Archive members are grouped by path with ID 0 and
        ' their entry count.
        Dim SelectCommand As String = "SELECT ID,tPath,1 as ZipFiles FROM MainFiles where tUnpackpath isnull" + _
                                      " Union Select Distinct 0,tPath,Count(tPath)" + _
                                      " From MainFiles where not tUnpackpath isnull" + _
                                      " Group by tPath order by tPath"

        Using adapter As New SQLiteDataAdapter(SelectCommand, SqlLite)

          adapter.Fill(dsLostFiles, "Files")
          Dim NoOfList As Integer = dsLostFiles.Tables(0).Rows.Count
          ' X starts empty for every row and is set only for missing paths.
          dsLostFiles.Tables(0).Columns.Add("X")

          If NoOfList > 0 Then

            Dim DeleteStep As Integer
            Dim tFile As String

            ImportMessages(New ImportMsgEvent(NoOfList.ToString, 0, ImportMessageTyp.Msg_Prog_Start))
            DeleteStep = NoOfList \ 50
            If DeleteStep < 1 Then DeleteStep = 1

            For Each DRow As DataRow In dsLostFiles.Tables(0).Rows

              If mCancelSearch Then Exit For

              lFileCount += 1
              If lFileCount Mod DeleteStep = 0 Then ImportMessages(New ImportMsgEvent(lFileCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

              tFile = DRow("tPath").ToString
              If GetBoolConfig("SearchCaseSensitive") Then
                FileFound = False
                Dim fInfo As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(tFile)
                ' An ordinal name comparison within the folder listing makes a case difference
                ' count as missing, even where the file system ignores case.
                If fInfo.Exists AndAlso Array.Exists(fInfo.Directory.GetFiles(fInfo.Name), Function(f) String.Equals(f.Name, fInfo.Name, StringComparison.Ordinal)) Then FileFound = True
              Else
                FileFound = File.Exists(tFile)
              End If

              If FileFound Then Continue For
              ' The list is sorted by path, so a path that appears as both a single file and an
              ' archive group comes twice in a row; only the first counts.
              If tFile = PreviousFile Then Continue For
              PreviousFile = tFile

              If CInt(DRow("ID")) = 0 Then
                Dim tSum As Integer = CInt(DRow("ZipFiles"))
                tFile = TranslateText("Dateien: ") + tSum.ToString + " -> " + tFile
                mNotFound += tSum

              Else
                mNotFound += 1
              End If

              ' RowCol.Count is the index of the row that the next message is about to add,
              ' because Invoke waits for it.
              DRow("X") = RowCol.Count
              ImportMessages(New ImportMsgEvent(tFile, ICON_Error, ImportMessageTyp.Msg_File_NotFound))

            Next

            ImportMessages(New ImportMsgEvent(lFileCount.ToString, 0, ImportMessageTyp.Msg_Prog_Value))

          End If
        End Using

      End Using

    Catch ex As Exception
      MessageBox.Show("Error: " + ex.Message, "Check", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Try

  End Sub

  Private Sub dvResult_CellValueNeeded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValueEventArgs) Handles dvResult.CellValueNeeded

    Dim RowItem As GridItem = RowCol(e.RowIndex)

    If e.ColumnIndex = Col_Icon Then
      If RowItem.IconType <> 0 Then
        ' Icon values start at 1, and image lists start at 0.
        e.Value = Params.ImageLst.Images(RowItem.IconType - 1)
      End If
    Else
      e.Value = RowItem.Text
    End If

  End Sub

  Private Sub frmProcess_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    If Me.WindowState = FormWindowState.Minimized Then
    End If
  End Sub

  Private Sub dvResult_RowPrePaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles dvResult.RowPrePaint

    Dim tStyle As DataGridViewCellStyle
    Dim RowItem As GridItem = RowCol(e.RowIndex)

    tStyle = dvResult.Rows.Item(e.RowIndex).DefaultCellStyle
    ' Struck-out and bold rows get their font from the row item before painting.
    If Not IsNothing(RowItem._Font) Then tStyle.Font = RowItem._Font
    tStyle = Nothing

  End Sub

End Class
