' Catalogues C64 files and the programs inside them into two SQLite tables, MainFiles and
' C64Files. LoadFile receives every file, looks it up by path, decides whether to skip, refresh or
' import it, and hands it to the reader for its type; the reader fills the FileSearchInfo and
' calls AddFile, which inserts or updates rows in one shared transaction. That transaction is
' committed every TransactionCount new files and by CloseTransaction. Archives are streamed
' through SevenZipCallBack or extracted by 7z.exe and walked by ScanTempPath, and both routes feed
' their entries back into LoadFile. DBConnectString must be set first, because it loads the
' counters that supply new row IDs.
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading


Public Class clsImport
    ''' <summary>
    ''' Raised for progress, errors, file results and questions. For Msg_MsgBox_YesNoCancel the code
    ''' reads UnzipUserAnswer immediately after raising, so a handler that asks the user must store
    ''' the answer there before returning.
    ''' </summary>
    Public Event ImportMessage(ByVal MsgEvent As ImportMsgEvent)
    ''' <summary>
    ''' Set by CancelProcess. It is checked at the start of LoadFile, in the archive callback, in
    ''' ScanTempPath and in the loops over queued temp files, so while it is True every further file
    ''' is left alone.
    ''' </summary>
    Public mCancel As Boolean ' for cancel import
    ''' <summary>
    ''' When non-empty, AddFile writes nothing and only reports files whose C64 directory holds a
    ''' program name containing it (any case), and MakeTransaction rolls back instead of committing.
    ''' </summary>
    Public SearchString As String = "" ' wenn vorhanden, dann werden nur die Treffer in der DB gesucht
    ''' <summary>
    ''' Read right after a Msg_MsgBox_YesNoCancel question. Yes extracts and No skips the archive.
    ''' Cancel stops the whole import in ExtractZipFileToTempPath, and only the current archive in
    ''' SevenZipCallBack.
    ''' </summary>
    Public UnzipUserAnswer As DialogResult   ' Parameter zum Fragen ob entpackt werden soll
    ''' <summary>
    ''' Keyed by the path in the message, so each path keeps only its first error. ShowError fills
    ''' it and InitImport empties it.
    ''' </summary>
    Public ErrorList As New Dictionary(Of String, String)  ' Import Errors save for e-mail läd-Error
    Private Const C64ProgramExtension As String = "PRG"
    ''' <summary>
    ''' Number of main files between commits. DBConnectString replaces it with the TransactionCount
    ''' setting only when that setting lies between 10 and 1000.
    ''' </summary>
    Private TransactionCount As Integer = 500 ' Error on 1000 for new Database
    '...collection for suchfolder key=suchordner data= temp-orginal-directory. This coll will be reset only on setnewfolder for zip folder
    Private FolderAndOrgFiles As New Hashtable()
    ''' <summary>
    ''' Keys are upper-cased original paths (a file path, or an archive path plus "\" plus the
    ''' unpack path), plus the "e&lt;ID&gt;.prg" names from ExtractPRG, which are not upper-cased.
    ''' The converters look here first, so a source is converted only once until its entry is
    ''' removed or TempFileHasChanged clears the table.
    ''' </summary>
    Private TempCreatedD64orPRGCol As New Hashtable() 'Key=Temppfad, data=Orginaldatei, for created temp d64 files, ....
    ''' <summary>
    ''' Tracks Z64 sets, whose four files arrive one by one. LoadD64 adds the set's key with 1 after
    ''' converting it, or with 1 or 2 after a failure. Each later file of the set that LoadFile
    ''' finds raises the value and is skipped, and the hit that finds 3 removes the key. Starting
    ''' from 1, the next three files of the set are skipped.
    ''' </summary>
    Private z64LoadCol As New Dictionary(Of String, Integer) ' loading key for loading zip4disk files... if key=3, then is data file loaded
    ''' <summary>
    ''' Holds the tool process that is running, assigned directly or through StartProcess's ByRef
    ''' argument, so that CancelProcess can kill it.
    ''' </summary>
    Private ExternalProcess As Process
    Private UnzipProcess As Process
    ' cached values
    Private mC1541ExeExist
    Private mNibconvExeExist
    Private mDMExeExist
    Private mSevenZipExeExist
    ''' <summary>
    ''' Last progress-bar number handed out by SetStatusBar. SevenZipCallBack compares it with the
    ''' archive's own StatusBarID to notice when entries of a different outer or nested archive
    ''' arrive.
    ''' </summary>
    Private mStatusBarID As Integer

    ' zip progressbar create or reset all additional information 
    Public ZipExtractStarted As Boolean

    ''' <summary>
    ''' The row counts and highest IDs mirror the database: CountFiles loads them, and AddFile and
    ''' AddC64File raise them with each insert.
    ''' </summary>
    Public Property C64Count() As Integer
        Get
            Return mC64Count
        End Get
        Set(ByVal value As Integer)
            mC64Count = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a different database closes the open import connection. The setter then switches the
    ''' database to WAL journaling on a short-lived connection, reloads the counters and highest IDs
    ''' through CountFiles, and reads the TransactionCount setting. It must be set before any file
    ''' is imported.
    ''' </summary>
    Public Property DBConnectString() As String
        Get
            Return mDBConnectString
        End Get
        Set(ByVal value As String)
            ' The first assignment (old string empty) and a repeat of the same string both keep
            ' the current connection.
            If mDBConnectString <> "" AndAlso mDBConnectString <> value AndAlso Not IsNothing(mDBConnection) Then
                mDBConnection.Close()
                mDBConnection.Dispose()
                ' AddFile opens a new one for the new database.
                mDBConnection = Nothing
            End If
            mDBConnectString = value

            ' Set in connection-string journal_mode = 'WAL',
            ' because with WAL is the insert rate faster
            Using _cnn As New SQLiteConnection(mDBConnectString)
                _cnn.Open()
                Dim cmdSqlite As New SQLiteCommand("PRAGMA journal_mode = 'WAL'", _cnn)
                cmdSqlite.ExecuteScalar()
            End Using
            ' On a database error CountFiles shows a message and empties mDBConnectString again.
            CountFiles() ' Set MainFilesCount and C64Count
            ' Values outside 10..1000 keep the previous batch size; for example, 2000 keeps the
            ' default of 500.
            If CInt(Config("TransactionCount").Value) >= 10 AndAlso CInt(Config("TransactionCount").Value) <= 1000 Then
                TransactionCount = CInt(Config("TransactionCount").Value)
            End If
        End Set
    End Property

    Public Property HistoryCount() As Integer
        Get
            Return mHistoryCount
        End Get
        Set(ByVal value As Integer)
            mHistoryCount = value
        End Set
    End Property

    Public Property MainFilesCount() As Integer
        Get
            Return mMainFilesCount
        End Get
        Set(ByVal value As Integer)
            mMainFilesCount = value
        End Set
    End Property

    ''' <summary>
    ''' New C64Files IDs are this value plus one, assigned here rather than by the database. The
    ''' value must therefore come from CountFiles before inserting, and no other writer may add rows
    ''' in the meantime.
    ''' </summary>
    Public Property MaxC64FileID() As Integer
        Get
            Return mMaxC64FileID
        End Get
        Set(ByVal value As Integer)
            mMaxC64FileID = value
        End Set
    End Property

    Public Property MaxHistoryID() As Integer
        Get
            Return mMaxHistoryID
        End Get
        Set(ByVal value As Integer)
            mMaxHistoryID = value
        End Set
    End Property

    Public Property MaxMainFileID() As Integer
        Get
            Return mMaxMainFileID
        End Get
        Set(ByVal value As Integer)
            mMaxMainFileID = value
        End Set
    End Property

    ''' <summary>
    ''' Forgets which archives were extracted and which files were converted, so the next request
    ''' extracts or converts again. The temp files on disk are left in place.
    ''' </summary>
    Public Sub TempFileHasChanged()
        ' Depends on a folder chage and a text serach on the result from before
        FolderAndOrgFiles.Clear()
        ' Delete Temp Created D64 files List
        TempCreatedD64orPRGCol.Clear()
    End Sub

    ''' <summary>
    ''' For types whose C64 size is simply the byte length: FileLen is copied into C64FileLen before
    ''' the file is added, so a 3000-byte PDF is stored with size 3000.
    ''' </summary>
    Private Function AddFileAndGetSize(ByRef ActFile As FileSearchInfo) As Boolean
        ActFile.C64FileLen = ActFile.FileLen
        AddFile(ActFile)
    End Function

    ''' <summary>
    ''' Writes one file to the database. FileID 0 means the file is new, so a MainFiles row and its
    ''' C64Files rows are inserted. Otherwise the stored row is compared with the freshly read
    ''' values, and only changed columns and changed, missing or new C64Files rows are written. The
    ''' connection and the transaction are opened on first use and kept across files. In search mode
    ''' nothing is written and only matching files are reported.
    ''' </summary>
    Private Sub AddFile(ByRef ActFile As FileSearchInfo)
        Dim AddC64Image As Boolean

        ' Disk-image types store one C64Files row per directory entry. Only these types have their
        ' image name and free blocks compared on update.
        AddC64Image = IsDiscTyp(ActFile.FileTyp)
        ' Search mode reports a file when any directory entry contains SearchString, ignoring
        ' case. Files without a directory list are never reported.
        If SearchString <> "" Then
            If Not IsNothing(ActFile.C64List) AndAlso ActFile.C64List.Exists(Function(Prog) Prog.sName.ToUpper.Contains(SearchString.ToUpper)) Then RaiseEvent ImportMessage(New ImportMsgEvent(GetActPath(ActFile), ActFile.FileTyp, ImportMessageTyp.Msg_File))
            Return
        End If
        Try
            ' The connection stays open for the whole import, until CloseTransaction runs or
            ' DBConnectString changes.
            If IsNothing(mDBConnection) Then
                mDBConnection = New SQLiteConnection(mDBConnectString)
                mDBConnection.Open()
            End If


            ' One transaction spans many files. It is replaced only by the periodic commit below
            ' or after a rollback.
            If IsNothing(mTransaction) Then
                mTransaction = mDBConnection.BeginTransaction
                mTransactionStarted = True
            End If

            'Falls noch nicht vorhanden eintragen
            If ActFile.FileID = 0 Then
                ' Insert Command create
                If IsNothing(cmdInsertFile) Then
                    ' Built once and reused; its parameters are cleared and added again for every
                    ' file.
                    cmdInsertFile = mDBConnection.CreateCommand
                    With cmdInsertFile
                        .CommandText = "INSERT INTO MainFiles" _
                           & " (ID,tFileName,tType,tPath,tUnpackPath,tImage,iFileType,iArchivType,iBlocksfree,tsChanged,tsCreated)" _
                           & " VALUES (@ID,@tFileName,@tType,@tPath,@tUnpackPath,@tImage,@iFileType,@iArchivType,@iBlocksfree,@tsChanged,@tsCreated)"
                        .Transaction = mTransaction
                    End With
                End If
                ' IDs are handed out locally: with a stored maximum of 41, this file becomes row
                ' 42.
                MaxMainFileID += 1

                With cmdInsertFile.Parameters
                    .Clear()
                    .AddWithValue("@ID", MaxMainFileID)
                    .AddWithValue("@tFileName", ActFile.FileName)
                    .AddWithValue("@tType", ActFile.FileExtension.ToLower)
                    .AddWithValue("@iFileType", CInt(ActFile.FileTyp))
                    'check entpackter Dateiname, denn ist auch Pfad compression is used
                    If ActFile.UnpackPath = "" Then
                        .AddWithValue("@tPath", ActFile.Path)
                        .AddWithValue("@tUnpackPath", DBNull.Value)
                        .AddWithValue("@iArchivType", DBNull.Value)
                    Else
                        .AddWithValue("@tPath", ActFile.OriginalZipFilePath)
                        .AddWithValue("@tUnpackPath", ActFile.UnpackPath)
                        .AddWithValue("@iArchivType", FileTypes.GetFileTypeByExtension(GetFileExtension(ActFile.OriginalZipFilePath)))
                    End If

                    ' tImage is stored only when IsDiscTyp accepts the type, or for a SID, where
                    ' LoadSid put the joined upper-case header texts; otherwise it is null.
                    If Not IsNothing(ActFile.C64ImageName) AndAlso (AddC64Image OrElse ActFile.FileTyp = FileType.SID) Then .AddWithValue("@tImage", ActFile.C64ImageName) Else _
                     .AddWithValue("@tImage", DBNull.Value)

                    If IsNothing(ActFile.BlocksFree) Then
                        .AddWithValue("@iBlocksfree", DBNull.Value)
                    Else
                        .AddWithValue("@iBlocksfree", ActFile.BlocksFree)
                    End If
                    ' tsChanged holds the file's own change time, which LoadFile and the update
                    ' branch compare on later imports.
                    .AddWithValue("@tsCreated", DateToSQL(Now))
                    .AddWithValue("@tsChanged", DateToSQL(ActFile.FileChanged))

                End With
                cmdInsertFile.ExecuteNonQuery()

                ' The caller's FileSearchInfo receives the new ID, which marks it as stored.
                ActFile.FileID = MaxMainFileID
                MainFilesCount += 1

                'check c64files table
                If AddC64Image Then
                    If Not IsNothing(ActFile.C64List) Then
                        ' Directory order is kept as a 1-based iIndex.
                        For X = 0 To ActFile.C64List.Count - 1
                            Dim AktProg = ActFile.C64List(X)
                            AddC64File(MaxMainFileID, AktProg.sName, AktProg.tTyp, X + 1, AktProg.iSize)
                            AktProg = Nothing
                        Next
                    End If
                ElseIf ActFile.FileTyp = FileType.SID Then
                    ' A SID gets one row per song, using the song count that LoadSid stored in
                    ' BlocksFree. With 3 songs the rows are "1-Title", "2-Title" and "3-Title". A
                    ' single song keeps the plain title, and a count of 0 writes no row.
                    Dim _AktProg As strC64Entry = ActFile.C64List(0)
                    Dim _StrNumber As String = ""
                    For i As Integer = 1 To ActFile.BlocksFree
                        If ActFile.BlocksFree > 1 Then
                            _StrNumber = i.ToString & "-"
                        End If
                        AddC64File(MaxMainFileID, _StrNumber & _AktProg.sName, _AktProg.tTyp, i, _AktProg.iSize)
                    Next
                    _AktProg = Nothing
                Else
                    ' Any other type gets a single row. It is named after the file without its
                    ' extension, or after C64ImageName when a reader set one, and takes
                    ' C64Extension as its type when that is set.
                    Dim _FileExt As String = ActFile.FileExtension
                    Dim _FileName As String = GetOnlyFileName(ActFile.FileName)
                    If Not ActFile.C64Extension Is Nothing Then _FileExt = ActFile.C64Extension
                    If Not ActFile.C64ImageName Is Nothing Then _FileName = ActFile.C64ImageName
                    ' for all other Filetypes
                    AddC64File(MaxMainFileID, _FileName, _FileExt, 1, ActFile.C64FileLen)
                End If
                RaiseEvent ImportMessage(New ImportMsgEvent(ActFile.FileName, ActFile.FileTyp, ImportMessageTyp.Msg_File))
                ' MainFilesCount includes rows already in the database, so commits fall on
                ' multiples of the total. With 120 stored rows and a batch of 500, the first
                ' commit follows the 380th new file.
                If MainFilesCount Mod TransactionCount = 0 Then
                    MakeTransaction()
                    mTransaction = mDBConnection.BeginTransaction
                    mTransactionStarted = True
                End If
            Else
                ' If file exist, the delete and insert, or update will be done
                Dim _update As Boolean = False
                ' Update path: the stored tImage, iBlocksfree and tsChanged of the existing row
                ' decide which columns are rewritten.
                Using _readerMain = GetDataReader("Select tImage, iBlocksfree,tsChanged from Mainfiles where ID=" & ActFile.FileID.ToString, mDBConnection)
                    Dim _ReadDateTime As DateTime
                    _readerMain.Read()
                    Using _cmdUpdate As New SQLiteCommand("Update MainFiles Set ", mDBConnection, mTransaction)
                        With _cmdUpdate
                            ' Check Changed DateTime-Format, eg differ 7:33 / 07:33
                            If Not IsDBNull(_readerMain.GetValue(2)) Then
                                _ReadDateTime = _readerMain.GetValue(2)

                                ' Equal change times jump past the tsChanged assignment, so a file
                                ' whose time is unchanged can still get a new image name or
                                ' free-block count.
                                If _ReadDateTime.ToString = ActFile.FileChanged.ToString Then
                                    GoTo CheckC64Image
                                End If
                            End If
                            ' The SET list is built piece by piece. _update records that something
                            ' is already in it, so later pieces are prefixed with a comma, for
                            ' example "tsChanged=@Changed,tImage=@Image".
                            _update = True
                            .CommandText &= "tsChanged=@Changed"
                            .Parameters.AddWithValue("@Changed", DateToSQL(ActFile.FileChanged))

CheckC64Image:
                            If AddC64Image Then
                                If IsDBNull(_readerMain.GetValue(0)) OrElse _readerMain.GetString(0) <> ActFile.C64ImageName Then
                                    If _update Then
                                        .CommandText &= ","
                                    Else
                                        _update = True
                                    End If
                                    .CommandText &= "tImage=@Image"
                                    .Parameters.AddWithValue("@Image", ActFile.C64ImageName)
                                End If
                            End If
                            ' Check Blocksfree on disc images
                            If AddC64Image Then
                                If IsDBNull(_readerMain.GetValue(1)) OrElse _readerMain.GetInt32(1) <> ActFile.BlocksFree Then
                                    If _update Then
                                        .CommandText &= ","
                                    Else
                                        _update = True
                                    End If
                                    .CommandText &= "iBlocksFree=@BlocksFree"
                                    .Parameters.AddWithValue("@BlocksFree", ActFile.BlocksFree)
                                End If
                            End If

                            ' The bare "Update MainFiles Set " is executed only when at least one
                            ' column was added.
                            If _update Then
                                .CommandText &= " where ID=" & ActFile.FileID.ToString
                                .ExecuteNonQuery()
                                RaiseEvent ImportMessage(New ImportMsgEvent(CInt(ResultMods.Result_MainfilesUpdated).ToString, 0, ImportMessageTyp.Msg_File_UpdateInfo))
                            End If
                        End With
                    End Using
                End Using
                'Check/Update C64 Files
                Using _readerC64Files = GetDataReader("Select ID,tProgram,iIndex,iSize from C64Files where Mainfiles_ID=" & ActFile.FileID.ToString & " order by iIndex", mDBConnection)
                    ' _cmd is handed to the delete helpers, while the command of the With block
                    ' runs the updates; both share the transaction.
                    Dim _cmd As New SQLiteCommand(mDBConnection)
                    _cmd.Transaction = mTransaction
                    With New SQLiteCommand("", mDBConnection, mTransaction)
                        'check c64files on disc images
                        If AddC64Image Then
                            ' A disk image whose directory could not be read loses all its stored
                            ' programs.
                            If IsNothing(ActFile.C64List) Then
                                If _readerC64Files.HasRows Then
                                    _update = True
                                    DeleteAllC64Files(_cmd, ActFile.FileID)
                                    RaiseEvent ImportMessage(New ImportMsgEvent(CInt(ResultMods.Result_C64FilesDeleted).ToString, 0, ImportMessageTyp.Msg_File_UpdateInfo))
                                End If
                            Else
                                Dim _bFound As Boolean, _C64SQL As String
                                Dim _C64FileUpdateInfos As ResultMods = ResultMods.Result_NoChange
                                ' Each stored row is matched to the first scanned entry with the
                                ' same name that is not yet used, so duplicate names pair with
                                ' stored rows in order. Matched rows get a new size or index if
                                ' these differ, unmatched stored rows are deleted, and scanned
                                ' entries left unused are inserted. Example: stored A(1) and B(2),
                                ' scanned B and C. A is deleted, B moves to index 1, and C is
                                ' inserted at index 2.
                                While _readerC64Files.Read
                                    _bFound = False
                                    _C64SQL = ""
                                    ' Check all and delete not found entries
                                    For _I = 0 To ActFile.C64List.Count - 1
                                        Dim _Prog As strC64Entry = ActFile.C64List(_I)
                                        If _Prog.iSize <> -1 Then
                                            If _readerC64Files.GetString(1) = _Prog.sName Then
                                                _bFound = True
                                                If _readerC64Files.GetInt32(3) <> _Prog.iSize Then
                                                    _C64SQL = "iSize=@iSize"
                                                    .Parameters.AddWithValue("@iSize", _Prog.iSize)
                                                End If
                                                If _readerC64Files.GetInt32(2) <> _I + 1 Then
                                                    If _C64SQL <> "" Then _C64SQL &= ","
                                                    _C64SQL &= "iIndex=@iIndex"
                                                    .Parameters.AddWithValue("@iIndex", _I + 1)
                                                End If
                                                ' The entry is marked with iSize -1 and put back
                                                ' into the list so that later stored rows skip it.
                                                ' The mark remains in the caller's list after this
                                                ' call.
                                                _Prog.iSize = -1
                                                ActFile.C64List(_I) = _Prog
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If _C64SQL <> "" Then
                                        _update = True
                                        .CommandText = "Update C64Files Set " & _C64SQL & " where ID=" & _readerC64Files.GetInt32(0)
                                        .ExecuteNonQuery()
                                        _C64FileUpdateInfos = _C64FileUpdateInfos Or ResultMods.Result_C64FileUpdated
                                    End If

                                    If Not _bFound Then
                                        _update = True
                                        DeleteC64File(_cmd, _readerC64Files.GetInt32(0))
                                        _C64FileUpdateInfos = _C64FileUpdateInfos Or ResultMods.Result_C64FileDeleted
                                    End If
                                End While
                                ' Entries without the -1 mark had no stored row; they are inserted
                                ' with their scanned position as index.
                                For _I = 0 To ActFile.C64List.Count - 1
                                    Dim _Prog As strC64Entry = ActFile.C64List(_I)
                                    If _Prog.iSize <> -1 Then
                                        _C64FileUpdateInfos = _C64FileUpdateInfos Or ResultMods.Result_C64FilesImported
                                        'File not found, new insert
                                        _update = True
                                        AddC64File(ActFile.FileID, _Prog.sName, _Prog.tTyp, _I + 1, _Prog.iSize)
                                    End If
                                    _Prog = Nothing
                                Next
                                ' The flags are OR-ed together, so one message reports every kind
                                ' of change made to this file's programs.
                                If _C64FileUpdateInfos <> ResultMods.Result_NoChange Then
                                    RaiseEvent ImportMessage(New ImportMsgEvent(CInt(_C64FileUpdateInfos).ToString, 0, ImportMessageTyp.Msg_File_UpdateInfo))
                                End If
                            End If
                        Else
                            ' size of the single file
                            If _readerC64Files.Read AndAlso ActFile.FileTyp <> FileType.SID AndAlso _readerC64Files.GetInt32(3) <> ActFile.C64FileLen Then
                                _update = True
                                .CommandText = "Update C64Files Set iSize=" & ActFile.C64FileLen.ToString & " where ID=" & _readerC64Files.GetInt32(0)
                                .ExecuteNonQuery()
                                RaiseEvent ImportMessage(New ImportMsgEvent(CInt(ResultMods.Result_C64FilesSizeOnlyUpdated).ToString, 0, ImportMessageTyp.Msg_File_UpdateInfo))
                            End If
                        End If
                        .Dispose()
                        _cmd.Dispose()
                    End With

                    ' Every existing file ends with exactly one of these two messages.
                    If _update Then
                        RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Datei wurde aktualisiert: ") & GetActPath(ActFile), ActFile.FileTyp, ImportMessageTyp.Msg_Text))
                    Else
                        RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Datei ist unverändert: ") & GetActPath(ActFile), 0, ImportMessageTyp.Msg_File_NoChange))
                    End If
                End Using

            End If

        Catch myError As SQLiteException
            ' The rollback undoes everything since the last commit, including files added before
            ' this one in the same batch.
            ShowError("AddFile-Error: " & myError.ToString)
            If Not mTransaction Is Nothing Then
                Try
                    mTransaction.Rollback()
                Catch SQLerr As SQLiteException
                    ShowError("AddFile-Transaction rollback failed: " & SQLerr.ToString)
                Finally
                    mTransaction.Dispose()
                    ' The next file opens a new transaction, and the insert commands are built
                    ' again for it.
                    mTransaction = Nothing
                    ' The prepared commands belong to the discarded transaction, so they are
                    ' dropped and built again with the next one.
                    cmdInsertFile = Nothing
                    cmdInsertC64File = Nothing
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one C64Files row with the next local ID. It uses a command prepared on first use and
    ''' bound to the transaction current at that time, and it needs the connection that AddFile
    ''' opened.
    ''' </summary>
    Private Function AddC64File(ByVal MainFileID As Integer, ByVal tProgName As String, ByVal tExt As String, ByVal iIndex As Integer, ByVal iSize As Integer) As Boolean
        If IsNothing(cmdInsertC64File) Then
            cmdInsertC64File = mDBConnection.CreateCommand

            With cmdInsertC64File
                .CommandText = "INSERT INTO C64Files" _
                    & " (ID,MainFiles_ID,tProgram,tExtension,iIndex,iSize,tsCreated)" _
                    & " VALUES (@ID,@MainFiles_ID,@tProgram,@tExtension,@iIndex,@iSize,@tsCreated)"
                .Transaction = mTransaction

            End With
        End If
        ' mMaxC64FileID is the field behind this property, so @ID receives the raised value.
        MaxC64FileID += 1

        With cmdInsertC64File.Parameters
            .Clear()
            .AddWithValue("@ID", mMaxC64FileID)
            .AddWithValue("@MainFiles_ID", MainFileID)
            ' Names are cut to 100 characters, so a 130-character name keeps its first 100.
            If tProgName.Length > 100 Then
                tProgName = tProgName.Substring(0, 100)
            End If
            .AddWithValue("@tProgram", tProgName)
            .AddWithValue("@tExtension", tExt)
            .AddWithValue("@iIndex", iIndex)
            .AddWithValue("@iSize", iSize)
            .AddWithValue("@tsCreated", DateToSQL(Now))
            cmdInsertC64File.ExecuteNonQuery()
            C64Count += 1
        End With

    End Function

    ''' <summary>
    ''' Turns a G64 or NIB file into a temp D64 with nibconv.exe and returns its path, or "" on any
    ''' failure. A G64 must first pass the "GCR-1541" header test. A NIB is looked up in
    ''' TempCreatedD64orPRGCol by its upper-cased path, and only NIB results are stored there.
    ''' </summary>
    Private Function ConvertG64orNibToD64(ByRef ActFile As FileSearchInfo, Optional RefreshFile As Boolean = False) As String
        Dim tExt As String
        Dim C64Image As String = ""
        Dim TempFilePath As String
        If ActFile.FileTyp = FileType.G64 Then
            ' The stream is opened only for the header test and is closed right away.
            Dim _FHandle As System.IO.Stream = CheckFileHeader(ActFile, "GCR-1541")

            If _FHandle Is Nothing Then
                Return C64Image
            End If
            _FHandle.Close()
            tExt = "G64"
        Else
            ' for nib
            TempFilePath = GetActPath(ActFile).ToUpper
            If TempCreatedD64orPRGCol.ContainsKey(TempFilePath) Then
                C64Image = TempCreatedD64orPRGCol.Item(TempFilePath).ToString
                Return C64Image
            End If
            tExt = "NIB"
        End If
        Dim ProgramPath As String = Config("ToolPath").Value & "nibconv.exe"
        ' nibconv.exe is checked once per import.
        If IsNothing(mNibconvExeExist) Then mNibconvExeExist = FileExistsMsg(ProgramPath, AppName)
        If mNibconvExeExist Then
            Dim tZielFile As String = CreateTempFileName("D64")
            ' apply nibconv on selected file
            ExternalProcess = New Process  ' for new process object
            With ExternalProcess
                .StartInfo.FileName = ProgramPath
                If ActFile.FileTyp = FileType.G64 Then
                    ' A G64 gets an extra "-$" switch; both forms pass source and target as quoted
                    ' paths.
                    .StartInfo.Arguments = " -$ """ & ActFile.Path & """ """ & tZielFile & """"
                Else
                    .StartInfo.Arguments = """" & ActFile.Path & """ """ & tZielFile & """"
                End If
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.CreateNoWindow = True

                'Enable error redirection
                .StartInfo.RedirectStandardError = True
                'And disable headless mode 
                .StartInfo.UseShellExecute = False
                ' The call blocks until the tool ends, and its error output is collected
                ' afterwards.
                .Start()
                'Wait for the process to exit  
                .WaitForExit()
                'Read all error output 
                Dim error_output As String = .StandardError.ReadToEnd()

                ' Success needs empty error output, exit code 0, an existing target and one of the
                ' accepted D64 lengths. Any text written to the error stream becomes the start of
                ' the error message itself.
                If error_output = "" Then
                    If .ExitCode <> 0 OrElse Not FileExists(tZielFile) Then
                        error_output = "Kein korrektes '@1'-File: "
                    Else
                        ' File check 174848 = 683 blocks
                        Select Case FileLen(tZielFile)
                            Case 175531, 174848, 196608, 197376 'check gültige d64 file length
                                C64Image = tZielFile
                                If ActFile.FileTyp = FileType.NIB Then
                                    TempCreatedD64orPRGCol.Add(TempFilePath, tZielFile)
                                    ' With RefreshFile the change time is read again from disk, so
                                    ' the record is updated with it.
                                    If RefreshFile Then
                                        Dim t As New System.IO.FileInfo(ActFile.Path)
                                        ActFile.FileChanged = t.LastWriteTime

                                    End If
                                End If
                            Case Else
                                error_output = "Kein korrektes '@1'-File: "
                        End Select
                    End If
                Else
                    ' The tool's error text is used as the message template, with ": " placed
                    ' before the file path.
                    error_output = error_output.TrimEnd & ": "
                End If
                If error_output <> "" Then
                    ShowError(error_output, tExt, GetActPathWithSize(ActFile))
                End If

            End With
            ExternalProcess.Close()

        End If
        Return C64Image
    End Function

    ''' <summary>
    ''' Converts an SFX, SDA or ARC file to a temp D64 with the DMExe tool's "unar" command and
    ''' returns its path. It returns "" when the tool is missing, fails, or writes a file of another
    ''' length.
    ''' </summary>
    Private Function ConvertFileToD64(ByRef ActFile As FileSearchInfo, Optional RefreshFile As Boolean = False) As String
        Dim C64Image As String
        Dim TempFilePath As String = GetActPath(ActFile).ToUpper
        ' With RefreshFile, ExistD64TempFile removes the stored entry and returns "", so the
        ' conversion below runs again.
        If ExistD64TempFile(TempFilePath, RefreshFile) <> "" Then
            Return TempCreatedD64orPRGCol.Item(TempFilePath).ToString
        End If
        C64Image = ""
        If ExistDM() Then
            If ActFile.FileName = "" Then
                If ActFile.UnpackPath = "" Then
                    ActFile.FileName = GetFileName(ActFile.Path)
                Else
                    ActFile.FileName = GetFileName(ActFile.UnpackPath)
                End If
            End If
            Dim tImageName As String = GetOnlyFileName(ActFile.FileName).ToLower
            If tImageName.Length > 16 Then
                tImageName = tImageName.Substring(0, 12) & "..."
            End If
            Dim tZielfile As String = CreateTempFileName("D64")
            ' Exit code 0 and an existing file are required. A file of any other length leaves ""
            ' as the result, with no message here.
            If StartProcess(ExternalProcess, DMExe_Path(), " unar """ & ActFile.Path & """ """ & tZielfile & """") = 0 AndAlso FileExists(tZielfile) Then
                Select Case FileLen(tZielfile)
                    Case 175531, 174848, 196608, 197376 'check gültige d64 file length
                        C64Image = tZielfile
                        TempCreatedD64orPRGCol.Add(TempFilePath, tZielfile)
                        If RefreshFile Then
                            Dim t As New System.IO.FileInfo(ActFile.Path)
                            ActFile.FileChanged = t.LastWriteTime

                        End If
                End Select
            End If

        End If

        Return C64Image
    End Function

    ''' <summary>
    ''' Converts a Lynx archive to a temp D64 and returns its path, or "" on failure. c1541.exe
    ''' first formats a new image and unpacks the archive into it; only if that fails is the DMExe
    ''' "unar" command tried.
    ''' </summary>
    Private Function ConvertLNXToD64(ByRef ActFile As FileSearchInfo, Optional RefreshFile As Boolean = False) As String
        Dim C64Image As String
        Dim TempFilePath As String = GetActPath(ActFile).ToUpper
        If ExistD64TempFile(TempFilePath, RefreshFile) <> "" Then
            Return TempCreatedD64orPRGCol.Item(TempFilePath).ToString
        End If
        C64Image = ""
        If ExistC1541() Then
            Dim Index As Integer, ErrorFound As Integer, Action As String
            If ActFile.FileName = "" Then
                If ActFile.UnpackPath = "" Then
                    ActFile.FileName = GetFileName(ActFile.Path)
                Else
                    ActFile.FileName = GetFileName(ActFile.UnpackPath)
                End If
            End If
            Dim tImageName As String = GetOnlyFileName(ActFile.FileName).ToLower
            ' Disk names longer than 16 characters become their first 12 plus "...", so
            ' "averylongfilename1" gives "averylongfil...".
            If tImageName.Length > 16 Then
                tImageName = tImageName.Substring(0, 12) & "..."
            End If
            Dim tZielfile As String = CreateTempFileName("D64")
            ' Two attempts. A tool run that ends with code 0 and leaves a file stops the loop,
            ' whatever the file's length. If the DMExe tool is missing, ErrorFound keeps c1541's
            ' failing code, so the second pass fails too and the loop ends.
            For Index = 0 To 1
                If Index = 0 Then
                    Action = " -format """ & tImageName & ",00"" d64 """ & tZielfile & """ -unlynx """ & ActFile.Path & """"
                    ErrorFound = StartProcess(ExternalProcess, C1541_Path(), Action)
                ElseIf ExistDM() Then
                    ErrorFound = StartProcess(ExternalProcess, DMExe_Path(), " unar """ & ActFile.Path & """ """ & tZielfile & """")
                End If
                ' Only files of the accepted lengths are recorded and returned.
                If ErrorFound = 0 AndAlso FileExists(tZielfile) Then
                    Select Case FileLen(tZielfile)
                        Case 175531, 174848, 196608, 197376 'check gültige d64 file length
                            C64Image = tZielfile
                            TempCreatedD64orPRGCol.Add(TempFilePath, tZielfile)
                            If RefreshFile Then
                                Dim t As New System.IO.FileInfo(ActFile.Path)
                                ActFile.FileChanged = t.LastWriteTime

                            End If
                    End Select
                    Exit For
                ElseIf Index = 1 Then
                    Exit For
                End If
            Next Index
        End If
        Return C64Image
    End Function

    ''' <summary>
    ''' Converts a four-file Z64 set to one temp D64, first with c1541 -zcreate and then with the
    ''' DMExe "unzip" command. The cache key is always the set's first file, so whichever file of
    ''' the set is passed, one conversion serves the whole set.
    ''' </summary>
    Public Function ConvertZ64ToD64(ByRef ActFile As FileSearchInfo, Optional RefreshFile As Boolean = False) As String
        Dim Index As Integer, ErrorFound As Integer, C64Image As String, Action As String
        Dim TempFilePath As String
        C64Image = ""
        ' A loose file uses the first file's name in the same folder; an archive member uses the
        ' first file's name inside the archive.
        If ActFile.UnpackPath = "" Then
            TempFilePath = ExtractDir(ActFile.Path) & MakeZ64FileName(ActFile.Path, 1)
        Else
            TempFilePath = QualifyPath(ActFile.OriginalZipFilePath) & GetZ64FileNameInArchiv(ActFile.UnpackPath, 1)
        End If
        TempFilePath = TempFilePath.ToUpper
        ' With RefreshFile the stored entry is dropped, so the set is converted again.
        If ExistD64TempFile(TempFilePath, RefreshFile) <> "" Then
            Return TempCreatedD64orPRGCol.Item(TempFilePath).ToString
        End If
        If ExistC1541() Then
            Dim tZielfile As String = CreateTempFileName("D64")
            For Index = 0 To 1
                If Index = 0 Then
                    Action = " -zcreate """ & tZielfile & """ """ & ActFile.Path & """"
                    ErrorFound = StartProcess(ExternalProcess, C1541_Path(), Action)
                ElseIf ExistDM() Then
                    ErrorFound = StartProcess(ExternalProcess, DMExe_Path(), " unzip """ & ActFile.Path & """ """ & tZielfile & """")
                End If
                If ErrorFound = 0 AndAlso FileExists(tZielfile) Then
                    Select Case FileLen(tZielfile)
                        Case 175531, 174848, 196608, 197376 'check gültige d64 file length
                            C64Image = tZielfile
                            TempCreatedD64orPRGCol.Add(TempFilePath, tZielfile)
                            If RefreshFile Then
                                Dim t As New System.IO.FileInfo(ActFile.Path)
                                ActFile.FileChanged = t.LastWriteTime
                            End If
                    End Select
                    Exit For
                ElseIf Index = 1 Then
                    Exit For
                End If
            Next Index
        End If
        Return C64Image
    End Function

    ''' <summary>
    ''' Returns a temp folder for an archive. A folder recorded in FolderAndOrgFiles under the
    ''' upper-cased archive path (plus unpack path) is reused; otherwise a new one is made. With the
    ''' 7z wrapper the empty folder is only recorded, and SevenZipCallBack writes entries into it
    ''' later. Without the wrapper, 7z.exe extracts the whole archive there, and the folder is
    ''' recorded only if that succeeds; otherwise "" is returned.
    ''' </summary>
    Private Function CreateZipTempFolder(ByVal OrgZipFilePath As String, ByVal UnpackPath As String, ByVal TempPath As String) As String
        ' check folder exists
        Dim tNewPath As String, ZipOrgTempFile As String
        If UnpackPath = "" Then
            ZipOrgTempFile = OrgZipFilePath
            tNewPath = Config("TempPath").Value
        Else
            ZipOrgTempFile = OrgZipFilePath & "\" & UnpackPath
            ' A nested archive gets its folder beside the place where it was itself extracted.
            tNewPath = ExtractDir(TempPath)
        End If
        Dim tKey As String = ZipOrgTempFile.ToUpper
        If FolderAndOrgFiles.ContainsKey(tKey) Then
            'Directory already Exist?
            tNewPath = FolderAndOrgFiles.Item(tKey).ToString
        Else
            ' Create new Temp-Zip-Folder
            Do
                ' The counter is appended to the name built so far. A base of "C:\T\" with the
                ' counter at 4 gives "C:\T\A5"; if that already exists, the next try is
                ' "C:\T\A5A6".
                mTempDirCounter += 1
                tNewPath = tNewPath & "A" & mTempDirCounter
                ' Neues verzeichnis muss einmalig auf dem HDD sein
            Loop While System.IO.Directory.Exists(tNewPath)
            System.IO.Directory.CreateDirectory(tNewPath)
            If GetBoolConfig("UseSeven7zWrapper") Then
                ' Add calculated temp_folder and orginal zip path
                FolderAndOrgFiles.Add(tKey, tNewPath)
            Else
                RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Entpacke Archiv: ") & GetActPath(OrgZipFilePath, UnpackPath, TempPath), 0, ImportMessageTyp.Msg_Path))

                ' The whole archive is extracted, since the file list is empty. A failed
                ' extraction is not recorded, so a later call tries again in a new folder.
                If UnzipFile(TempPath, "", tNewPath) Then
                    FolderAndOrgFiles.Add(tKey, tNewPath)
                Else
                    tNewPath = "" ' Fehler -> also dann leerer Pfad
                    ShowError("Fehler '@1' beim Entpacken: ", " ", GetActPath(OrgZipFilePath, UnpackPath, TempPath))
                End If
            End If
        End If
        Return tNewPath
    End Function

    ''' <summary>
    ''' Decides whether and where a found archive is unpacked. When MaxZipSize (in MB) is not zero,
    ''' an empty archive is an error and a larger one asks the user first. With the wrapper, the
    ''' archive's own path is returned because it is read in memory. Otherwise the temp folder from
    ''' CreateZipTempFolder is returned, or "" to skip the archive.
    ''' </summary>
    Private Function ExtractZipFileToTempPath(ZipFile As FileSearchInfo) As String
        Dim MaxZipSize As Integer = Config("MaxZipSize").Value, FiletypeInfo As FileType

        If MaxZipSize Then
            If ZipFile.FileLen = 0 Then
                ShowError("Fehler in der Datei: ", "", GetActPath(ZipFile))
                Return ""
            End If


            ' Example: with a limit of 50, an archive of 83,886,080 bytes gives 80 MB, which
            ' exceeds the limit, so the question shows "80 Mb".
            If ZipFile.FileLen / (1024 * 1024) > MaxZipSize Then
                RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Die Datei '@1' hat eine Größe von", GetActPath(ZipFile), False) & " " & Math.Round(ZipFile.FileLen / (1024 * 1024), 1) & " Mb." & vbCrLf & vbCrLf & TranslateText("Soll die Datei entpackt werden?"), 0, ImportMessageTyp.Msg_MsgBox_YesNoCancel))
                ' Cancel stops the whole import through CancelProcess and also skips this archive.
                If UnzipUserAnswer = DialogResult.Cancel Then
                    CancelProcess()
                End If
                If UnzipUserAnswer <> DialogResult.Yes Then
                    'Skip unzip
                    Return ""
                End If
            ElseIf ZipFile.FileLen > 4000 * 1000 Then
                ' Archives over 4,000,000 bytes that are within the limit pass the ARC type with
                ' the progress message; other sizes pass 0.
                FiletypeInfo = FileType.ARC
            End If
        End If

        If GetBoolConfig("UseSeven7zWrapper") Then

            RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Entpacke Archiv: ") & GetActPath(ZipFile) & " (" & GetFileSize(ZipFile.FileLen, 0) & ")", FiletypeInfo, ImportMessageTyp.Msg_Path))
            Return ZipFile.Path
        Else
            ' A loose archive has no OriginalZipFilePath yet; its own path keys its folder.
            Return CreateZipTempFolder(If(ZipFile.UnpackPath = "", ZipFile.Path, ZipFile.OriginalZipFilePath), ZipFile.UnpackPath, ZipFile.Path)
        End If
    End Function

    ''' <summary>
    ''' Starts a progress bar for archives with more than 10 entries and returns True; smaller
    ''' archives get none. The bar is refreshed every entries/100 entries, but at most every 10, so
    ''' 5000 entries refresh every 50 and 300 entries every 10.
    ''' </summary>
    Private Function SetStatusBar(ByRef Archiv As ArchiveFile) As Boolean

        With Archiv
            If .Entries.Count > 10 Then
                mStatusBarID += 1
                .zipFileEntry.StatusBarID = mStatusBarID
                .zipFileEntry.MaxEntries = Archiv.Entries.Count
                ' The start message passes the bar number minus one.
                .zipFileEntry.RefreshCount = Archiv.Entries.Count / 100
                If .zipFileEntry.RefreshCount < 10 Then .zipFileEntry.RefreshCount = 10
                .zipFileEntry.UnzippedCount = 0
                ' start Entpacken
                SetStatusBar = True
                RaiseEvent ImportMessage(New ImportMsgEvent(.zipFileEntry.MaxEntries.ToString, mStatusBarID - 1, ImportMessageTyp.Msg_Unzip_Start))
            Else
                SetStatusBar = False
            End If
        End With
    End Function

    Private Sub SevenZipCallBack(ByRef ZipFile As SevenZip.MainZipFile, ByVal ActEntry As SevenZip.Entry, ByVal EntryStream As System.IO.Stream)
        Dim MsgStart As Boolean
        Dim bLoadCompleteZip As Boolean = False, bLoadZipFile As Boolean = False
        Dim ZipFileName As String = ActEntry.FileName
        ' A null stream means the entry failed. Its result code picks the text (Choose is
        ' 1-based, so code 1 gives "UnSupportedMethod"); 10 or more gives no text.
        If IsNothing(EntryStream) Then
            Dim sError As String = "", tFile As String = ZipFileName
            If ZipFile.Unpackpath <> "" Then
                tFile = ZipFile.Unpackpath & "\" & tFile
            End If
            If ActEntry.Result < 10 Then
                sError = Choose(ActEntry.Result + 1, "Ok", "UnSupportedMethod", "DataError", "CRCError", "Unavailable", "UnexpectedEnd", "DataAfterEnd", "IsNotArc", "HeadersError", "WrongPassword").ToString
            End If
            ShowError("Fehler '@1' beim Entpacken: ", sError, ZipFile.OrgFilePath & "\" & tFile)
            Return
        End If
        With ZipFile
            If .Unpackpath <> "" Then
                ZipFileName = .Unpackpath & "\" & ZipFileName
            End If
            ' A negative UnzippedCount switches progress off. When an entry of another archive
            ' arrives, that archive's bar is shown again with its current count.
            If .UnzippedCount >= 0 Then
                If .StatusBarID <> mStatusBarID Then
                    mStatusBarID = .StatusBarID
                    RaiseEvent ImportMessage(New ImportMsgEvent(.MaxEntries.ToString & "/" & .UnzippedCount.ToString, mStatusBarID - 1, ImportMessageTyp.Msg_SetStatusBar))
                End If
                .UnzippedCount += 1
                ' Progress is reported every RefreshCount entries and at the last entry; with 50,
                ' it is reported at 50, 100 and so on, and at MaxEntries.
                If .UnzippedCount Mod .RefreshCount = 0 OrElse .UnzippedCount = .MaxEntries Then
                    RaiseEvent ImportMessage(New ImportMsgEvent(.UnzippedCount.ToString, 0, ImportMessageTyp.Msg_Unzip_Value))
                End If
            End If
        End With


        ' The archive's Cancel flag is set and this entry is left unprocessed.
        If mCancel Then
            ZipFile.Cancel = True
            Return
        End If
        'Falls Entyp ZIP oder RAR, dann durchsuchen, ansonsten das File
        Dim allDetails As New FileSearchInfo(ZipFile.OrgFilePath, GetFileName(ActEntry.FileName), ZipFileName)
        allDetails.FileLen = ActEntry.Size
        allDetails.FileChanged = ActEntry.LastWriteTime
        allDetails.FileExtension = GetFileExtension(allDetails.FileName).ToUpper
        allDetails.OriginalZipFilePath = ZipFile.OrgFilePath
        Select Case allDetails.FileExtension
            Case "G64", "Z64", "NIB", "SFX", "SDA", "ARC", "" ' GCR disk image, anderer Zip, diskimage with additional footers, self entpack-File, self entpack-dataArchiv, entpack archive, with g64 og d64 files
                ' An entry without an extension inside a ".gz" archive is the gunzipped content.
                ' The other listed types need a complete file on disk.
                Dim OrgZipFilePatz As String = GetActPath(ZipFile.OrgFilePath, ZipFile.Unpackpath, ZipFile.OrgFilePath)
                ' tar.gz file?
                If allDetails.FileExtension = "" AndAlso OrgZipFilePatz.ToUpper.EndsWith(".GZ") Then
                    'Check tar.gz archive file
                    If IsTARGZFile(ZipFile.OrgFilePath, OrgZipFilePatz) Then
                        ' A tar inside the gz is handled as a nested archive, named from the gz
                        ' file's name.
                        allDetails.FileExtension = "TAR"
                        allDetails.UnpackPath = GetOnlyFileName(GetFileName(OrgZipFilePatz))
                        allDetails.FileName = allDetails.UnpackPath
                        If ZipFile.Unpackpath <> "" Then
                            allDetails.UnpackPath = ZipFile.Unpackpath & "\" & allDetails.UnpackPath
                        End If
                        bLoadZipFile = True
                        GoTo CheckLoadZipFile
                    End If
                    ' Unzip gz, because unzip tar.gz already done a few lines before
                    allDetails.UnpackPath = allDetails.FileName
                    ' A plain gz member is named from the gz file. If that name still has no
                    ' extension, ".prg" is added so it is typed as a program, and the member is
                    ' loaded straight from the stream.
                    allDetails.FileName = GetOnlyFileName(GetFileName(OrgZipFilePatz))
                    If allDetails.UnpackPath = "" Then
                        allDetails.UnpackPath = allDetails.FileName
                    End If
                    If ZipFile.Unpackpath <> "" Then
                        allDetails.UnpackPath = ZipFile.Unpackpath & "\" & allDetails.UnpackPath
                    End If
                    If GetFileExtension(allDetails.FileName).ToUpper = "" Then
                        allDetails.FileName = allDetails.FileName & ".prg" ' add extension if gunzip file is found
                    End If
                    allDetails.UnzippedStream = EntryStream
                    LoadFile(allDetails)

                Else
                    'G64, Z64, etc
                    bLoadCompleteZip = True
                End If
                ' normal zip file
            Case Else
                'Prüfung ob Archiv make sense
                If ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO;".Contains("." & allDetails.FileExtension & ";") Then
                    ' The extension is wrapped in "." and ";" before the search, so only whole
                    ' entries match: "Z" becomes ".Z;", which is not in the list.
                    bLoadZipFile = True
                Else
                    allDetails.UnzippedStream = EntryStream
                    LoadFile(allDetails)
                    ' LoadFile sets FileID -1 for Z64-style names such as "2!GAME" whose path
                    ' equals the archive path, as for entries built here. Such files are written
                    ' to disk and queued instead.
                    If allDetails.FileID < 0 Then
                        allDetails.FileID = 0
                        bLoadCompleteZip = True ' extract complete-zip
                    End If
                End If
        End Select

CheckLoadZipFile:
        ' load zip-file only greater than 1,5 Gb int load cancel dialog
        If bLoadZipFile AndAlso allDetails.FileLen > 1500 * 1000 * 1000 Then
            ' Nested archives over 1,500,000,000 bytes ask first. No skips the archive, Cancel
            ' stops the current archive, and Yes extracts it to disk instead of reading it in
            ' memory.
            RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Die Datei '@1' hat eine Größe von", GetActPath(allDetails), False) & " " & Math.Round(allDetails.FileLen / (1024 * 1024), 1) & " Mb." & vbCrLf & vbCrLf & TranslateText("Soll die Datei entpackt werden?"), 0, ImportMessageTyp.Msg_MsgBox_YesNoCancel))
            Select Case UnzipUserAnswer
                Case DialogResult.No
                    Exit Sub
                Case DialogResult.Cancel
                    ZipFile.Cancel = True
                    Exit Sub
                Case DialogResult.Yes
                    If ZipFileName IsNot Nothing Then
                        allDetails.UnpackPath = GetFileName(ZipFileName)
                        If ZipFile.Unpackpath <> "" Then
                            allDetails.UnpackPath = ZipFile.Unpackpath & "\" & allDetails.UnpackPath
                        End If
                    End If
                    bLoadCompleteZip = True
                    RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Bitte haben Sie einen Moment Geduld..."), 0, ImportMessageTyp.Msg_Text))
            End Select
        End If

        ' Complete Zip 
        If bLoadCompleteZip Then
            Dim tTempPath As String
            ' All entries of the same archive share this folder through FolderAndOrgFiles.
            tTempPath = CreateZipTempFolder(ZipFile.OrgFilePath, ZipFile.Unpackpath, Config("TempPath").Value)
            If tTempPath <> "" Then
                allDetails.Path = tTempPath & "\" & allDetails.FileName
                Try
                    ' A nested archive whose in-memory stream is empty is extracted by the entry
                    ' itself; otherwise the buffered stream is copied from its start.
                    If bLoadZipFile AndAlso EntryStream.Length = 0 Then
                        ActEntry.Extract(allDetails.Path, False)
                    Else
                        Using MyWrite As System.IO.FileStream = System.IO.File.Open(allDetails.Path, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                            EntryStream.Position = 0
                            EntryStream.CopyTo(MyWrite)
                        End Using
                    End If
                    If bLoadZipFile Then
                        TempCreatedD64orPRGCol.Add(allDetails.OriginalZipFilePath.ToUpper & "\" & allDetails.UnpackPath.ToUpper, allDetails.Path)
                    Else
                        If IsNothing(ZipFile.TodoUnzippedTempFiles) Then
                            ZipFile.TodoUnzippedTempFiles = New List(Of FileSearchInfo)
                        End If
                        ZipFile.TodoUnzippedTempFiles.Add(allDetails)
                    End If
                Catch myError As Exception
                    ShowError("Fehler '@1' beim Entpacken: ", myError.Message, GetActPathWithSize(allDetails))
                End Try
            End If
        End If
        If bLoadZipFile Then
            RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Entpacke Archiv: ") & GetActPath(allDetails) & " (" & GetFileSize(allDetails.FileLen, 0) & ")", FileType.ARC, ImportMessageTyp.Msg_Path))
            EntryStream.Position = 0
            Try
                Dim ZipInZipFile As ArchiveFile
                ' When the nested archive was written to disk, it is read from that file instead
                ' of from memory.
                If bLoadCompleteZip Then EntryStream = New System.IO.FileStream(allDetails.Path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                ZipInZipFile = New ArchiveFile(EntryStream, New SevenZip.MainZipFile With {.OrgFilePath = allDetails.OriginalZipFilePath, .TempPath = "", .Unpackpath = allDetails.UnpackPath}, Config("ToolPath").Value.ToString & "7z.dll")

                ' The handler is attached only for the synchronous ExtractToStream call and
                ' detached afterwards.
                MsgStart = SetStatusBar(ZipInZipFile)
                ' Extract in Zip-in-Zip recursive function 
                AddHandler ZipInZipFile.CallBack, New ArchiveFile.MemoryExt(AddressOf SevenZipCallBack)
                ZipInZipFile.ExtractToStream()
                RemoveHandler ZipInZipFile.CallBack, New ArchiveFile.MemoryExt(AddressOf SevenZipCallBack)

                ' Queued files are loaded once this nested archive is done. If there are more than
                ' 10, a progress bar is shown and updated every count/100 files, but at least
                ' every 10.
                If Not IsNothing(ZipInZipFile.zipFileEntry.TodoUnzippedTempFiles) Then
                    With ZipInZipFile.zipFileEntry.TodoUnzippedTempFiles
                        Dim iCount As Integer = .Count
                        Dim Counter As Integer, iLimit As Integer
                        If iCount > 10 Then
                            iLimit = iCount / 100
                            If iLimit < 10 Then iLimit = 10
                            RaiseEvent ImportMessage(New ImportMsgEvent(iCount.ToString, FileType.ARC, ImportMessageTyp.Msg_Unzip_Start))
                        End If
                        For x = 0 To .Count - 1
                            If mCancel Then Exit For
                            LoadFile(.Item(x))
                            If iCount > 10 Then
                                Counter += 1
                                If Counter Mod iLimit = 0 Then
                                    RaiseEvent ImportMessage(New ImportMsgEvent(Counter.ToString, FileType.ARC, ImportMessageTyp.Msg_Unzip_Value))
                                End If
                            End If
                        Next
                    End With
                End If

                ZipInZipFile.Dispose()
                EntryStream.Dispose()
                ' Exit Sub still runs Finally, which closes the progress bar when one was started.
                Exit Sub

            Catch myError As Exception
                ShowError("Fehler '@1' beim Entpacken: ", myError.Message, GetActPathWithSize(allDetails))
            Finally
                ' A start message carrying "0" ends the bar.
                If MsgStart Then RaiseEvent ImportMessage(New ImportMsgEvent("0", 0, ImportMessageTyp.Msg_Unzip_Start))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets the cancel flag and kills any tool process still running. Errors from Kill are ignored,
    ''' because a process can end between the check and the call.
    ''' </summary>
    Public Sub CancelProcess()
        ' Cancel backgroundworker event
        mCancel = True
        Try
            If Not (IsNothing(ExternalProcess) OrElse ExternalProcess.HasExited) Then
                ExternalProcess.Kill()
            End If
            If Not (IsNothing(UnzipProcess) OrElse UnzipProcess.HasExited) Then
                UnzipProcess.Kill()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Opens the file, or reuses the archive member's stream, and compares its first bytes with
    ''' tHeader. Each byte is upper-cased before the comparison, so tHeader must be given in upper
    ''' case. On a match, the open stream is returned positioned after the header and the caller
    ''' must close it. On a mismatch, the error is reported, the stream is closed and Nothing is
    ''' returned.
    ''' </summary>
    Private Function CheckFileHeader(ImageFile As FileSearchInfo, tHeader As String) As System.IO.Stream
        Dim _HeadAsByteArray(tHeader.Length - 1) As Byte, _ReadStream As IO.Stream, _HeaderOkay As Boolean = True
        Try
            If IsNothing(ImageFile.UnzippedStream) Then
                _ReadStream = System.IO.File.Open(ImageFile.Path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Else
                _ReadStream = ImageFile.UnzippedStream
            End If
            If tHeader <> "" Then
                _ReadStream.Position = 0
                _ReadStream.Read(_HeadAsByteArray, 0, tHeader.Length)
                For i = 0 To tHeader.Length - 1
                    ' For example, "c64" in the file matches the header "C64".
                    If Convert.ToChar(_HeadAsByteArray(i)).ToString.ToUpper <> tHeader.Substring(i, 1) Then
                        _HeaderOkay = False
                        Exit For
                    End If
                Next
                If _HeaderOkay Then
                    Return _ReadStream
                Else
                    ShowError("Fehlerhafter Dateiheader: ", "", GetActPathWithSize(ImageFile))
                    _ReadStream.Close()
                End If
            End If

        Catch myError As Exception
            ShowError("Fehler '@1' beim Importieren: ", myError.Message, GetActPathWithSize(ImageFile))
        End Try
    End Function

    ''' <summary>
    ''' Takes the eight-character binary text from convDecToBin and reads its last three characters
    ''' as a decimal number. "010" becomes 10 and means PRG; "001" means SEQ, "100" REL, "011" USR
    ''' and "000" DEL; anything else gives "???". A "1" as the second character adds "&lt;": 194
    ''' gives "11000010", hence "PRG&lt;".
    ''' </summary>
    Private Function GetC64FileType(tFile As String) As String
        Dim _C64ExtensionType As Integer = Right(tFile, 3)
        Select Case _C64ExtensionType
            Case 10 : GetC64FileType = C64ProgramExtension
            Case 1 : GetC64FileType = "SEQ"
            Case 100 : GetC64FileType = "REL"
            Case 11 : GetC64FileType = "USR"
            Case 0 : GetC64FileType = "DEL"
            Case Else : GetC64FileType = "???"
        End Select
        If Mid(tFile, 2, 1) = "1" Then GetC64FileType = GetC64FileType & "<"
    End Function

    ''' <summary>
    ''' Returns TempPath plus "F", a counter that only grows, and the extension; the third call with
    ''' "D64" gives "...\F3.D64".
    ''' </summary>
    Public Function CreateTempFileName(tExtension As String) As String
        mTempFileID += 1
        Return QualifyPath(Config("TempPath").Value) & "F" & mTempFileID.ToString & "." & tExtension
    End Function

    Private Function ParseUnpackpathAndExtractFile(OriginalZipFilePath As String, UnpackPath As String, tShowErrorMsgBox As String) As String
        ' Unzip as needed
        Dim OrgFilePath As String = (OriginalZipFilePath & "\" & UnpackPath).ToUpper ' With the Original-Filename, if more than one zip used
        Dim Index As Integer, TempFilePath As String, TempOrgZipFilePath As String = ""
        Dim lGlobalUnpackPath As String = "", lUnpackPath As String = "", lNextUnPackPath As String
        Dim lTempZipPath As String = "", NewDirName As String = "", NewZipPath As String
        ' For "C:\x\games.zip" with the unpack path "disk.rar\a.d64", the parts are "games.zip",
        ' "disk.rar" and "a.d64".
        Dim Dateien() As String = Split(GetFileName(OriginalZipFilePath) & "\" & UnpackPath, "\")

        ' Complete path already exists in memory-collection?
        If FolderAndOrgFiles.ContainsKey(OrgFilePath) Then
            ' The whole chain was extracted before.
            Return FolderAndOrgFiles.Item(OrgFilePath).ToString
        End If
        ' Without 7z.exe nothing is extracted and the result stays empty.
        If Not Exist7z(tShowErrorMsgBox) Then Exit Function

        'Complete path needed
        For Index = 0 To Dateien.Length - 1
            ' Parts without an archive extension, such as plain folders, only grow
            ' lGlobalUnpackPath. They are extracted together with the next file in a single 7z
            ' call, for example "FOLDER\X.D64". The names keep their case, in which the file
            ' extracted is found where file names are case-sensitive.
            TempFilePath = Dateien(Index)
            If Index = 0 Then
                OrgFilePath = OriginalZipFilePath
            Else
                OrgFilePath = OrgFilePath & "\" & Dateien(Index)
            End If
            lNextUnPackPath = lGlobalUnpackPath
            If lGlobalUnpackPath = "" Then
                lGlobalUnpackPath = TempFilePath
            Else
                lGlobalUnpackPath = lGlobalUnpackPath & "\" & TempFilePath
            End If
            ' The last part is extracted from the current archive unless it is already on disk. A
            ' failed 7z run still counts as success when CheckPartRARFile finds the file of a
            ' multi-part RAR in place.
            If Index = Dateien.Length - 1 Then
                'End of Unpack file exists? 
                If Not (FileExists(lTempZipPath & "\" & lGlobalUnpackPath)) Then
                    If Not (UnzipFile(lUnpackPath, lGlobalUnpackPath, lTempZipPath) OrElse CheckPartRARFile(lUnpackPath, lGlobalUnpackPath, lTempZipPath)) Then
                        Return "" ' aktuelle Archiv konnte nicht entpackt werden
                    End If
                End If

                lTempZipPath = lTempZipPath & "\" & lGlobalUnpackPath

                ' Check next files here for renaming gunzipped files
                Dim _Extension As String = GetFileExtension(TempFilePath)
                ' A file without an extension from a .gz archive is renamed with the extension of
                ' the gz name. "tune.prg.gz" gives ".prg", and "demo.gz", which has none, also
                ' gets ".prg".
                If _Extension = "" AndAlso Dateien(Index - 1).ToUpper.EndsWith(".GZ") Then
                    ' Filename kann . enthalten und würde zu falscher Extension und dadurch zu falschem Filetype führen
                    Dim _CheckEndFilename As String = Dateien(Index - 1).Substring(0, Dateien(Index - 1).Length - 3)
                    Dim _FileClass As String = "." & GetFileExtension(_CheckEndFilename)
                    If _FileClass = "." Then _FileClass = ".prg"
                    Try
                        My.Computer.FileSystem.RenameFile(lTempZipPath, TempFilePath & _FileClass)
                        lTempZipPath = lTempZipPath & _FileClass
                    Catch myException As Exception

                        Return ""
                    End Try
                End If
                FolderAndOrgFiles.Add(OrgFilePath.ToUpper, lTempZipPath)
            Else 'Falls Temp-Zip Path vorhanden is, dann den holen und immer connectet anzeigen
                Dim _ArchivExtension As String = GetFileExtension(TempFilePath).ToUpper
                ' For archive parts, the folder that the next level goes into is found or created,
                ' and the archive itself becomes the source for the next part.
                If _ArchivExtension <> "" AndAlso ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO".Contains(_ArchivExtension) Then ' Temp-Org Path already exists during an file-import
                    If Index = 0 Then
                        TempOrgZipFilePath = OriginalZipFilePath
                    Else

                        ' A nested archive sits in the current temp folder, under the path
                        ' collected since the previous archive.
                        TempOrgZipFilePath = lTempZipPath & "\" & lGlobalUnpackPath
                    End If

                    OrgFilePath = OrgFilePath.ToUpper
                    ' A recorded folder is reused at the top level, or deeper down when the nested
                    ' archive file itself was already extracted.
                    Dim IsUnPackFolderUsed As Boolean = FolderAndOrgFiles.ContainsKey(OrgFilePath)
                    'She File exist, no unpack use it before
                    If IsUnPackFolderUsed AndAlso (Index = 0 OrElse TempCreatedD64orPRGCol.ContainsKey(OrgFilePath)) Then
                        lTempZipPath = FolderAndOrgFiles.Item(OrgFilePath).ToString
                    Else
                        ' The nested archive file is extracted from its parent archive and then
                        ' recorded, so it is not extracted again.
                        If lUnpackPath <> "" AndAlso Not TempCreatedD64orPRGCol.Contains(OrgFilePath) Then

                            RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Entpacke Archiv: ") & OrgFilePath, 0, ImportMessageTyp.Msg_Path))

                            If Not (UnzipFile(lUnpackPath, lGlobalUnpackPath, lTempZipPath) OrElse CheckPartRARFile(lUnpackPath, lGlobalUnpackPath, lTempZipPath)) Then
                                Return "" ' die Gesamt-Datei konnte nicht entpackt werden
                            End If
                            TempCreatedD64orPRGCol.Add(OrgFilePath, TempOrgZipFilePath)
                        End If
                        'next zipfile not exist?
                        If Not IsUnPackFolderUsed Then
                            ' Creates a new folder named "S" plus the counter ("S5" when the
                            ' counter stood at 4), under the current temp folder and below the
                            ' plain folders that lead to the archive.
                            mTempDirCounter += 1
                            'UnZip not exist, create new file
                            NewDirName = "S" & mTempDirCounter
                            ' Copy file to temp-path
                            If lTempZipPath = "" Then lTempZipPath = Config("TempPath").Value
                            If Not lTempZipPath.EndsWith("\") Then lTempZipPath &= "\"
                            NewZipPath = lTempZipPath & IIf(lGlobalUnpackPath = TempFilePath, NewDirName, lNextUnPackPath & "\" & NewDirName)
                            System.IO.Directory.CreateDirectory(NewZipPath)
                            FolderAndOrgFiles.Add(OrgFilePath.ToUpper, NewZipPath)
                            lTempZipPath = NewZipPath
                        End If
                    End If
                    ' The next part is extracted from this archive, and its relative path starts
                    ' over.
                    lUnpackPath = TempOrgZipFilePath
                    lGlobalUnpackPath = ""
                End If

            End If
        Next
        ParseUnpackpathAndExtractFile = lTempZipPath
        System.Threading.Thread.Sleep(200)
    End Function

    ''' <summary>
    ''' Returns the path of a file holding one program. Single-file types return their own path, T64
    ''' programs are cut out of the tape image, and programs in disk images are read with c1541.exe.
    ''' With ExtractPath empty, the result goes to "e&lt;ID&gt;.prg" in TempPath and is cached under
    ''' that name. Otherwise it goes into ExtractPath under a filtered program name, which is also
    ''' returned through tProgName. Failures show a message box in temp mode and an import error
    ''' otherwise.
    ''' </summary>
    Public Function ExtractPRG(ByVal ActFile As FileSearchInfo, ByRef tProgName As String, ByVal tExt As String, ByVal iIndex As Integer, ByVal iC64ID As Integer, ByVal ExtractPath As String) As String
        Dim FilteredProgname As String = ""
        Dim ActoinReadSTR As String, tmpSrcFile As String, tResultFile As String, Result As String = ""
        tResultFile = "e" & iC64ID.ToString & ".prg"
        tmpSrcFile = Config("TempPath").Value & tResultFile
        Dim bByteArray() As Byte
        If ExtractPath <> "" Then
            Dim _TempBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(tProgName)
            ' Bytes 32–62 and 64–93 are kept and all others become "_". The ASCII encoding turns
            ' non-ASCII characters into "?" (63), so they become "_" as well, as do lower-case
            ' letters: "game" turns into "____".
            For i = 0 To _TempBytes.Length - 1
                ' C64 Ascii-letter
                If (_TempBytes(i) >= 32 AndAlso _TempBytes(i) <= 62) OrElse (_TempBytes(i) >= 64 AndAlso _TempBytes(i) <= 93) Then
                    FilteredProgname &= tProgName.Substring(i, 1)
                Else
                    FilteredProgname &= "_"
                End If
            Next

            ' A name with no characters falls back to the temp file name.
            If FilteredProgname.Length = 0 Then FilteredProgname = tResultFile

            ' Characters not allowed in Windows file names become "_" in the name and are removed
            ' from the extension.
            tResultFile = Regex.Replace(FilteredProgname, "[\\/:?*^""<>|]", "_") ' convert invalid char on other Rest "_"
            tExt = Regex.Replace(tExt, "[\\/:?*^""<>|]", "") ' convert invalid char on other Rest only ""
            tmpSrcFile = ExtractPath & tResultFile & "." & tExt.ToLower
        End If
        ' Only temp extractions are cached; explicit exports are written every time.
        If ExtractPath = "" AndAlso TempCreatedD64orPRGCol.ContainsKey(tResultFile) Then
            'Exist file
            Return TempCreatedD64orPRGCol.Item(tResultFile).ToString
        Else
            Select Case ActFile.FileTyp
                Case FileType.PRG, FileType.P00, FileType.TAP, FileType.CRT, FileType.VSF, FileType.VFL ' weil diese Dateien schon eigene sind
                    Return ActFile.Path
                Case FileType.T64
                    Dim SrcByte As Integer
                    Dim iSize As Integer = -1
                    Try
                        Using SrcReadStream As System.IO.FileStream = System.IO.File.Open(ActFile.Path, System.IO.FileMode.Open, System.IO.FileAccess.Read, FileShare.ReadWrite)
                            With SrcReadStream
                                Dim iDirectoryNumbers As Integer
                                Dim iStart(), iEnd() As Integer
                                Dim iEndAddress(), iStartAddress() As Integer
                                ' In the T64 header, the entry count is a little-endian word at
                                ' offset 36, limited to 100. Entries are 32 bytes each, starting
                                ' at offset 64.
                                .Seek(36, SeekOrigin.Begin)
                                iDirectoryNumbers = .ReadByte
                                iDirectoryNumbers = .ReadByte * 256 + iDirectoryNumbers
                                If iDirectoryNumbers > 100 Then iDirectoryNumbers = 100 'security for raise operator
                                ReDim iStart(iDirectoryNumbers)
                                ReDim iEnd(iDirectoryNumbers)
                                ReDim iEndAddress(iDirectoryNumbers)
                                ReDim iStartAddress(iDirectoryNumbers)
                                For x = 0 To iDirectoryNumbers - 1
                                    .Seek(64 + (x * 32), SeekOrigin.Begin)
                                    SrcByte = .ReadByte
                                    ' Entries whose first byte is 0 are skipped.
                                    If SrcByte Then
                                        .ReadByte() '1
                                        ' The two bytes at entry offsets 2 and 3 become the first
                                        ' two bytes of the output, ahead of the program data.
                                        iStartAddress(x) = .ReadByte() '2
                                        iEndAddress(x) = .ReadByte() '3
                                        .Seek(4, SeekOrigin.Current)
                                        'Adress-Pointer in Datei
                                        iStart(x) = .ReadByte
                                        ' The four bytes at entry offset 8 form the little-endian
                                        ' file offset of the entry's data.
                                        iStart(x) = .ReadByte * 256 + iStart(x)
                                        iStart(x) = .ReadByte * 256 * 256 + iStart(x)
                                        iStart(x) = .ReadByte * 256 * 256 * 256 + iStart(x)
                                        Dim tProgName2 As String = ""
                                        ' iEnd holds a rank in file order: the new entry counts
                                        ' the earlier ones before it and moves those after it up
                                        ' one. Entry x's data then ends where the entry ranked
                                        ' iEnd(x) + 1 starts.
                                        iEnd(x) = 0
                                        For y = 0 To x - 1
                                            If iStart(y) > iStart(x) Then iEnd(y) += 1 Else iEnd(x) += 1
                                        Next
                                        .Seek(4, SeekOrigin.Current)
                                        For y = (80 + (x * 32)) To (80 + (x * 32)) + 15
                                            SrcByte = .ReadByte
                                            If SrcByte = 0 Then Exit For
                                            tProgName2 &= Convert.ToChar(SrcByte).ToString
                                        Next
                                        ' Names are compared after trimming trailing blanks. iSize
                                        ' holds the index of the last matching entry, or -1 when
                                        ' none matched.
                                        If tProgName = RTrim(tProgName2) Then
                                            iSize = x
                                        End If
                                    End If

                                Next
                                If iSize >= 0 Then
                                    ' Sentinel slot: rank iDirectoryNumbers starts at the end of
                                    ' the file, so the last entry in file order ends there.
                                    iStart(iDirectoryNumbers) = FileIO.FileSystem.GetFileInfo(ActFile.Path).Length
                                    iEnd(iDirectoryNumbers) = iDirectoryNumbers
                                    For x = 0 To iDirectoryNumbers - 1
                                        For y = 0 To iDirectoryNumbers
                                            ' Entry x's data runs up to the start of the entry
                                            ' ranked one higher. With starts of 1000, 500 and 2000
                                            ' the ranks are 1, 0 and 2, so entry 0 has 2000 - 1000
                                            ' = 1000 bytes.
                                            If x = iSize AndAlso iEnd(x) = iEnd(y) - 1 Then
                                                Dim iLen As Integer = iStart(y) - iStart(x)
                                                .Seek(iStart(x), SeekOrigin.Begin)
                                                ' The array holds iLen + 2 bytes: the two address
                                                ' bytes plus the data.
                                                ReDim bByteArray(iLen + 1)
                                                bByteArray(0) = iStartAddress(x)
                                                bByteArray(1) = iEndAddress(x)
                                                .Read(bByteArray, 2, iLen)
                                                Exit For
                                            End If
                                        Next
                                    Next
                                End If
                            End With
                        End Using

                        ' If no name matched, nothing is written and the method returns Nothing
                        ' without a message.
                        If iSize >= 0 Then
                            Using WriteHandle As System.IO.FileStream = System.IO.File.Open(tmpSrcFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                                WriteHandle.Write(bByteArray, 0, bByteArray.Length)
                            End Using
                            If ExtractPath = "" Then
                                'Add file as buffer
                                TempCreatedD64orPRGCol.Add(tResultFile, tmpSrcFile)
                            Else
                                tProgName = FilteredProgname
                            End If
                            Return tmpSrcFile
                        End If
                    Catch myError As Exception
                        Result = myError.Message
                    End Try

                Case Else
                    'Extension for file-extract
                    If tExt.StartsWith("REL") Then
                        ' c1541 type suffix: REL gives ",l", SEQ gives ",s", and everything else
                        ' gives ",p".
                        tExt = ",l"
                    ElseIf tExt.StartsWith("SEQ") Then
                        tExt = ",s"
                    Else
                        tExt = ",p"
                    End If
                    ' Filename correct convert
                    If ExistC1541() Then
                        ' A leading "-", "!" or "$" turns every occurrence of that character in
                        ' the name into the "?" wildcard, so "-A-B" becomes "?A?B". A leading "*"
                        ' changes only itself.
                        If tProgName.StartsWith("-") Then
                            tProgName = tProgName.Replace("-", "?")
                        ElseIf tProgName.StartsWith("!") Then
                            tProgName = tProgName.Replace("!", "?")
                        ElseIf tProgName.StartsWith("$") Then
                            tProgName = tProgName.Replace("$", "?")
                        ElseIf tProgName.StartsWith("*") Then
                            If tProgName.Length = 1 Then
                                tProgName = "?"
                            Else
                                tProgName = "?" & tProgName.Substring(1, tProgName.Length - 1)
                            End If
                        End If
                        ' Colons are also replaced by "?". The name is lower-cased below before it
                        ' is passed to the tool.
                        If tProgName.Contains(":") Then
                            tProgName = tProgName.Replace(":", "?")
                        End If
                        ' A quote would end the quoted argument, so there it is matched by '?'.
                        ActoinReadSTR = " -attach """ & ActFile.Path & """ -read """ & tProgName.ToLower.Replace("""", "?") & tExt & """ """ & tmpSrcFile & """"
                        ' On failure the program name is reported.
                        If StartProcess(ExternalProcess, C1541_Path, ActoinReadSTR) <> 0 OrElse Not FileExists(tmpSrcFile) Then
                            Result = tProgName
                        Else
                            If ExtractPath = "" Then
                                'Add file as buffer
                                TempCreatedD64orPRGCol.Add(tResultFile, tmpSrcFile)
                            Else
                                tProgName = FilteredProgname
                            End If
                            Return tmpSrcFile
                        End If
                    End If

            End Select
            If Result <> "" Then
                If ExtractPath = "" Then
                    MessageBox.Show(TranslateText("Datei konnte nicht erstellt werden: ") & Result, AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    ShowError("Error '@1' to load file: ", Result, GetActPath(ActFile))
                End If
            End If
        End If


    End Function

    ''' <summary>
    ''' Lets a failed extraction count as success for multi-part RAR archives. The name must end in
    ''' "RAR", contain ".PART" and have a digit five characters from the end, as in
    ''' "GAMES.PART1.RAR", and the expected file must exist in the temp path.
    ''' </summary>
    Private Function CheckPartRARFile(ArchivFile As String, ActUnpackedPath As String, TempPath As String) As Boolean
        'Supports Multi-Part-RAR-Files
        CheckPartRARFile = False
        Dim _UpdateArchivFileName As String = ArchivFile.ToUpper
        If _UpdateArchivFileName.EndsWith("RAR") AndAlso IsNumeric(_UpdateArchivFileName.Substring(_UpdateArchivFileName.Length - 5, 1)) AndAlso _
            _UpdateArchivFileName.Contains(".PART") AndAlso FileExists(TempPath & "\" & ActUnpackedPath) Then
            Return True
        End If
    End Function
    ''' <summary>
    ''' Eight digits, so that the first is the "closed" bit: 130 gives "10000010", and 2 gives
    ''' "00000010".
    ''' </summary>
    Private Function convDecToBin(ByVal curNumber As Integer) As String
        convDecToBin = Convert.ToString(curNumber, 2).PadLeft(8, "0"c)
    End Function

    ''' <summary>
    ''' Loads the counts and highest IDs of C64Files, MainFiles and History over a separate
    ''' connection. For an empty table Max(ID) gives NULL, which is not numeric, so the maximum
    ''' becomes 0 and the first row gets ID 1.
    ''' </summary>
    Public Sub CountFiles()
        Dim _count As Object
        Try
            Using _cnn As New SQLiteConnection(mDBConnectString)
                _cnn.Open()
                Dim cmdSqlite As New SQLiteCommand("Select Count(*) From C64Files", _cnn)
                C64Count = cmdSqlite.ExecuteScalar
                cmdSqlite.CommandText = "Select Max(ID) From C64Files"
                _count = cmdSqlite.ExecuteScalar
                If IsNumeric(_count) Then MaxC64FileID = _count Else MaxC64FileID = 0
                cmdSqlite.CommandText = "Select Count(*) From MainFiles"
                MainFilesCount = cmdSqlite.ExecuteScalar
                cmdSqlite.CommandText = "Select Max(ID) From MainFiles"
                _count = cmdSqlite.ExecuteScalar
                If IsNumeric(_count) Then MaxMainFileID = _count Else MaxMainFileID = 0
                CountHistoryFiles(cmdSqlite)
                cmdSqlite.CommandText = "Select Max(ID) From History"
                _count = cmdSqlite.ExecuteScalar
                If IsNumeric(_count) Then mMaxHistoryID = _count Else mMaxHistoryID = 0
                cmdSqlite.Dispose()
            End Using
        Catch myError As SQLiteException
            MsgBox("CountFiles-Error: " & myError.ToString, MsgBoxStyle.Critical, Nothing)
            ' After a failure the import has no connection string.
            mDBConnectString = ""
        End Try
    End Sub

    ''' <summary>
    ''' Uses the caller's command and connection, and sets only the history count.
    ''' </summary>
    Public Sub CountHistoryFiles(Command As SQLiteCommand)
        Command.CommandText = "Select Count(*) From History"
        mHistoryCount = Command.ExecuteScalar
    End Sub

    ''' <summary>
    ''' Checks for 7z.exe on every call. A missing tool is reported by a message box with
    ''' tShowErrorMsgBox as its caption, or otherwise by an event; LoadFile caches the result for
    ''' each import.
    ''' </summary>
    Friend Function Exist7z(tShowErrorMsgBox As String) As Boolean
        Dim ProgramPath As String = Config("ToolPath").Value.ToString & "7z.exe"

        Exist7z = FileExists(ProgramPath)
        If Not Exist7z Then
            Dim ErrorStr = TranslateText("Entpacker-Programm") & ". " & TranslateText("Datei nicht gefunden: ") & ProgramPath
            If tShowErrorMsgBox <> "" Then
                MessageBox.Show(ErrorStr, tShowErrorMsgBox, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                RaiseEvent ImportMessage(New ImportMsgEvent(ErrorStr, ICON_Error, ImportMessageTyp.Msg_MsgBox_OKCancel))
            End If
        End If
    End Function

    Friend Function C1541_Path() As String
        Dim ProgramPath As String = Config("ToolPath").Value & "c1541.exe"

        Return ProgramPath
    End Function

    ''' <summary>
    ''' c1541.exe is looked up once per import; InitImport clears the cached answer.
    ''' </summary>
    Friend Function ExistC1541() As Boolean

        If IsNothing(mC1541ExeExist) Then
            mC1541ExeExist = FileExistsMsg(C1541_Path(), AppName)
        End If
        Return mC1541ExeExist
    End Function

    ''' <summary>
    ''' The DMExe tool is looked up once per import in the same way.
    ''' </summary>
    Friend Function ExistDM() As Boolean

        If IsNothing(mDMExeExist) Then
            mDMExeExist = FileExistsMsg(DMExe_Path(), AppName)
        End If
        Return mDMExeExist
    End Function

    ''' <summary>
    ''' Builds the cache key from the upper-cased original path and unpack path, for example
    ''' "C:\A.ZIP\DISK.G64".
    ''' </summary>
    Friend Function ExistD64TempFile(OrgPath As String, Unpackpath As String, Optional DeleteTempFileIfExist As Boolean = False) As String
        Dim File As String = OrgPath.ToUpper
        If Unpackpath <> "" Then File &= "\" & Unpackpath.ToUpper()
        Return ExistD64TempFile(File, DeleteTempFileIfExist)
    End Function

    ''' <summary>
    ''' With DeleteTempFileIfExist, an existing entry is removed and "" is returned so the caller
    ''' converts again; the temp file itself stays on disk.
    ''' </summary>
    Friend Function ExistD64TempFile(OrgFilePath As String, Optional DeleteTempFileIfExist As Boolean = False) As String
        If TempCreatedD64orPRGCol.ContainsKey(OrgFilePath) Then
            If DeleteTempFileIfExist Then
                TempCreatedD64orPRGCol.Remove(OrgFilePath)
                Return ""
            End If
            Return TempCreatedD64orPRGCol.Item(OrgFilePath).ToString
        End If
        Return ""
    End Function
    ''' <param name="OrgPath">Orginal path to file without unpack path</param>
    ''' <param name="Unpackpath">Unpack path to file</param>
    ''' <param name="iFiletyp">Filetype as it can be expected to find already existing d64 temp files</param>
    ''' <param name="DeleteTempFileIfExist">Delete start File automatical if file exist</param>
    ''' <returns>Returns complete existing temp file for unpackpath files or d64 created temp file</returns>
    Friend Function UnpackFileOrD64CreatedTempPath(OrgPath As String, Unpackpath As String, iFiletyp As FileType, Optional DeleteTempFileIfExist As Boolean = False) As String
        ' A G64 refresh drops its cached entry and returns "", which forces a new extraction.
        If iFiletyp = FileType.G64 AndAlso DeleteTempFileIfExist Then
            ' Starting convert of file, so delete maybye created temp files
            Return ExistD64TempFile(OrgPath, Unpackpath, DeleteTempFileIfExist)
        End If
        Select Case iFiletyp
            Case FileType.LNX, FileType.Z64, FileType.NIB, _
                    FileType.SFX, FileType.SDA, FileType.ARC 'these File types are convert into a temporary D64
                'File exists that can be unpacked in a d64, the Temp d64-file as param "OrgFile"
                Return ExistD64TempFile(OrgPath, Unpackpath, DeleteTempFileIfExist)
                ' others are uncompressed by 7z.exe
        End Select
        'end file already exist?, send "orgfilepath \ unpackpath"
        Dim FileName As String = OrgPath & "\" & Unpackpath
        If FolderAndOrgFiles.ContainsKey(FileName.ToUpper) Then
            'unpacked
            Return FolderAndOrgFiles.Item(FileName.ToUpper).ToString
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Extracts FileToExtract from an archive into Destination, or the whole archive when
    ''' FileToExtract is empty, and returns True on success. Files ending in ".tar.gz" go through
    ''' ArchiveFile's tar extraction; everything else goes through 7z.exe, where success means exit
    ''' code 0.
    ''' </summary>
    Private Function UnzipFile(ByVal ArchivFile As String, ByVal FileToExtract As String, ByVal Destination As String) As Boolean
        Dim Argumente As String

        '7z can't extract tar.gz
        If ArchivFile.ToUpper.EndsWith("TAR.GZ") Then
            Try
                Using _Archive As New ArchiveFile(New SevenZip.MainZipFile With {.OrgFilePath = ArchivFile, .TempPath = "", .Unpackpath = ""}, Config("ToolPath").Value.ToString & "7z.dll")
                    Return _Archive.ExtractFileFromTarFile(FileToExtract, Destination)
                End Using
            Catch myError As Exception
                ShowError("Fehler '@1' beim Entpacken: ", myError.Message, ArchivFile & "\" & FileToExtract)
            End Try
        Else
            If FileToExtract <> "" Then
                ' 7z.exe would read a leading "-" as a switch, so it is replaced by the "?"
                ' wildcard.
                If FileToExtract.StartsWith("-") Then
                    FileToExtract = "?" & FileToExtract.Substring(1)
                End If
                FileToExtract = " """ & FileToExtract & """"
            End If
            ' "x" extracts with the archive's folders, "-p''" is passed as the password switch,
            ' and -o sets the target folder.
            Argumente = "x """ & ArchivFile & """ -p'' -o""" & Destination & """" & FileToExtract
            Return StartProcess(UnzipProcess, Config("ToolPath").Value.ToString & "7z.exe", Argumente) = 0
        End If

    End Function

    ''' <summary>
    ''' Accepts the file only when it has the "C64" header, and stores it as a single program of its
    ''' byte length.
    ''' </summary>
    Private Sub LoadC64(ByRef Actfile As FileSearchInfo)
        Dim _ReadStream As System.IO.Stream = CheckFileHeader(Actfile, "C64")
        If Not _ReadStream Is Nothing Then
            Actfile.FileTyp = FileType.C64
            Actfile.C64Extension = C64ProgramExtension
            AddFileAndGetSize(Actfile)
            _ReadStream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Checks the "C64 CARTRIDGE" header and takes the name from bytes 32–63, up to the first zero
    ''' byte. The size is the file length divided by 254.
    ''' </summary>
    Private Sub LoadCRT(ByRef ActFile As FileSearchInfo)
        Dim SrcHc, ReadChar As Integer, ImageName As String = ""
        Dim _ReadStream As System.IO.Stream = CheckFileHeader(ActFile, "C64 CARTRIDGE")
        If Not _ReadStream Is Nothing Then
            ActFile.C64FileLen = ActFile.FileLen / 254
            ActFile.FileTyp = FileType.CRT
            _ReadStream.Seek(32, SeekOrigin.Begin)
            For i = 32 To 63
                SrcHc = _ReadStream.ReadByte
                ReadChar = SrcHc
                If ReadChar = 0 Then Exit For
                ImageName &= Convert.ToChar(ReadChar).ToString
            Next
            ActFile.C64ImageName = ImageName
            ActFile.C64Extension = C64ProgramExtension
            AddFile(ActFile)
            _ReadStream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads the directory of a D64 or D71, or of a file converted to D64 (G64, NIB, Z64, SFX, SDA,
    ''' ARC), and adds it with its programs, disk name and free blocks. Only the listed D64 and D71
    ''' lengths are accepted, and a failed conversion stops the import of the file.
    ''' </summary>
    Public Sub LoadD64(ByVal ActFile As FileSearchInfo)
        'Gültige C64 Strings 
        Dim sMSG As StringBuilder = New StringBuilder
        'Unbedingt die zu entfernenden Leerstellen als Zeichen einfügen
        Dim WhiteSpaces() As Char = {Chr(160)}
        Dim ImageName As String
        Dim StrlenC64atnumber As String, ReadByte, V, X, _
        V30, V31, Tracknumber, Sektornumber, ThisFile As Integer
        Dim ReadStream As System.IO.Stream, SrcByteArray() As Byte

        Try
            Dim ProgramPath As String
            ProgramPath = ActFile.Path
            ThisFile = ActFile.FileLen

            'D64-Check
            Select Case ActFile.FileExtension
                Case "D64"
                    ActFile.FileTyp = FileType.D64
                    '174848 = 683 blocks, 175531=selten genutzt, 196608=40 Tracks
                    Select Case ThisFile
                        Case 174848, 175531, 196608, 197376 ' oder auch andere Offsetung?
                        Case Else
                            'Not supported Filesize extract
                            ShowError("Kein korrektes '@1'-File: ", "D64", GetActPathWithSize(ActFile))
                            Exit Sub
                    End Select
                ' Empty G64 and NIB files are dropped without a message.
                Case "G64"
                    ActFile.FileTyp = FileType.G64
                    If ThisFile = 0 Then Exit Sub
                    ProgramPath = ConvertG64orNibToD64(ActFile)
                    If ProgramPath = "" Then Exit Sub
                Case "D71"
                    ActFile.FileTyp = FileType.D71
                    Select Case ThisFile
                        Case 349696, 351062
                        Case Else
                            'Not supported Filesize extract
                            ShowError("Kein korrektes '@1'-File: ", "D71", GetActPathWithSize(ActFile))
                            Exit Sub
                    End Select
                Case "Z64"
                    ' All four files of a Z64 set must exist. On failure, the set's key goes into
                    ' z64LoadCol so that the other files of the set are skipped.
                    If CheckExistZ64Files(ActFile.Path, ActFile.FileName, False) Then
                        ActFile.FileTyp = FileType.Z64
                        ProgramPath = ConvertZ64ToD64(ActFile)
                        If ProgramPath = "" Then
                            ShowError("Kein korrektes '@1'-File: ", "DiskPacked ZipCode (4 file version)", GetActPath(ActFile))
                            z64LoadCol.Add("1" & ActFile.FileName.ToUpper.Substring(1), 1)
                            Exit Sub
                        End If
                    Else
                        ShowError("No 4 files: ", "", GetActPath(ActFile))
                        z64LoadCol.Add("1" & ActFile.FileName.ToUpper.Substring(1), 2)
                        Exit Sub
                    End If
                    'only first loading (default select)
                    If ActFile.FileName.Substring(0, 1) <> "1" Then
                        'if attached, then delete path to avoiding creating temporary files
                        If ActFile.UnpackPath = "" Then
                            ActFile.Path = ExtractDir(ActFile.Path) & MakeZ64FileName(ActFile.Path, 1)
                        Else
                            ActFile.UnpackPath = GetZ64FileNameInArchiv(ActFile.UnpackPath, 1)
                        End If
                    End If
                    ' The "n!" prefix is removed, so "1!GAME" is stored as "GAME". Files other
                    ' than the first were redirected to the first file's path just above.
                    ActFile.FileName = ActFile.FileName.Substring(2)
                    'Reset File Infos, because loading file should in folder and reset frfi oldtyp information
                    If GetFileExtension(ActFile.FileName) = "" Then ActFile.FileExtension = ""
                    ' The member's stream is dropped so that the converted D64 on disk is read
                    ' below.
                    If Not IsNothing(ActFile.UnzippedStream) Then
                        ActFile.UnzippedStream.Dispose()
                        ActFile.UnzippedStream = Nothing
                    End If
                Case "NIB"
                    ActFile.FileTyp = FileType.NIB
                    If ThisFile = 0 Then Exit Sub
                    ProgramPath = ConvertG64orNibToD64(ActFile)
                    If ProgramPath = "" Then Exit Sub
                ' SFX, SDA and ARC are typed by extension and converted the same way.
                Case "SFX", "SDA", "ARC"
                    Select Case ActFile.FileExtension
                        Case "SFX"
                            ActFile.FileTyp = FileType.SFX
                        Case "SDA"
                            ActFile.FileTyp = FileType.SDA
                        Case "ARC"
                            ActFile.FileTyp = FileType.ARC
                    End Select
                    ProgramPath = ConvertFileToD64(ActFile)
                    If ProgramPath = "" Then
                        ShowError("Kein korrektes '@1'-File: ", ActFile.FileExtension, GetActPath(ActFile))
                        Exit Sub
                    End If
            End Select

            ' Archive members are read from their stream; everything else is read from
            ' ProgramPath, which after a conversion is the temp D64.
            If IsNothing(ActFile.UnzippedStream) Then
                ReadStream = System.IO.File.Open(ProgramPath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Else
                ReadStream = ActFile.UnzippedStream
            End If
            'Store Block data of track 18 in DataArray
            ReDim SrcByteArray(4864)
            ' The 19 sectors starting at offset 17 × 21 × 256 = 91392 are read into a 4864-byte
            ' buffer, and every offset below lies inside this buffer.
            ReadStream.Seek(17 * 21 * 256, SeekOrigin.Begin)
            ReadStream.Read(SrcByteArray, 0, 4864)
            'Make BAM
            For i As Integer = 4 To 140 Step 4
                ' Free-block counts sit every 4 bytes from offset 4 to 140. Offset 72 = 4 × 18 is
                ' skipped, which is the entry for track 18 itself.
                If i <> 72 Then V31 += SrcByteArray(i)
            Next
            'Cells-Mem d71 bereich extra auslesen
            If ActFile.FileTyp = FileType.D71 Then
                ' For a D71, the counts at 221–255 are added, skipping 238.
                For i As Integer = 221 To 255
                    If i <> 238 Then V31 += SrcByteArray(i)
                Next
            End If
            ActFile.BlocksFree = V31


            ' The disk name is up to 16 bytes from offset 144, ending early at a quote byte;
            ' trailing Chr(160) padding is removed.
            For i As Integer = 144 To 144 + 15
                ReadByte = SrcByteArray(i)
                If ReadByte = 34 Then Exit For ' quot (") in PETSCII = 34 
                sMSG.Append(Convert.ToChar(ReadByte).ToString)
            Next
            ImageName = sMSG.ToString.TrimEnd(WhiteSpaces)
            ActFile.C64ImageName = ImageName
            ' The directory walk starts at buffer offset 256, the second sector, and X is the
            ' sector number that matches V31.
            X = 1 : V31 = 256
            For Heft = 1 To 18
                Tracknumber = 0
                ' next directory block: track and sector
                V30 = SrcByteArray(V31)
                ' The first two bytes of each directory sector give the next track and sector.
                Sektornumber = SrcByteArray(V31 + 1)
                For HD = 0 To 7
                    Dim strC64File As strC64Entry = Nothing
                    ' Tracknumber holds the 32-byte offset of the current entry within the sector.
                    Dim FileTrack As Integer = SrcByteArray(V31 + 3 + Tracknumber)
                    V = SrcByteArray(V31 + 4 + Tracknumber)
                    ReadByte = SrcByteArray(V31 + 2 + Tracknumber)
                    If ReadByte Then
                        ' A zero type byte marks an empty slot. A first binary digit of "0" adds
                        ' "*" in front, so 2 gives "00000010" and therefore "*PRG".
                        StrlenC64atnumber = convDecToBin(ReadByte)
                        If StrlenC64atnumber.Substring(0, 1) = "0" Then strC64File.tTyp = "*"
                        strC64File.tTyp &= GetC64FileType(StrlenC64atnumber)
                        sMSG.Clear()
                        For i As Integer = V31 + 5 + Tracknumber To V31 + 20 + Tracknumber
                            sMSG.Append(Convert.ToChar(SrcByteArray(i)).ToString)
                        Next
                        strC64File.sName = sMSG.ToString.TrimEnd(WhiteSpaces)
                        Dim SizeKB As Integer = SrcByteArray(V31 + 30 + Tracknumber)
                        Dim SizeHigh As Integer = SrcByteArray(V31 + 31 + Tracknumber)
                        ' The size is in blocks, low byte first.
                        strC64File.iSize = SizeHigh * 256 + SizeKB
                        If FileTrack = 0 AndAlso V = 0 AndAlso SizeKB = 0 AndAlso ReadByte = 0 AndAlso strC64File.sName.Length > 0 AndAlso strC64File.sName.Substring(0, 1) = Convert.ToChar(0).ToString Then
                            ' Mit Datum oder *Name-Start=0 then not added
                        Else
                            If IsNothing(ActFile.C64List) Then
                                ActFile.C64List = New List(Of strC64Entry)
                            End If
                            ActFile.C64List.Add(strC64File)
                        End If
                    End If
                    Tracknumber += 32
                Next HD
                ' The walk ends when the next sector is 0 or the chain leaves track 18, after at
                ' most 18 sectors.
                If Sektornumber = 0 OrElse V30 <> 18 Then Exit For
                ' The jump is relative to the current sector: going from sector 1 (offset 256) to
                ' sector 4 adds 256 × 3, giving 1024. Targets beyond the buffer end the walk.
                V31 += 256 * (Sektornumber - X)
                If V31 >= 4864 Then Exit For
                X = Sektornumber
            Next Heft
            AddFile(ActFile)
            ' Marks the Z64 set as loaded, so LoadFile skips its other three files.
            If ActFile.FileTyp = FileType.Z64 Then z64LoadCol.Add("1" & "!" & ActFile.FileName.ToUpper, 1)
            ReadStream.Close()
        Catch myError As Exception
            ShowError("Error '@1' to load file: ", myError.Message, GetActPathWithSize(ActFile))
        End Try
    End Sub
    ''' <summary>
    ''' Prepares a new import: the tools are checked again, progress-bar numbers restart, errors and
    ''' Z64 set tracking are cleared, and search mode is switched off. The temp-folder and
    ''' converted-file tables are kept.
    ''' </summary>
    Public Sub InitImport(tImportPath As String)
        mC1541ExeExist = Nothing
        mSevenZipExeExist = Nothing
        mNibconvExeExist = Nothing
        mDMExeExist = Nothing
        mStatusBarID = 0
        ErrorList.Clear()
        z64LoadCol.Clear()

        ZipExtractStarted = False
        SearchString = ""
    End Sub
    ''' <summary>
    ''' Resets the per-import state, then loads a single file with the given options.
    ''' </summary>
    Public Sub ImportOneFile(ByRef ActFile As FileSearchInfo, NewSearchOptions As ImportMods)
        InitImport(ActFile.Path)
        LoadFile(ActFile, NewSearchOptions)
    End Sub
    ''' <summary>
    ''' Stores the options used by this call and by all nested LoadFile calls for archive entries.
    ''' </summary>
    Public Sub LoadFile(ByRef ActFile As FileSearchInfo, NewSearchOptions As ImportMods)
        mSearchOptions = NewSearchOptions
        LoadFile(ActFile)
    End Sub
    ''' <summary>
    ''' Decides what happens to one file. Unknown extensions are reported and dropped, except for
    ''' Z64-style names. When CheckExtensions is on, types excluded in the settings are dropped.
    ''' Unless NoDBCheck is set, the file is looked up in MainFiles; a file that is found is
    ''' reported as unchanged or present, or is refreshed when RefreshExistingFiles allows.
    ''' Everything else goes to the reader for its type, and archives are unpacked and their entries
    ''' loaded recursively.
    ''' </summary>
    Private Sub LoadFile(ByRef ActFile As FileSearchInfo)
        'Lädt actfile und bereitet ggf. entpacken vor
        Dim RefreshFile As Boolean
        Dim ExistMainFilePathStr, ExistMainFileTypPath As String
        ExistMainFilePathStr = ""

        ' Cancel function from backgroundworker1
        If mCancel Then Exit Sub
        ' A loose file carries no archive path.
        If ActFile.UnpackPath = "" Then
            ActFile.OriginalZipFilePath = ""
        End If
        ActFile.FileExtension = GetFileExtension(ActFile.FileName).ToUpper

        Dim ActFileType As FileType = FileTypes.GetFileTypeByExtension(ActFile.FileExtension)
        If ActFile.FileID = 0 Then
            If ActFileType = 0 Then
                ' Names made of a digit followed by "!", such as "2!GAME", are treated as Z64
                ' files.
                If ActFile.FileName.Length > 1 AndAlso ActFile.FileName.Substring(1, 1) = "!" AndAlso IsNumeric(ActFile.FileName.Substring(0, 1)) Then
                    ' Check if loading filename is the same like on zip... not load twice so the Z64-Files automaticaly
                    ' check if Unpackpath files is a other zipinzip-file
                    If ActFile.OriginalZipFilePath.Length AndAlso ActFile.OriginalZipFilePath = ActFile.Path Then
                        ' -1 tells SevenZipCallBack to write this entry to disk. It is set only
                        ' while the path is still the archive itself.
                        ActFile.FileID = -1
                        Exit Sub
                    End If
                    ActFileType = FileType.Z64
                    ActFile.FileExtension = FileType.Z64.ToString
                End If
                If ActFileType <> FileType.Z64 Then
                    RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Unbekannte Dateiendung: ") & ActFile.FileName, 0, ImportMessageTyp.Msg_Error))
                    Exit Sub
                End If
            End If
            ' With CheckExtensions, types whose Import setting is off are dropped.
            If mSearchOptions And ImportMods.CheckExtensions Then
                If Not (FileTypes.GetFileProperty(ActFileType).Import) Then
                    RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Dateiendung wurde in Einstellungen ausgeschlossen: ") & ActFile.FileName, 0, ImportMessageTyp.Msg_File_NoChange))
                    Exit Sub
                End If
            End If

            ' CheckDB in ZIP and Z64
            If (mSearchOptions And ImportMods.NoDBCheck) = 0 OrElse ActFileType = FileType.Z64 Then
                'check If unpackpath Filename Is Temp added path, so Then search (Not orgname!)
                Dim _SubTempPath As String = ""
                If ActFile.UnpackPath = "" Then
                    ExistMainFilePathStr = ActFile.Path
                Else
                    ' An archive member is found by its archive path plus tUnpackPath, a loose
                    ' file by tPath alone. Single quotes are doubled for the SQL text, so
                    ' "Bob's.d64" becomes "Bob''s.d64".
                    ExistMainFilePathStr = ActFile.OriginalZipFilePath
                    'Check unpack same filename?
                    _SubTempPath = " and tUnpackPath='" & Replace(ActFile.UnpackPath, "'", "''") & "'"
                End If

                ' Z64 files are looked up under the set's first file and checked against
                ' z64LoadCol, which skips the other files of a set once one of them has been
                ' loaded.
                If ActFileType = FileType.Z64 Then
                    ExistMainFileTypPath = MakeZ64FileName(ActFile.FileName, 1)
                    If _SubTempPath = "" Then
                        ExistMainFilePathStr = ExtractDir(ExistMainFilePathStr) & ExistMainFileTypPath
                    Else
                        _SubTempPath = " and tUnpackPath='" & Replace(GetZ64FileNameInArchiv(ActFile.UnpackPath, 1), "'", "''") & "'"
                    End If
                    If z64LoadCol.ContainsKey(ExistMainFileTypPath.ToUpper) Then
                        If z64LoadCol.Item(ExistMainFileTypPath.ToUpper) = 3 Then
                            z64LoadCol.Remove(ExistMainFileTypPath.ToUpper)
                            Exit Sub
                        Else
                            z64LoadCol.Item(ExistMainFileTypPath.ToUpper) += 1
                            Exit Sub
                        End If
                    End If
                End If
                If Not RefreshFile Then
                    Using cnn As New SQLiteConnection(mDBConnectString)
                        cnn.Open()
                        Dim cmd1 As New SQLiteCommand("Select ID From MainFiles where tPath='" & Replace(ExistMainFilePathStr, "'", "''") & "'" & _SubTempPath & " LIMIT 1", cnn)
                        ' ExecuteScalar gives Nothing when no row matches, which becomes FileID 0,
                        ' meaning the file is new.
                        ActFile.FileID = cmd1.ExecuteScalar
                    End Using
                End If
            End If
        End If
        ' A non-zero FileID means the file is already stored.
        If ActFile.FileID Then
            Dim IsUpdateFile As Boolean = False
            If mSearchOptions And ImportMods.RefreshExistingFiles Then
                ' Update only zip files
                If ".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO".Contains(ActFile.FileExtension) Then
                    ' Update/Refresh files
                    If mSearchOptions And ImportMods.RefreshExistingZIPFiles Then
                        ' Refreshing an archive drops its folder entry, so the archive is
                        ' extracted again.
                        IsUpdateFile = True
                        If ActFile.UnpackPath = "" Then
                            ExistMainFilePathStr = ActFile.Path
                        Else
                            ExistMainFilePathStr = ActFile.Path & "\" & ActFile.UnpackPath
                        End If
                        ExistMainFilePathStr = ExistMainFilePathStr.ToUpper
                        If FolderAndOrgFiles.ContainsKey(ExistMainFilePathStr) Then
                            FolderAndOrgFiles.Remove(ExistMainFilePathStr)
                        End If
                    End If
                ElseIf ActFileType <> FileType.Z64 OrElse ActFile.FileName.Substring(0, 1) = "1" Then
                    ' Non-archive files (for Z64, only the set's first file) are refreshed unless
                    ' their stored change time equals the file's; both are compared as default
                    ' date strings. NoDateCheck refreshes them regardless.
                    If (mSearchOptions And ImportMods.NoDateCheck) = 0 Then
                        Dim tZipChangeDate As String
                        Using cnn As New SQLiteConnection(mDBConnectString)
                            cnn.Open()
                            tZipChangeDate = GetValue("Select tsChanged From MainFiles where ID=" & ActFile.FileID.ToString, cnn).ToString
                        End Using
                        If tZipChangeDate <> "" Then
                            If CDate(tZipChangeDate).ToString = ActFile.FileChanged.ToString Then
                                RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Datei ist unverändert: ") & ActFile.FileName, 0, ImportMessageTyp.Msg_File_NoChange))
                                Exit Sub
                            End If
                        End If

                    End If
                    IsUpdateFile = True
                End If

            End If


            ' Without a refresh, the file is only reported as present. Other files of a Z64 set
            ' stay silent unless AddAllFileTypes is set and the file is loose.
            If Not IsUpdateFile Then
                If ActFileType <> FileType.Z64 OrElse (ActFileType = FileType.Z64 AndAlso (ActFile.FileName.Substring(0, 1) = "1" OrElse ((mSearchOptions And ImportMods.AddAllFileTypes) <> 0 AndAlso ActFile.UnpackPath = ""))) Then
                    RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Datei ist schon vorhanden: ") & ActFile.FileName, 0, ImportMessageTyp.Msg_Text))
                End If
                Exit Sub
            End If
        End If
        Select Case ActFileType
            Case FileType.D64, FileType.D71, FileType.G64
                LoadD64(ActFile)
            Case FileType.CRT
                LoadCRT(ActFile)
            Case FileType.P00
                LoadP00(ActFile)
            Case FileType.PRG
                LoadPRG(ActFile)
            Case FileType.T64
                LoadT64(ActFile)
            Case FileType.TAP
                LoadTAP(ActFile)
            Case FileType.TXT, FileType.NFO, FileType.DIZ
                LoadTXT(ActFile)
            Case FileType.ZIP, FileType.RAR, FileType.Z7, FileType.GZ, FileType.LHA, FileType.ISO
                ' The 7z.exe check is cached for the import.
                If IsNothing(mSevenZipExeExist) Then mSevenZipExeExist = Exist7z("")
                If Not CBool(mSevenZipExeExist) Then Exit Sub
                ' load zip-packet into temp-directory
                If ActFile.UnpackPath <> "" Then
                    ExistMainFilePathStr = ExtractZipFileToTempPath(ActFile)
                Else
                    ' A top-level archive forces the extension filter for its contents. It also
                    ' sets NoDBCheck when the archive is new or archive refresh is off, so its
                    ' members are not looked up one by one. These bits stay in mSearchOptions for
                    ' the rest of the run.
                    mSearchOptions = mSearchOptions Or ImportMods.CheckExtensions
                    ExistMainFilePathStr = ExtractZipFileToTempPath(ActFile)
                    If ExistMainFilePathStr <> "" Then
                        ActFile.OriginalZipFilePath = ActFile.Path

                        If ActFile.FileID = 0 OrElse (mSearchOptions And ImportMods.RefreshExistingZIPFiles) = 0 AndAlso (mSearchOptions And ImportMods.NoDBCheck) = 0 Then
                            mSearchOptions = mSearchOptions Or ImportMods.NoDBCheck
                        End If
                    End If
                End If
                ' If last file has been extracted
                If ExistMainFilePathStr <> "" Then
                    ' With the wrapper, the archive is streamed through SevenZipCallBack;
                    ' otherwise the temp folder extracted by 7z.exe is walked.
                    If GetBoolConfig("UseSeven7zWrapper") Then
                        Try
                            Dim _Archive As New ArchiveFile(New SevenZip.MainZipFile With {.OrgFilePath = ActFile.OriginalZipFilePath, .TempPath = "", .Unpackpath = ""}, Config("ToolPath").Value.ToString & "7z.dll")
                            SetStatusBar(_Archive)
                            ZipExtractStarted = True
                            AddHandler _Archive.CallBack, New ArchiveFile.MemoryExt(AddressOf SevenZipCallBack)
                            _Archive.ExtractToStream()
                            RemoveHandler _Archive.CallBack, New ArchiveFile.MemoryExt(AddressOf SevenZipCallBack)
                            If _Archive.zipFileEntry.UnzippedCount > 0 Then
                                RaiseEvent ImportMessage(New ImportMsgEvent("0", 0, ImportMessageTyp.Msg_Unzip_Start))
                            End If
                            ' Queued files are loaded after streaming. When there are more than
                            ' 10, progress is shown every count/100 files, but at least every 10.
                            If Not IsNothing(_Archive.zipFileEntry.TodoUnzippedTempFiles) Then
                                With _Archive.zipFileEntry.TodoUnzippedTempFiles
                                    Dim iCount As Integer = .Count
                                    Dim Counter As Integer, iLimit As Integer
                                    If iCount > 10 Then
                                        iLimit = iCount / 100
                                        If iLimit < 10 Then iLimit = 10
                                        RaiseEvent ImportMessage(New ImportMsgEvent(iCount.ToString, 0, ImportMessageTyp.Msg_Unzip_Start))
                                    End If
                                    For X As Integer = 0 To .Count - 1
                                        If mCancel Then Exit For
                                        LoadFile(.Item(X))
                                        If iCount > 10 Then
                                            Counter += 1
                                            If Counter Mod iLimit = 0 Then
                                                RaiseEvent ImportMessage(New ImportMsgEvent(Counter.ToString, 0, ImportMessageTyp.Msg_Unzip_Value))
                                            End If
                                        End If
                                    Next
                                    If Counter > 0 Then
                                        RaiseEvent ImportMessage(New ImportMsgEvent("0", 0, ImportMessageTyp.Msg_Unzip_Start))
                                    End If
                                End With
                            End If
                            ZipExtractStarted = False
                            _Archive.Dispose()
                        Catch myError As Exception
                            ShowError("Fehler '@1' beim Entpacken: ", myError.Message, GetActPath(ActFile))
                        End Try
                    Else
                        ScanTempPath(ExistMainFilePathStr, ActFile.UnpackPath, ActFile)
                    End If
                End If
            Case FileType.LNX
                LoadLNX(ActFile)
            Case FileType.Z64, FileType.NIB, FileType.SFX, FileType.SDA, FileType.ARC
                LoadD64(ActFile)
            Case FileType.JPG, FileType.PNG, FileType.BMP, FileType.GIF, FileType.TIFF
                LoadGFX(ActFile)
            Case FileType.SID
                LoadSid(ActFile)
            Case FileType.D81
                LoadD81(ActFile)
            Case FileType.PDF
                LoadPDF(ActFile)
            Case FileType.C64
                LoadC64(ActFile)
            Case FileType.VFL
                LoadVFL(ActFile)
            Case FileType.VSF
                LoadVSF(ActFile)
            Case Else
                ' Other known types are stored as one whole file.
                If ActFileType Then
                    ActFile.FileTyp = ActFileType
                    AddFileAndGetSize(ActFile)
                End If
        End Select

    End Sub

    Private Sub LoadGFX(ByRef ActFile As FileSearchInfo)
        ActFile.FileTyp = FileTypes.GetFileTypeByExtension(ActFile.FileExtension)
        AddFileAndGetSize(ActFile)
    End Sub

    ''' <summary>
    ''' Reads a Lynx archive's text directory. The "USE LYNX" mark is searched for at offsets 54–56,
    ''' then the entry count and each entry's fields are read as text ended by a carriage return.
    ''' Each entry gives a name, a size in blocks and a type letter, and the free blocks are 664
    ''' minus the sizes. Any malformed number ends in the error handler.
    ''' </summary>
    Private Sub LoadLNX(ActFile As FileSearchInfo)
        Dim ReadHandle As System.IO.Stream
        Dim ReadByte, tFileLen, GesamtFileLen, idx, idy As Integer
        'Gültige C64 Strings 
        Dim WhiteSpaces() As Char = {Chr(160)}
        Dim sMSG As StringBuilder = New StringBuilder

        Dim ExistString As Boolean
        Dim ReadString As String = "USE LYNX"
        Dim ReadBytes(8) As Byte, ReadStr As String = ""
        Try
            If IsNothing(ActFile.UnzippedStream) Then
                ReadHandle = System.IO.File.Open(ActFile.Path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Else
                ReadHandle = ActFile.UnzippedStream
            End If

            ' The mark may start at any of the three offsets.
            For i = 0 To 2
                'falls Bytekennung vorhanden ist, dann weiter lesen sonst nix
                ReadHandle.Position = 54 + i
                ReadHandle.Read(ReadBytes, 0, ReadString.Length)
                ExistString = True
                For i1 = 0 To ReadString.Length - 1
                    If Convert.ToChar(ReadBytes(i1)).ToString.ToUpper <> ReadString.Substring(i1, 1) Then
                        ExistString = False
                        Exit For
                    End If
                Next
                If ExistString Then Exit For
            Next
            If Not ExistString Then
                ShowError("Fehlerhafter Dateiheader: ", "", GetActPathWithSize(ActFile))
            Else
                ActFile.FileTyp = FileType.LNX

                ' The entry count is up to 6 characters from offset 124, ending at a carriage
                ' return, and is limited to 144.
                ReadHandle.Position = 124
                For i = 0 To 5
                    ReadByte = ReadHandle.ReadByte
                    If ReadByte = 13 Then Exit For
                    ReadStr &= Convert.ToChar(ReadByte).ToString
                Next
                GesamtFileLen = 0
                ' The text converts to a number, so " 12 " gives 12; text that is not a number
                ' throws and ends in the Catch.
                tFileLen = ReadStr
                If tFileLen > 144 Then tFileLen = 144
                For idx = 0 To tFileLen - 1
                    Dim strC64File As strC64Entry = Nothing
                    sMSG.Clear()
                    ' The name is up to 17 bytes ending at a carriage return; trailing Chr(160) is
                    ' then removed.
                    For idy = 0 To 16
                        ReadByte = ReadHandle.ReadByte
                        If ReadByte = 13 Then Exit For
                        sMSG.Append(Convert.ToChar(ReadByte).ToString)
                    Next

                    strC64File.sName = sMSG.ToString.TrimEnd(WhiteSpaces)
                    ReadStr = ""
                    For idy = 0 To 5
                        ReadByte = ReadHandle.ReadByte
                        If ReadByte = 13 Then Exit For
                        ReadStr &= Convert.ToChar(ReadByte).ToString
                    Next
                    ' The block count text is converted the same way.
                    strC64File.iSize = ReadStr
                    GesamtFileLen += strC64File.iSize
                    ReadStr = ""
                    For idy = 0 To 3
                        ReadByte = ReadHandle.ReadByte
                        If ReadByte = 13 Then Exit For
                        ReadStr &= Convert.ToChar(ReadByte).ToString
                    Next

                    Select Case ReadStr.Trim.ToUpper
                        Case "P"
                            strC64File.tTyp = C64ProgramExtension
                        Case "S"
                            strC64File.tTyp = "SEQ"
                        Case "R"
                            strC64File.tTyp = "REL"
                        Case "U"
                            strC64File.tTyp = "USR"
                        Case "D"
                            strC64File.tTyp = "DEL"
                        Case Else
                            strC64File.tTyp = "???"
                    End Select

                    ReadStr = ""
                    ' A last field of up to 7 characters is read and not used.
                    For idy = 0 To 6
                        ReadByte = ReadHandle.ReadByte
                        If ReadByte = 13 Then Exit For
                        ReadStr &= Convert.ToChar(ReadByte).ToString
                    Next
                    If IsNothing(ActFile.C64List) Then
                        ActFile.C64List = New List(Of strC64Entry)
                    End If
                    ActFile.C64List.Add(strC64File)
                Next
                ' Belegten speicherplatz berechnen 
                If GesamtFileLen < ((664)) Then
                    ' Only sums below 664 set BlocksFree; larger sums leave it unset.
                    ActFile.BlocksFree = (664) - GesamtFileLen
                End If
                'MainFilename
                ActFile.C64ImageName = GetOnlyFileName(ActFile.FileName).ToUpper
                ' The image name comes from the file name in upper case, shortened as in
                ' ConvertLNXToD64.
                If ActFile.C64ImageName.Length > 16 Then
                    ActFile.C64ImageName = ActFile.C64ImageName.Substring(0, 12) & "..."
                End If


                AddFile(ActFile)    ' Problem because extra c64Files added
            End If
        Catch myError As Exception
            ShowError("Fehler in der Datei: ", "", GetActPathWithSize(ActFile))
        Finally
            ' For archive members this closes the member's stream too. A file that could not be
            ' opened has no stream to close.
            If Not ReadHandle Is Nothing Then ReadHandle.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Checks the "C64FILE" header and takes the program name from bytes 8–23, up to a zero byte.
    ''' </summary>
    Private Sub LoadP00(ByRef ActFile As FileSearchInfo)
        Dim SrcHc, ReadChar As Integer, Progname As String = ""
        ' File: C64FILE
        Dim _ReadStream = CheckFileHeader(ActFile, "C64FILE")
        If Not _ReadStream Is Nothing Then
            ActFile.FileTyp = FileType.P00
            ActFile.C64Extension = C64ProgramExtension
            Try
                _ReadStream.Seek(8, SeekOrigin.Begin)
                ' File: Progname
                For i = 8 To 23
                    SrcHc = _ReadStream.ReadByte
                    ReadChar = SrcHc
                    If ReadChar = 0 Then Exit For
                    Progname &= Convert.ToChar(ReadChar).ToString
                Next
                ' The size is counted in 254-byte blocks after the first 25 bytes: a 2565-byte
                ' file gives 2540 / 254 = 10.
                ActFile.C64FileLen = Math.Ceiling((ActFile.FileLen - 25) / 254)
                ActFile.C64ImageName = Progname
                AddFile(ActFile)
            Catch myError As Exception
                ShowError("Fehler '@1' in der Datei: '", myError.Message, GetActPath(ActFile))
            End Try
            _ReadStream.Close()
        End If
    End Sub

    Private Sub LoadPDF(ByRef ActFile As FileSearchInfo)
        ActFile.FileTyp = FileType.PDF
        AddFileAndGetSize(ActFile)
    End Sub

    Private Sub LoadPRG(ByRef ActFile As FileSearchInfo)
        ' The size is counted in 254-byte blocks, rounded up: 1000 bytes gives 4, and 254 gives 1.
        ActFile.C64FileLen = Math.Ceiling(ActFile.FileLen / 254)
        ActFile.C64Extension = C64ProgramExtension
        ActFile.FileTyp = FileType.PRG
        AddFile(ActFile)
    End Sub
    ''' <summary>
    ''' Reads a PSID or RSID header. It builds one C64Files entry with the tune name, puts the song
    ''' count in BlocksFree (read from the byte at 0x0F only), and joins the text fields at 0x36 and
    ''' 0x56 with "/" into an upper-case image name. AddFile later writes one row per song.
    ''' </summary>
    Private Sub LoadSid(ActFile As FileSearchInfo)
        Dim ReadByte As Integer
        Dim HeaderString As String = ""
        Dim sTempStringBuilder As StringBuilder = New StringBuilder
        Try
            ' New Import only complete standard sid data
            Dim imageFile As System.IO.Stream

            If IsNothing(ActFile.UnzippedStream) Then
                imageFile = System.IO.File.Open(ActFile.Path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Else
                imageFile = ActFile.UnzippedStream
            End If

            imageFile.Position = 0
            For i = 0 To 3
                ReadByte = imageFile.ReadByte
                HeaderString &= Convert.ToChar(ReadByte).ToString
            Next
            ' The magic is compared exactly, with case.
            If HeaderString = "PSID" OrElse HeaderString = "RSID" Then
                'Convert Sid-Tune to D64-Format, size is all-mal 256
                ActFile.FileTyp = FileType.SID
                ActFile.C64FileLen = ActFile.FileLen
                ActFile.C64List = New List(Of strC64Entry)
                Dim _C64File As strC64Entry = Nothing
                imageFile.Seek(&H5, SeekOrigin.Begin)
                ' The type is the magic followed by the byte at offset 5 as a number, for example
                ' "PSID2".
                _C64File.tTyp = HeaderString & imageFile.ReadByte.ToString
                imageFile.Seek(&HF, SeekOrigin.Begin)
                ActFile.BlocksFree = imageFile.ReadByte
                imageFile.Seek(&H16, SeekOrigin.Begin)
                ' Text fields are read for up to 32 bytes or until the first zero byte, then
                ' right-trimmed.
                For i = 0 To 31
                    ReadByte = imageFile.ReadByte
                    If ReadByte = 0 Then Exit For
                    _C64File.sName &= Convert.ToChar(ReadByte).ToString
                Next
                _C64File.sName = RTrim(_C64File.sName)
                imageFile.Seek(&H36, SeekOrigin.Begin)
                For i = 0 To 31
                    ReadByte = imageFile.ReadByte
                    If ReadByte = 0 Then Exit For
                    sTempStringBuilder.Append(Convert.ToChar(ReadByte).ToString)
                Next
                Dim _Author As String = RTrim(sTempStringBuilder.ToString)
                sTempStringBuilder.Clear()
                sTempStringBuilder.Append(_Author & "/")
                imageFile.Seek(&H56, SeekOrigin.Begin)
                For i = 0 To 31
                    ReadByte = imageFile.ReadByte
                    If ReadByte = 0 Then Exit For
                    sTempStringBuilder.Append(Convert.ToChar(ReadByte).ToString)
                Next
                ActFile.C64ImageName = RTrim(sTempStringBuilder.ToString.ToUpper)
                imageFile.Close()
                ActFile.C64List.Add(_C64File)

                AddFile(ActFile)
            Else
                ShowError("Fehlerhafter Dateiheader: ", "", GetActPathWithSize(ActFile))
                imageFile.Close()
            End If
        Catch myError As Exception
            ShowError("Fehler in der Datei: '@1'", "", GetActPathWithSize(ActFile))
        End Try

    End Sub

    Private Sub LoadTXT(ByRef ActFile As FileSearchInfo)
        ActFile.FileTyp = FileTypes.GetFileTypeByExtension(ActFile.FileExtension)
        AddFileAndGetSize(ActFile)
    End Sub
    ''' <summary>
    ''' Reads a T64 tape image: the name at bytes 40–63 and up to 100 directory entries. Each
    ''' entry's size in 254-byte blocks is computed from where its data starts and where the next
    ''' entry in file order starts.
    ''' </summary>
    Private Sub LoadT64(ActFile As FileSearchInfo)
        Dim ReadByte, Z As Integer

        Dim ImageName As String = ""
        Try
            Dim RReadStream As System.IO.Stream
            ' Header Check
            RReadStream = CheckFileHeader(ActFile, "C64")

            If Not RReadStream Is Nothing Then
                ActFile.FileTyp = FileType.T64
                Dim FilesInDir, iStart(), iEnd() As Integer, ProgNames() As String, abc() As Byte
                ' 3264 bytes hold the 64-byte header plus 100 entries of 32 bytes each.
                ReDim abc(3264)
                RReadStream.Position = 0
                RReadStream.Read(abc, 0, 3264)
                'Anzahl Programming in Verzeichnis
                FilesInDir = abc(36)
                FilesInDir = abc(37) * 256 + FilesInDir
                If FilesInDir > 100 Then FilesInDir = 100 'security for raise operator

                ReDim ProgNames(FilesInDir)
                ReDim iStart(FilesInDir)
                ReDim iEnd(FilesInDir)
                For i = 40 To 63
                    ReadByte = abc(i)
                    If ReadByte = 0 Then Exit For
                    ImageName &= Convert.ToChar(ReadByte).ToString
                Next
                ActFile.C64ImageName = RTrim(ImageName)
                For i = 0 To FilesInDir - 1
                    ' A zero byte at entry offset 1 ends the directory; if the entry's first byte
                    ' is above 1 at that point, the file is rejected.
                    ReadByte = abc(65 + (i * 32))
                    If ReadByte = 0 Then
                        ReadByte = abc(64 + (i * 32))
                        If ReadByte > 1 Then 'letzter Eintrag vorhanden immer 1, wenn genutzter Speicherplatz
                            ShowError("Error '@1' to load file: ", "Freeze File?", GetActPath(ActFile))
                            Exit Sub
                        Else
                            'File End
                            Exit For
                        End If
                    End If
                    'Zeigerfolge, Anfang Ende
                    iStart(i) = abc(72 + (i * 32))
                    ' The little-endian start offset is read from entry offset 8, which is bytes
                    ' 72–75 for entry 0.
                    iStart(i) = abc(73 + (i * 32)) * 256 + iStart(i)
                    iStart(i) = abc(74 + (i * 32)) * 256 * 256 + iStart(i)
                    iStart(i) = abc(75 + (i * 32)) * 256 * 256 * 256 + iStart(i)
                    ProgNames(i) = ""
                    ' iEnd(i) is the entry's rank in file order: the new entry counts the
                    ' earlier ones before it and moves those after it up one. The sentinel slot
                    ' at FilesInDir ends the last entry at the file length.
                    iEnd(i) = 0
                    For Z = 0 To i - 1
                        If iStart(Z) > iStart(i) Then iEnd(Z) += 1 Else iEnd(i) += 1
                    Next
                    For Z = 80 + (i * 32) To (80 + (i * 32)) + 15
                        ReadByte = abc(Z)
                        If ReadByte = 0 Then Exit For
                        ProgNames(i) &= Convert.ToChar(ReadByte).ToString
                    Next
                    ProgNames(i) = RTrim(ProgNames(i))
                Next i
                RReadStream.Close()
                ' Sentinel: rank FilesInDir starts at the file length.
                iStart(FilesInDir) = ActFile.FileLen
                iEnd(FilesInDir) = FilesInDir
                If FilesInDir > 0 Then
                    ActFile.C64List = New List(Of strC64Entry)
                End If
                For i = 0 To FilesInDir - 1
                    Dim _C64File As strC64Entry = Nothing
                    _C64File.iSize = 0
                    ' Entries after an early end of the directory have no name and get an empty
                    ' one.
                    _C64File.sName = If(ProgNames(i), "")
                    _C64File.tTyp = C64ProgramExtension
                    For Z = 0 To FilesInDir
                        If iEnd(i) = iEnd(Z) - 1 Then
                            ' The size includes two extra bytes and is rounded up: a start of 1024
                            ' and a next start of 3000 give (1976 + 2) / 254 = 7.8, so 8 blocks.
                            _C64File.iSize = Math.Ceiling((iStart(Z) - iStart(i) + 2) / 254)
                            Exit For
                        End If
                    Next
                    ActFile.C64List.Add(_C64File)
                Next
                AddFile(ActFile)


            End If
        Catch myError As Exception
            ShowError("Fehler in der Datei: '@1'", "", GetActPathWithSize(ActFile))
        End Try
    End Sub
    ''' <summary>
    ''' Accepts the file only when it has the "C64-TAPE-RAW" header, and stores it whole.
    ''' </summary>
    Private Sub LoadTAP(ByRef Actfile As FileSearchInfo)
        ' Tape-Head load
        Dim _ReadStream As System.IO.Stream = CheckFileHeader(Actfile, "C64-TAPE-RAW")
        If Not _ReadStream Is Nothing Then
            'TAP file format
            Actfile.FileTyp = FileType.TAP
            Actfile.C64Extension = C64ProgramExtension
            AddFileAndGetSize(Actfile)
            _ReadStream.Close()
        End If
    End Sub
    ''' <summary>
    ''' Accepts the file only when it has the fliplist header, and stores it whole.
    ''' </summary>
    Private Sub LoadVFL(ByRef Actfile As FileSearchInfo)
        ' Fliplist header
        Dim _ReadStream As System.IO.Stream = CheckFileHeader(Actfile, "# VICE FLIPLIST FILE")
        If Not _ReadStream Is Nothing Then
            Actfile.FileTyp = FileType.VFL
            AddFileAndGetSize(Actfile)
            _ReadStream.Close()
        End If
    End Sub
    ''' <summary>
    ''' Accepts the file only when it has the snapshot header, and stores it whole as a program.
    ''' </summary>
    Private Sub LoadVSF(ByRef Actfile As FileSearchInfo)
        ' Snapshot header
        Dim _ReadStream As System.IO.Stream = CheckFileHeader(Actfile, "VICE SNAPSHOT FILE")
        If Not _ReadStream Is Nothing Then
            Actfile.FileTyp = FileType.VSF
            Actfile.C64Extension = C64ProgramExtension
            AddFileAndGetSize(Actfile)
            _ReadStream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Reads a D81 image of 819200 or 822400 bytes. The disk name and free blocks come from the
    ''' header sectors at offset 39 × 40 × 256 = 399360, and the directory chain starts at sector 3
    ''' there. Positions in the directory loop are 1-based, which is why every seek subtracts 1.
    ''' </summary>
    Private Sub LoadD81(ByRef Actfile As FileSearchInfo)
        Dim StringStream2 As System.IO.Stream, StringB As String, NameTemp As String
        Dim FileLen, ReadByte, V, X, V30, V31, V32, click, SizeHigh, Tracknumber, Sektornumber, SectorCountN, rrr, brav As Integer
        Dim NameEnd, InPadding, IsPadding As Integer
        'View D81-Files
        Try

            FileLen = Actfile.FileLen
            Select Case FileLen
                Case 819200, 822400
                    If IsNothing(Actfile.UnzippedStream) Then
                        StringStream2 = System.IO.File.Open(Actfile.Path, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                    Else
                        StringStream2 = Actfile.UnzippedStream
                    End If

                    ' header sector of track 40
                    StringStream2.Seek(39 * 40 * 256 + 4, SeekOrigin.Begin)
                    For i = 4 To 19
                        ReadByte = StringStream2.ReadByte
                        Actfile.C64ImageName &= Convert.ToChar(ReadByte).ToString
                    Next

                    'End of Imagename
                    V = 0
                    ' V ends at the start of the last run of padding: "A", Chr(160), "B" followed
                    ' by 13 padding bytes gives V = 3. A name without padding keeps all 16
                    ' characters.
                    For i = 0 To 15
                        If Actfile.C64ImageName.Substring(i, 1) = Chr(160) Then
                            If V = 0 Then V = i
                        Else
                            V = 0
                        End If
                    Next
                    If V = 0 Then V = 16
                    Actfile.C64ImageName = Actfile.C64ImageName.Substring(0, V)

                    ' BAM: blocks free
                    StringStream2.Seek(39 * 40 * 256 + 256 + 16, SeekOrigin.Begin)
                    ' 39 counts are read 6 bytes apart, starting 16 bytes into the sector after
                    ' the header. After them the position is 16 + 234 = 250, and 22 more bytes
                    ' land on offset 16 of the next sector, where 40 more counts are read.
                    For i = 1 To 39
                        ReadByte = StringStream2.ReadByte
                        V31 += ReadByte
                        StringStream2.Seek(5, SeekOrigin.Current)
                    Next

                    StringStream2.Seek(22, SeekOrigin.Current)
                    For i = 1 To 40
                        ReadByte = StringStream2.ReadByte
                        V31 += ReadByte
                        StringStream2.Seek(5, SeekOrigin.Current)
                    Next

                    Actfile.BlocksFree = V31

                    'Files lesen Sektor (loop), directory starts at track 40 sector 3
                    V31 = 39 * 40 * 256 + 3 * 256 + 1
                    X = 3
                    For rrr = 1 To 37
                        SectorCountN = 0
                        ' The first two bytes of each directory sector give the next track and
                        ' sector.
                        StringStream2.Seek(V31 - 1, SeekOrigin.Begin)
                        V32 = StringStream2.ReadByte ' next track
                        V30 = StringStream2.ReadByte ' next sector
                        For brav = 0 To 7
                            Dim _C64File As strC64Entry = Nothing
                            StringStream2.Seek(V31 + 3 + SectorCountN - 1, SeekOrigin.Begin)
                            Tracknumber = StringStream2.ReadByte
                            Sektornumber = StringStream2.ReadByte
                            For i = V31 + 5 + SectorCountN To V31 + 20 + SectorCountN
                                ReadByte = StringStream2.ReadByte
                                _C64File.sName &= Convert.ToChar(ReadByte).ToString
                            Next
                            StringStream2.Seek(V31 + 30 + SectorCountN - 1, SeekOrigin.Begin)
                            ReadByte = StringStream2.ReadByte
                            click = ReadByte
                            ReadByte = StringStream2.ReadByte
                            SizeHigh = ReadByte
                            _C64File.iSize = SizeHigh * 256 + click
                            StringStream2.Seek(V31 + 2 + SectorCountN - 1, SeekOrigin.Begin)
                            ReadByte = StringStream2.ReadByte
                            If ReadByte Then
                                StringB = convDecToBin(ReadByte)
                                ' Types whose binary text ends in "101" are shown as "CBM"; the
                                ' others are named as in LoadD64.
                                If StringB.EndsWith("101") Then
                                    _C64File.tTyp = "CBM"
                                Else
                                    If StringB.Substring(0, 1) = "0" Then _C64File.tTyp = "*"
                                    _C64File.tTyp &= GetC64FileType(StringB)
                                End If
                            End If
                            SectorCountN += 32

                            ' name ends with the last run of padding characters
                            NameEnd = 0
                            InPadding = 0
                            IsPadding = 0
                            NameTemp = _C64File.sName
                            ' The same trailing-padding rule applies, 1-based: "DISK" plus 12
                            ' padding bytes gives NameEnd 5 and the name "DISK".
                            For iChar = 1 To 16
                                If Mid(NameTemp, iChar, 1) = Chr(160) Then
                                    If InPadding = 0 Then
                                        NameEnd = iChar
                                        InPadding = 1
                                    End If
                                    IsPadding = 1
                                End If
                                If IsPadding = 0 AndAlso InPadding = 1 Then
                                    NameEnd = 0
                                    InPadding = 0
                                End If
                                IsPadding = 0
                            Next
                            If NameEnd = 0 Then NameEnd = 17
                            _C64File.sName = Left(NameTemp, NameEnd - 1)

                            If Tracknumber = 0 AndAlso Sektornumber = 0 AndAlso click = 0 AndAlso ReadByte = 0 AndAlso _C64File.sName.Length > 0 AndAlso _C64File.sName.Substring(0, 1) = Convert.ToChar(0).ToString Then
                                ' Mit Datum oder *Name-Start=0 then not added
                            Else
                                If IsNothing(Actfile.C64List) Then
                                    Actfile.C64List = New List(Of strC64Entry)
                                End If
                                Actfile.C64List.Add(_C64File)
                            End If
                        Next brav
                        ' The walk ends when the next track or sector is 0; otherwise it jumps
                        ' relative to the current sector as in LoadD64, for at most 37 sectors.
                        If V30 = 0 Or V32 = 0 Then
                            Exit For
                        End If
                        V31 += 256 * (V30 - X)
                        X = V30
                    Next rrr
                    Actfile.FileTyp = FileType.D81
                    AddFile(Actfile)
                    StringStream2.Close()
                Case Else
                    ShowError("Kein korrektes '@1'-File: ", "D81", GetActPath(Actfile))
            End Select
        Catch myError As Exception
            ShowError("Error '@1' to load file: ", myError.Message, GetActPath(Actfile))
        End Try
    End Sub
    ''' <summary>
    ''' Commits the open transaction, or rolls it back in search mode, and marks it finished. The
    ''' transaction object itself stays for the caller to replace or dispose.
    ''' </summary>
    Private Sub MakeTransaction()
        If Not mTransaction Is Nothing AndAlso mTransactionStarted Then
            If SearchString = "" Then
                mTransaction.Commit()
            Else
                mTransaction.Rollback()
            End If
        End If
        mTransactionStarted = False
    End Sub

    ''' <summary>
    ''' Extracts a stored archive member to a temp file and returns its path, or reports the error
    ''' and returns "". For archives where IsLHAFiles is true, it adjusts names: "_ _" stands for
    ''' ".", and a trailing "__" for a trailing "." that ends up shown as "_". For Z64 members, all
    ''' four files of the set are extracted.
    ''' </summary>
    Public Function GetUnzipTempPath(ArchivFilePath As String, UnpackPath As String, iFileType As FileType, MsgText As String) As String
        'Check if Unpack and Rename is needed

        Dim tUnpackFile As String = ""
        Dim OldUnpackPath As String = UnpackPath
        Dim _IsLHAFiles As Boolean = IsLHAFiles(ArchivFilePath, UnpackPath), bFileLastPoint As Boolean = False

        Select Case iFileType
            Case FileType.Z64
                If _IsLHAFiles Then
                    ' Unpack "_ _" enthalt "." which are converted to "_ ." 
                    UnpackPath = Replace(UnpackPath, "_ _", ".")
                    bFileLastPoint = UnpackPath.EndsWith(".")
                End If
                'First z64 file check
                For Z64filetyp As Integer = 4 To 1 Step -1
                    ' Files 4 down to 1 are extracted, so the set is complete and the returned
                    ' path is that of file 1.
                    UnpackPath = GetZ64FileNameInArchiv(UnpackPath, Z64filetyp)
                    tUnpackFile = ParseUnpackpathAndExtractFile(ArchivFilePath, UnpackPath, MsgText)
                Next
            Case Else
                If _IsLHAFiles AndAlso iFileType = FileType.PRG Then
                    ' A PRG-File could have "_" as last char in file compression Name
                    ' LHA convert lost data with . as  "_ _"
                    ' PRG file already has.prg at last point, if they removed
                    If UnpackPath.ToUpper.EndsWith(" .PRG") Then UnpackPath = UnpackPath.Substring(0, UnpackPath.Length - 5)
                    ' A trailing " .PRG" is removed first. A PRG name ending in "__" then gets "."
                    ' instead, and after extraction the last character of the path is turned back
                    ' into "_".
                    If UnpackPath.ToUpper.EndsWith("__") = True Then
                        ' Der letzte Punkt wird immer durch ein Underline ersetzt
                        bFileLastPoint = True
                        'mittleren _ in punkt umwandeln
                        UnpackPath = UnpackPath.Substring(0, UnpackPath.Length - 2) & "."
                    End If
                End If
                tUnpackFile = ParseUnpackpathAndExtractFile(ArchivFilePath, UnpackPath, MsgText)
        End Select

        'handle with "_" on end of unpackfile
        If tUnpackFile <> "" And bFileLastPoint Then tUnpackFile = tUnpackFile.Substring(0, tUnpackFile.Length - 1) & "_"
        If _IsLHAFiles AndAlso iFileType = FileType.PRG Then
            ' Delete existing temp D64 Prg binfile for importing
            Dim tDeleteExistTempD64PRG As String
            Try
                ' The first extraction renames the file with ".prg" and caches it; later calls
                ' return the cached path.
                tDeleteExistTempD64PRG = ExistD64TempFile(ArchivFilePath, OldUnpackPath, False)

                If tDeleteExistTempD64PRG = "" Then
                    My.Computer.FileSystem.RenameFile(tUnpackFile, GetFileName(tUnpackFile) & ".prg")
                    tUnpackFile &= ".prg"
                    TempCreatedD64orPRGCol.Add((ArchivFilePath & "\" & OldUnpackPath).ToUpper, tUnpackFile)
                Else
                    tUnpackFile = tDeleteExistTempD64PRG
                    Return tDeleteExistTempD64PRG
                End If
            Catch myError As Exception
                ' Do nothing here
            End Try
        End If
        ' Errors go to a message box when MsgText gives a caption, and to the event otherwise.
        If tUnpackFile = "" Then
            Dim errorMSG As String = TranslateText("Fehler beim Entpacken: ") & GetActPath(ArchivFilePath, UnpackPath, "")
            If MsgText.Length = 0 Then
                RaiseEvent ImportMessage(New ImportMsgEvent(errorMSG, 0, ImportMessageTyp.Msg_Text))
            Else
                MsgBox(errorMSG, MsgBoxStyle.Information, MsgText)
            End If
        End If
        Return tUnpackFile
    End Function

    ''' <summary>
    ''' Ends an import: it commits (or rolls back in search mode), disposes the transaction and
    ''' connection, and drops the prepared commands. Rows added since the last periodic commit are
    ''' saved only here.
    ''' </summary>
    Public Sub CloseTransaction()
        MakeTransaction()
        If Not mTransaction Is Nothing Then
            mTransaction.Dispose()
            mTransaction = Nothing
        End If
        If Not mDBConnection Is Nothing Then
            mDBConnection.Dispose()
            mDBConnection = Nothing
        End If
        cmdInsertC64File = Nothing
        cmdInsertFile = Nothing
    End Sub

    ''' <summary>
    ''' Builds a FileSearchInfo for a stored main file (C64ID 0) or for the main file holding a
    ''' stored program. Its Path points to a usable local file: the original file, a temp file made
    ''' earlier, or one extracted and converted now. Path is "" when the file is missing.
    ''' </summary>
    Public Function CreateImageAndFileInfo(ImageID As Integer, C64ID As Integer, ShowErrorText As String, Optional RefreshTempFile As Boolean = False) As FileSearchInfo
        Dim SearchC64 As DataSet
        ' Data for Infoprogressbar and information infos
        CreateImageAndFileInfo = New FileSearchInfo

        'Main file exist?
        If C64ID = 0 Then
            ' Only the main file is read.
            SearchC64 = GetDataSet("Select iFileType as iType,tUnpackPath,tPath,tFilename From MainFiles where ID=" & ImageID.ToString)
        Else
            'Image exist? Get
            SearchC64 = GetDataSet("Select F.iFileType as iType,tUnpackPath,tPath,tFilename, iIndex,tProgram,tExtension From C64Files as C,MainFiles as F where C.Mainfiles_ID=F.ID And C.ID=" & C64ID.ToString)
        End If
        Dim M As System.Data.DataRow
        Dim CreateD64Info As FileSearchInfo


        If Not IsNothing(SearchC64) Then

            M = SearchC64.Tables(0).Rows(0)
            CreateD64Info = New FileSearchInfo(M.Item("tPath").ToString, "", M.Item("tUnpackPath").ToString)
            CreateD64Info.FileTyp = M.Item("iType")

            CreateD64Info.FileName = M.Item("tFilename").ToString
            ' Program details are filled in only when a C64ID was given.
            If C64ID Then
                CreateD64Info.C64ImageName = M.Item("tProgram").ToString
                CreateD64Info.C64Extension = M.Item("tExtension").ToString
            End If
            M = Nothing
            SearchC64 = Nothing
            If CreateD64Info.UnpackPath = "" Then
                CreateD64Info.OriginalZipFilePath = CreateD64Info.Path
                If Not FileExistsMsg(CreateD64Info.Path, ShowErrorText) Then
                    If ShowErrorText.Length = 0 Then
                        RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Datei nicht gefunden: ") & CreateD64Info.Path, ICON_Error, ImportMessageTyp.Msg_Error))
                    End If
                    CreateD64Info.Path = ""



                End If
            Else
                ' A temp file made earlier is returned at once, without further conversion.
                Dim CheckTempFile As String = UnpackFileOrD64CreatedTempPath(CreateD64Info.Path, CreateD64Info.UnpackPath, CreateD64Info.FileTyp, RefreshTempFile)
                If CheckTempFile <> "" Then
                    CreateD64Info.Path = CheckTempFile
                    Return CreateD64Info
                End If
                ' Unpack Zip file in temp
                CreateD64Info.OriginalZipFilePath = CreateD64Info.Path
                If FileExistsMsg(CreateD64Info.Path, ShowErrorText) Then
                    RaiseEvent ImportMessage(New ImportMsgEvent(TranslateText("Entpacke Archiv: ") & CreateD64Info.Path & "\" & CreateD64Info.UnpackPath, CreateD64Info.FileTyp, ImportMessageTyp.Msg_Text))
                    CreateD64Info.Path = GetUnzipTempPath(CreateD64Info.Path, CreateD64Info.UnpackPath, CreateD64Info.FileTyp, ShowErrorText)
                Else
                    CreateD64Info.Path = ""
                End If
            End If
            ' The extracted or original file is converted for the types that need a D64.
            CreateD64Info.Path = CreateD64File(CreateD64Info, ShowErrorText, RefreshTempFile)
            Return CreateD64Info
        End If

    End Function

    ''' <summary>
    ''' Returns a D64 path for types that need conversion and the file's own path otherwise. It
    ''' returns "" when Path is empty or the conversion fails. With RefreshFile, an LNX keeps its
    ''' path.
    ''' </summary>
    Public Function CreateD64File(ByRef ActFile As FileSearchInfo, ShowErrorMsg As String, Optional RefreshFile As Boolean = False) As String

        CreateD64File = ""
        If ActFile.Path <> "" Then
            Select Case ActFile.FileTyp
                Case FileType.LNX
                    If RefreshFile Then
                        'When loading the convert file as zip yet, then save the temp name as lnx, before calling the d64-path
                        CreateD64File = ActFile.Path
                    Else
                        CreateD64File = ConvertLNXToD64(ActFile, RefreshFile)
                    End If
                Case FileType.Z64
                    ' Z64 sets are converted only when all four files exist.
                    If CheckExistZ64Files(ActFile.Path, GetFileName(ActFile.Path), ShowErrorMsg <> "") Then
                        CreateD64File = ConvertZ64ToD64(ActFile, RefreshFile)
                    End If
                Case FileType.NIB
                    CreateD64File = ConvertG64orNibToD64(ActFile, RefreshFile)
                Case FileType.SFX
                    CreateD64File = ConvertFileToD64(ActFile, RefreshFile)
                Case FileType.ARC
                    CreateD64File = ConvertFileToD64(ActFile, RefreshFile)
                Case FileType.SDA
                    CreateD64File = ConvertFileToD64(ActFile, RefreshFile)
                Case Else
                    CreateD64File = ActFile.Path
            End Select
        End If
    End Function

    ''' <summary>
    ''' Runs a tool hidden, waits for it and returns its exit code. The new Process goes into the
    ''' caller's field right away, so CancelProcess can kill it while this method waits. On a
    ''' non-zero code the field is cleared after a Kill attempt whose error is ignored.
    ''' </summary>
    Private Function StartProcess(ByRef ProcessObj As Process, tProgram As String, tArgs As String) As Integer
        ProcessObj = New Process ' Process should be set before every start
        With ProcessObj
            ' The working directory is the tool's own folder.
            .StartInfo.WorkingDirectory = ExtractDir(tProgram).Replace("\", IO.Path.DirectorySeparatorChar)
            .StartInfo.FileName = tProgram
            .StartInfo.Arguments = tArgs
            .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            .StartInfo.CreateNoWindow = True
            .Start()
            .WaitForExit()

            StartProcess = .ExitCode()
            If StartProcess Then
                Try
                    .Kill()

                Catch
                End Try
                ProcessObj = Nothing
            End If
            .Close()
        End With

    End Function


    ''' <summary>
    ''' Walks a temp folder recursively with the FindFirstFile and FindNextFile calls from modDB.
    ''' Every file is loaded with a path relative to the archive root, such as "disks\game.d64", and
    ''' with the archive's original path. Subfolders starting with "." and folders recorded in
    ''' FolderAndOrgFiles are skipped. LoadFile may in turn unpack nested archives found here.
    ''' </summary>
    Private Sub ScanTempPath(tTempPath As String, tUnpackedPath As String, ByRef ArchivFile As FileSearchInfo)
        Dim hFile As SafeFindHandle = Nothing, bOk As Boolean, NewUnpackPath As String

        ' add Values for...
        tTempPath = QualifyPath(tTempPath)


        Dim ffd As modDB.W32Find_Data = New modDB.W32Find_Data(tTempPath & "*.*")
        hFile = modDB.FindFirstFile(tTempPath & "*.*", ffd)
        If hFile.IsInvalid = False Then
            bOk = True
            While bOk
                If mCancel Then Exit While
                If (ffd.dwFileAttributes And FileAttributes.Directory) <> 0 Then
                    If Not (ffd.cFileName.StartsWith(".") OrElse FolderAndOrgFiles.ContainsKey((tTempPath & "\" & ffd.cFileName).ToUpper)) Then
                        If tUnpackedPath = "" Then
                            NewUnpackPath = ffd.cFileName
                        Else
                            NewUnpackPath = tUnpackedPath & "\" & ffd.cFileName
                        End If
                        ScanTempPath(tTempPath & ffd.cFileName & "\", NewUnpackPath, ArchivFile)
                    End If
                Else
                    If tUnpackedPath = "" Then
                        NewUnpackPath = ffd.cFileName
                    Else
                        NewUnpackPath = tUnpackedPath & "\" & ffd.cFileName
                    End If
                    Dim _NewFile As New FileSearchInfo(tTempPath & ffd.cFileName, ffd.cFileName, NewUnpackPath)
                    _NewFile.FileLen = ffd.Length
                    _NewFile.FileChanged = ffd.LastWriteTime
                    _NewFile.OriginalZipFilePath = ArchivFile.OriginalZipFilePath
                    LoadFile(_NewFile)
                End If
                'Das nächste File Ermitteln
                ffd = New modDB.W32Find_Data(tTempPath)
                ' A fresh find structure is passed for each next file.
                bOk = modDB.FindNextFile(hFile, ffd)
            End While
        End If
        ' The find handle is closed after the walk, also when the first search found nothing.
        hFile.Close()
    End Sub

    ''' <summary>
    ''' Translates the template with tField filled in and appends the path. It records the first
    ''' error for each path in ErrorList and raises an error message.
    ''' </summary>
    Private Sub ShowError(tErr As String, Optional tField As String = "", Optional tPath As String = "")
        Dim ErrorStr As String
        ErrorStr = TranslateText(tErr, tField, False) & tPath
        If tPath <> "" AndAlso Not ErrorList.ContainsKey(tPath) Then
            ErrorList.Add(tPath, ErrorStr)
        End If
        RaiseEvent ImportMessage(New ImportMsgEvent(ErrorStr, ICON_Error, ImportMessageTyp.Msg_Error))
    End Sub

#Region "Class variables"
    ''' <summary>
    ''' These counters are only ever incremented, so temp file and folder names do not repeat within
    ''' one instance.
    ''' </summary>
    Dim mTempDirCounter, mTempFileID As Integer
    Dim mC64Count, mMainFilesCount, mMaxC64FileID, mMaxHistoryID, mMaxMainFileID, mHistoryCount As Integer
    ''' <summary>
    ''' Set by the public LoadFile and widened for top-level archives.
    ''' </summary>
    Private mSearchOptions As ImportMods
    ''' <summary>
    ''' Shared by AddFile, AddC64File and MakeTransaction; it is Nothing between imports and after a
    ''' rollback.
    ''' </summary>
    Private mTransaction As SQLiteTransaction
    ''' <summary>
    ''' True while the transaction holds uncommitted work from AddFile.
    ''' </summary>
    Private mTransactionStarted As Boolean
    Private mDBConnectString As String = ""
    Private mDBConnection As SQLiteConnection

    ''' <summary>
    ''' Prepared insert commands, bound to the transaction they were built with; CloseTransaction
    ''' and a rollback reset them.
    ''' </summary>
    Dim cmdInsertC64File As SQLiteCommand
    Dim cmdInsertFile As SQLiteCommand
#End Region

End Class
