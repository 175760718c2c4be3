Imports System.Data.SQLite
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text

''' <summary>
''' FindFirstFile returns -1 on failure. This base class treats 0 and -1 as invalid, so
''' ReleaseHandle is only called for a real search handle.
''' </summary>
Public NotInheritable Class SafeFindHandle
    Inherits SafeHandleZeroOrMinusOneIsInvalid

    Public Sub New()
        ' True means this object owns the handle and closes it through FindClose when disposed or
        ' finalized.
        MyBase.New(True)
    End Sub

    Protected Overrides Function ReleaseHandle() As Boolean
        Return modDB.FindClose(Me.handle)
    End Function

End Class
Module modDB
    ''' <summary>
    ''' The field order and sizes must match the native WIN32_FIND_DATA layout exactly, or
    ''' FindFirstFile writes into the wrong fields. This is a class, so it is passed by reference
    ''' and the In/Out attributes copy the native result back.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    <BestFitMapping(False)> _
    Public Class W32Find_Data
        Sub New(ByVal DirectoryName As String)
            m_directoryname = DirectoryName
        End Sub

        '/// <summary>
        '/// 	File Attributes of the file
        '/// </summary>
        Public dwFileAttributes As Integer

        ''' <summary>
        ''' Each FILETIME is split into two 32-bit fields so the sequential layout lines up with the
        ''' native struct.
        ''' </summary>
        Public ftCreationTimeLow As UInteger
        Public ftCreationTimeHigh As UInteger
        Public ftLastAccessTimeLow As UInteger
        Public ftLastAccessTimeHigh As UInteger
        Public ftLastWriteTimeLow As UInteger
        Public ftLastWriteTimeHigh As UInteger
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public dwReserved0 As Integer
        Public dwReserved1 As Integer
        ''' <summary>
        ''' Fixed native buffers: the long name holds MAX_PATH (260) characters and the short 8.3
        ''' name holds 14.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
        Public cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> _
        Public cAlternateFileName As String

        '/// <summary>
        '/// 	Gets or sets the attributes of the file
        '/// </summary>
        Public Property Attributes() As FileAttribute
            Get
                Return CType(dwFileAttributes, FileAttribute)
            End Get
            Set(ByVal value As FileAttribute)
                dwFileAttributes = CInt(value)
            End Set
        End Property

        '/// <summary>
        '/// 	Test if this object is about a file that is compressed.
        '/// </summary>
        Public ReadOnly Property IsCompressed() As Boolean
            Get
                Return ((dwFileAttributes And FILE_ATTRIBUTE_COMPRESSED) = FILE_ATTRIBUTE_COMPRESSED)
            End Get
        End Property

        '/// <summary>
        '/// 	Test if this object is about a file that is encrypted.
        '/// </summary>
        Public ReadOnly Property IsEncrypted() As Boolean
            Get
                Return ((dwFileAttributes And IO.FileAttributes.Encrypted) = IO.FileAttributes.Encrypted)
            End Get
        End Property


        '/// <summary>
        '/// 	Provides the length/size of the file.
        '/// </summary>
        Public ReadOnly Property Length() As Long
            Get
                ' Both halves come from the native struct, and FILE_ATTRIBUTE_ARCHIVE is &H20, so
                ' the shift here is 32 bits. nFileSizeLow is a signed Integer, and the mask stops
                ' sign extension: high 0 and low -1 give 4294967295, and high 1 and low 0 give
                ' 4294967296.
                Return (CLng(nFileSizeHigh) << FILE_ATTRIBUTE_ARCHIVE) Or (nFileSizeLow And &HFFFFFFFFL)
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the UTC DateTime of creation.
        '/// </summary>
        Public ReadOnly Property CreationTimeUTC() As DateTime
            Get
                ' The FILETIME is rebuilt as high << 32 Or low. The UInteger low part widens to
                ' Long without sign extension. FromFileTimeUtc reads the value as 100-ns ticks
                ' from 1601 UTC.
                Return DateTime.FromFileTimeUtc((CType(ftCreationTimeHigh, Long) << FILE_ATTRIBUTE_ARCHIVE) Or ftCreationTimeLow)
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the local DateTime of creation.
        '/// </summary>
        Public ReadOnly Property CreationTime() As DateTime
            Get
                Return CreationTimeUTC.ToLocalTime()
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the UTC DateTime of last write.
        '/// </summary>
        Public ReadOnly Property LastWriteTimeUTC() As DateTime
            Get
                Return DateTime.FromFileTimeUtc((CType(ftLastWriteTimeHigh, Long) << FILE_ATTRIBUTE_ARCHIVE) Or ftLastWriteTimeLow)
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the local DateTime of last write.
        '/// </summary>
        Public ReadOnly Property LastWriteTime() As DateTime
            Get
                Return LastWriteTimeUTC.ToLocalTime()
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the UTC DateTime of last access.
        '/// </summary>
        Public ReadOnly Property LastAccessTimeUTC() As DateTime
            Get
                Return DateTime.FromFileTimeUtc((CType(ftLastAccessTimeHigh, Long) << FILE_ATTRIBUTE_ARCHIVE) Or ftLastAccessTimeLow)
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the local DateTime of last access.
        '/// </summary>
        Public ReadOnly Property LastAccessTime() As DateTime
            Get
                Return LastAccessTimeUTC.ToLocalTime()
            End Get
        End Property

        '/// <summary>
        '/// 	Gets the FileName
        '/// </summary>
        Public ReadOnly Property Name() As String
            Get
                Return cFileName
            End Get
        End Property

        Dim m_directoryname As String

        '/// <summary>
        '/// 	Gets the DirectoryName
        '/// </summary>
        Property DirectoryName() As String
            Get
                ' Nothing is returned as "", so FullName can compare against "" without a null
                ' check.
                If m_directoryname Is Nothing OrElse m_directoryname = String.Empty Then Return ""
                Return m_directoryname
            End Get
            Set(ByVal value As String)
                m_directoryname = value
            End Set
        End Property

        '/// <summary>
        '/// Gets the fully qualified name of the File, 
        '/// combining the DirectoryName and the 
        '/// FileName.
        '/// </summary>
        '/// <returns>A string with the fully qualified name of 
        '/// the file.</returns>
        '/// <remarks>
        '/// If the name cannot be determined, the string will be empty (never Nothing!).
        '/// </remarks>
        Public ReadOnly Property FullName() As String
            Get
                ' No separator is added when there is no directory, so the result is just the file
                ' name.
                If DirectoryName.Equals("") Then Return Name
                Return _
                    (DirectoryName & System.IO.Path.DirectorySeparatorChar & Name)
            End Get
        End Property

    End Class

    Public Enum NewDBMode
        CreateTables = 1
        CreateIndexes = 2
        DropIndexes = 4
        NewDB_All = CreateTables Or CreateIndexes
    End Enum
    Public Const MSACCESS_CONNECTION As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Public Const SQLITE_CONNECTION As String = "Data Source="
    Public Const SQLITE_DB As String = ".db"

    Public ConnectionPath As String
    Public Const MAX_PATH As Integer = 260
    Public Const FILE_ATTRIBUTE_READONLY As Integer = &H1
    Public Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2
    Public Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4
    Public Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Public Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const FILE_ATTRIBUTE_TEMPORARY As Integer = &H100
    Public Const FILE_ATTRIBUTE_COMPRESSED As Integer = &H800

    ''' <summary>
    ''' AddWhere funktion
    ''' </summary>
    ''' <param name="tWhere"></param>
    ''' <param name="tAdd"></param>
    ''' <param name="tJoin"></param>
    ''' <remarks></remarks>
    Public Sub AddWhere(ByRef tWhere As StringBuilder, ByVal tAdd As String, Optional ByVal tJoin As String = "and")
        ' An empty condition is ignored. The first non-empty one is appended without a join word.
        If tAdd <> "" Then
            If tWhere.ToString = "" Then
                tWhere.Append(tAdd)
            Else
                ' Directly after an opening "(" no join word is written, so the first condition in
                ' a group does not start with "and".
                If Right(tWhere.ToString, 1) = "(" Then tJoin = ""
                tWhere.Append(" " + tJoin + " " + tAdd)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a new Database and fills it with the tables and indexes
    ''' </summary>
    ''' <param name="tNewDB">Name of the Databasefile</param>
    ''' <param name="CreateMode">Determines which tables/indizes should be created</param>
    ''' <param name="UpdateOldArchiv">TRUE if Table structure for migrating old archives is needed</param>
    ''' <returns>empty string on error or filename on success</returns>
    ''' <remarks></remarks>
    Friend Function CreateNewDB(ByVal tNewDB As String, ByVal CreateMode As NewDBMode, ByVal UpdateOldArchiv As Boolean) As String
        Try
            Dim tSQL As String

            Using newDBConnection As New SQLiteConnection(SQLITE_CONNECTION & tNewDB & ";PRAGMA journal_mode='WAL")
                newDBConnection.Open()      ' if there is no file with the given name, it would create a new one
                ' All CREATE statements run in this single transaction. If one fails, the Catch
                ' returns "" before Commit, and disposing the connection discards the partial
                ' schema.
                Dim tmpTransaction As SQLiteTransaction = newDBConnection.BeginTransaction

                Dim SQLite As SQLiteCommand = newDBConnection.CreateCommand

                ' Create Tables
                If CreateMode And NewDBMode.CreateTables Then

                    ' Configuration
                    ' -------------
                    ExecuteQuery(SQLite, "CREATE TABLE Config (ID INTEGER PRIMARY KEY NOT NULL UNIQUE,tItem TEXT,mConfig TEXT,tsCreated DATETIME);")

                    'Main Table
                    'FileTyp: 0= NODB64, 1=D64,......
                    'iBlocksfree: only used for D64, D71, etc.
                    'ArchiveTyp 1=C64., 2=Amiga, 3=ADos-Files
                    ' ---------------------------------------------------------------------------------------------------------
                    tSQL = "CREATE TABLE MainFiles (ID INTEGER PRIMARY KEY NOT NULL UNIQUE" & _
                        ",tFileName TEXT" & _
                        ",tType TEXT" & _
                        ",tPath TEXT" & _
                        ",tUnpackPath TEXT" & _
                        ",tImage TEXT" & _
                        ",iFileType INTEGER" & _
                        ",iBlocksfree INTEGER" & _
                        ",iArchivType INTEGER" & _
                        ",tsCreated DATETIME" & _
                        ",tsChanged DATETIME" & _
                        ",tsLastStarted DATETIME" & _
                        ",iFavorite INTEGER Default 0"

                    ' The extra columns are present only when UpdateOldArchiv is True, so code
                    ' that reads them must expect them to be absent in new archives.
                    If UpdateOldArchiv Then tSQL &= ",iGB INTEGER"
                    ExecuteQuery(SQLite, tSQL & ")")

                    ' Detail Datei
                    ' ---------------------------------------------------------------------------------------------------------
                    tSQL = "CREATE TABLE C64Files (ID INTEGER PRIMARY KEY NOT NULL UNIQUE" & _
                            ",MainFiles_ID INTEGER" & _
                            ",tProgram TEXT" & _
                            ",tExtension TEXT" & _
                            ",iIndex INTEGER" & _
                            ",iSize INTEGER" & _
                            ",iStartCount INTEGER" & _
                            ",tMemo TEXT" & _
                            ",tStartProg TEXT" & _
                            ",tStartParam TEXT" & _
                            ",tsCreated DATETIME" & _
                            ",tsLastStarted DATETIME" & _
                            ",iFavorite INTEGER"
                    If UpdateOldArchiv Then tSQL &= ",tOrgProgram TEXT,Category_ID INTEGER,iGB_ID INTEGER"
                    ExecuteQuery(SQLite, tSQL & ")")

                    ' Detail History
                    ' ---------------------------------------------------------------------------------------------------------
                    ExecuteQuery(SQLite, "CREATE TABLE History (ID INTEGER PRIMARY KEY NOT NULL UNIQUE" & _
                            ",MainFiles_ID INTEGER" & _
                            ",C64Files_ID INTEGER" & _
                            ",tProg TEXT" & _
                            ",tParam TEXT" & _
                            ",tsStarted DATETIME" & _
                            ")")

                    If UpdateOldArchiv Then
                        ExecuteQuery(SQLite, "CREATE TABLE Category (ID INTEGER PRIMARY KEY NOT NULL UNIQUE,tCategory TEXT)")
                    End If
                End If

                ' Create Indexes
                If CreateMode And NewDBMode.CreateIndexes Then
                    ' The version row goes into Config, so the Config table must already exist. It
                    ' is written only when CreateIndexes is requested, not when only CreateTables
                    ' is requested.
                    WriteDBVersion(SQLite)

                    ExecuteQuery(SQLite, "CREATE INDEX IDX_MainFiles_FileName ON MainFiles (tFileName ASC)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_MainFiles_FileType ON MainFiles (iFileType ASC)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_MainFiles_Type ON MainFiles (tType ASC)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_MainFiles_Path ON MainFiles (tPath ASC)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_MainFiles_Favorite ON MainFiles (iFavorite)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_C64Files_MainFiles ON C64Files (MainFiles_ID ASC)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_C64Files_Program ON C64Files (tProgram ASC)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_C64Files_Favorite ON C64Files (iFavorite)")
                    ExecuteQuery(SQLite, "CREATE INDEX IDX_History_LastStarted ON History (tsStarted ASC)")

                    If UpdateOldArchiv Then ExecuteQuery(SQLite, "CREATE INDEX IDX_Category_Category ON Category (tCategory ASC)")
                End If

                SQLite.Dispose()

                tmpTransaction.Commit()
                newDBConnection.Close()
                newDBConnection.Dispose()
                Return tNewDB
            End Using

        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, "CreateNewDB", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' This method returns a repaired string that is used as search in a SQL statment;
    ''' it adds for example % to the search-string
    ''' </summary>
    ''' <param name="tField">String that holds the SQL field</param>
    ''' <param name="tSearch">This is the String that is searched for</param>
    ''' <param name="tSearchCondition">This determines the position of the search logic for the search-string</param>
    ''' <returns>a String for the SQL statement</returns>
    ''' <remarks>
    ''' tSearchCondition:
    ''' 0 = Ende % Joker entspricht *,? ist Zeichen
    ''' 1 = Anfang % Joker Entspricht ?,* ist Zeichen
    ''' 2 = % am Anfang u. Ende (A V G)
    ''' strings werden mit Hochkommata (') versehen und können Joker-Zeichen(* u ?) enthalten
    ''' Das Joker-Zeichen dient als Name-Joker.
    ''' </remarks>
    Public Function CheckSearchField(ByVal tField As String, ByVal tSearch As String, ByVal tSearchCondition As String) As String
        If tSearch <> "" Then
            ' Single quotes are doubled because the value is pasted into the SQL as a quoted
            ' literal: O'Neil becomes 'O''Neil'.
            tSearch = Replace(tSearch, "'", "''")

            If tSearchCondition <> "" Then
                ' Any condition other than "0" is a Config key, and the setting stored under that
                ' key replaces it. The Select below only adds "like" for the values "0" and "1".
                If tSearchCondition <> "0" Then tSearchCondition = Config.Item(tSearchCondition).Value

                ' In this branch the caller's % characters are removed, so only the wildcards
                ' added here reach the LIKE pattern. Example: condition "0" with "abc" gives
                ' "tProgram like 'abc%'".
                tSearch = Replace(tSearch, "%", "")
                Select Case tSearchCondition
                    Case "0"
                        tField = tField & " like"
                        tSearch = tSearch & "%"
                    Case "1"
                        tField = tField & " Like "
                        tSearch = "%" & tSearch & "%"
                End Select
            Else
                ' With no condition, a search that already has % is used as it is. A * becomes %,
                ' for example "a*b" gives 'a%b'. A search with _ is kept as a single-character
                ' pattern. Anything else is wrapped, so "ab" gives '%ab%'.
                If Not tSearch.Contains("%") Then
                    If tSearch.Contains("*") Then
                        tSearch = Replace(tSearch, "*", "%")
                    ElseIf tSearch.Contains("_") Then
                    Else
                        tSearch = "%" & tSearch & "%"
                    End If
                End If
            End If
        End If

        ' An empty search still returns a clause, in the form "field ''".
        Return tField & " '" & tSearch & "'"
    End Function

    ''' <summary>
    ''' Converts a Date to SQL Format
    ''' </summary>
    ''' <param name="D">A valid Date Variable</param>
    ''' <returns>a String</returns>
    ''' <remarks>YYYY-MM-DD HH:MM:SS</remarks>
    Public Function DateToSQL(ByVal D As Date) As String
        ' Fixed-width, zero-padded, 24-hour fields mean that a text comparison in SQL orders the
        ' values by time.
        Dim tS As String = D.ToString("yyyy") + "-" + D.ToString("MM") + "-" + D.ToString("dd") + " " + D.ToString("HH") + ":" + D.ToString("mm") + ":" + D.ToString("ss")
        Return tS
    End Function

    ''' <summary>
    ''' Loescht alle Files in C64Files und History mit der Archiv File ID 
    ''' </summary>
    ''' <param name="cmdDelete"></param>
    ''' <param name="iMainFileID">Archiv ID (MainFiles_ID) </param>
    ''' <remarks></remarks>
    Public Sub DeleteAllC64Files(ByVal cmdDelete As SQLiteCommand, ByVal iMainFileID As Integer)
        ' The same command object is reused, so its CommandText is overwritten for each statement
        ' and afterwards holds the last one run.
        cmdDelete.CommandText = "Delete From C64Files where MainFiles_ID=" & iMainFileID
        cmdDelete.ExecuteNonQuery()
        cmdDelete.CommandText = "Delete From History where MainFiles_ID=" & iMainFileID
        cmdDelete.ExecuteNonQuery()
    End Sub

    ''' <summary>
    '''  Loescht File in C64Files und History mit der File ID 
    ''' </summary>
    ''' <param name="cmdDelete"></param>
    ''' <param name="iID">C64 File ID </param>
    ''' <remarks></remarks>
    Public Sub DeleteC64File(ByVal cmdDelete As SQLiteCommand, ByVal iID As Integer)
        cmdDelete.CommandText = "Delete From C64Files where ID=" & iID
        cmdDelete.ExecuteNonQuery()
        cmdDelete.CommandText = "Delete From History where C64Files_ID=" & iID
        cmdDelete.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Received an fileID, delete archiv on database
    ''' </summary>
    ''' <param name="cmdDelete"></param>
    ''' <param name="iID"></param>
    ''' <remarks></remarks>
    Public Sub DeleteMainFile(ByVal cmdDelete As SQLiteCommand, ByVal iID As Integer)
        ' Delete archive
        ' --------------
        cmdDelete.CommandText = "Delete From MainFiles where ID=" & iID
        ' The archive row is removed first, and then its programs and history are removed through
        ' MainFiles_ID using the same command.
        cmdDelete.ExecuteNonQuery()
        ' Delete detail
        DeleteAllC64Files(cmdDelete, iID)
    End Sub

    ''' <summary>
    ''' Executes a non-select SQL statment
    ''' </summary>
    ''' <param name="SQLcommand"></param>
    ''' <param name="tQuery">The SQL statement</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ExecuteQuery(ByVal SQLcommand As SQLiteCommand, ByVal tQuery As String) As Boolean
        SQLcommand.CommandText = tQuery
        SQLcommand.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Fügt den ZIP Path und den den entpackten Path zusammen und fuegt die Groesse hinzu
    ''' </summary>
    ''' <param name="myInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetActPathWithSize(ByVal myInfo As FileSearchInfo) As String
        Return GetActPath(myInfo.OriginalZipFilePath, myInfo.UnpackPath, myInfo.Path) & " (" & GetFileSize(myInfo.FileLen, myInfo.FileTyp) & ")"
    End Function

    ''' <summary>
    ''' Fügt den ZIP Path und den den entpackten Path zusammen
    ''' </summary>
    ''' <param name="myInfo">Info containt</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetActPath(myInfo As FileSearchInfo) As String
        Return GetActPath(myInfo.OriginalZipFilePath, myInfo.UnpackPath, myInfo.Path)
    End Function

    ''' <summary>
    ''' Join archive and unzip path
    ''' </summary>
    Public Function GetActPath(ByVal OrgZipFilePath As String, ByVal UnpackPath As String, ByVal TempPath As String) As String
        ' When UnpackPath is empty, TempPath is returned and OrgZipFilePath is ignored. Otherwise
        ' the two parts are joined with a backslash.
        If UnpackPath = "" Then
            Return TempPath
        Else
            Return OrgZipFilePath & "\" & UnpackPath
        End If
    End Function

    ''' <summary>
    ''' Returns a dataset for given Sql Query
    ''' </summary>
    ''' <param name="QueryString">SQL query</param>
    ''' <returns>a DataSet</returns>
    ''' <remarks></remarks>
    Friend Function GetDataSet(ByVal QueryString As String) As DataSet
        ' ConnectionPath is used as the full connection string, so it must be set before this is
        ' called. A failed Fill returns Nothing.
        Dim SQL As New SQLiteDataAdapter(QueryString, ConnectionPath)

        Using ds As New DataSet
            Try
                SQL.Fill(ds)
                GetDataSet = ds
            Catch ex As Exception
                GetDataSet = Nothing
            End Try
            SQL.Dispose()
        End Using
    End Function

    ''' <summary>
    ''' Returns a datareader for a given SQL Statment
    ''' </summary>
    ''' <param name="QueryString">SQL query</param>
    ''' <param name="DBConnection">Database connection</param>
    ''' <returns>a DataReader</returns>
    ''' <remarks></remarks>
    Friend Function GetDataReader(ByVal QueryString As String, ByVal DBConnection As SQLiteConnection) As SQLiteDataReader
        Dim SQL As New SQLiteCommand(QueryString, DBConnection)
        Try
            GetDataReader = SQL.ExecuteReader()
        Catch ex As Exception
            GetDataReader = Nothing
        End Try
        SQL.Dispose()
    End Function

    ''' <summary>
    ''' Returns a value for a given SQL Statement from the database
    ''' </summary>
    ''' <param name="tSql">SQL query</param>
    ''' <param name="DBConnection">Database connection</param>
    ''' <returns>the requested value</returns>
    ''' <remarks></remarks>
    Friend Function GetValue(ByVal tSql As String, ByVal DBConnection As SQLiteConnection) As Object
        Using myValue As SQLiteDataReader = GetDataReader(tSql, DBConnection)
            ' Nothing means either that the query failed or that it returned no rows. A NULL in
            ' the first column comes back as DBNull.
            If myValue Is Nothing Then Return Nothing
            If Not myValue.HasRows Then Return Nothing

            myValue.Read()
            ' Only the first column of the first row is returned.
            Return myValue.GetValue(0)
        End Using
    End Function

    ''' <summary>
    ''' Check if the given archiv string is a LHA file
    ''' </summary>
    ''' <param name="Zippath">a full path with filename</param>
    ''' <param name="Unpackpath">if in a archive, this should be filled with the path within the lha</param>
    ''' <returns>TRUE or FALSE</returns>
    ''' <remarks></remarks>
    Public Function IsLHAFiles(ByVal Zippath As String, ByVal Unpackpath As String) As Boolean
        ' The check ignores case. Unpackpath must not be Nothing unless Zippath already ends with
        ' .LHA, because OrElse only evaluates it in that case.
        Return Zippath.ToUpper.EndsWith(".LHA") OrElse Unpackpath.ToUpper.Contains(".LHA\")
    End Function

    ''' <summary>
    ''' Check if the given archiv string is a tar.gz
    ''' </summary>
    ''' <param name="Zippath">a full path with filename</param>
    ''' <param name="Unpackpath">if in a archive, this should be filled with the path within the targz</param>
    ''' <returns>TRUE or FALSE</returns>
    ''' <remarks></remarks>
    Public Function IsTARGZFile(ByVal Zippath As String, ByVal Unpackpath As String) As Boolean
        ' The suffix has no leading dot, so any name ending in TAR.GZ matches, and TAR.GZ anywhere
        ' inside Unpackpath also matches.
        Return Zippath.ToUpper.EndsWith("TAR.GZ") OrElse _
            Unpackpath.ToUpper.Contains("TAR.GZ")
    End Function

    ''' <summary>
    ''' Receives the DB version and compares it with the programm version
    ''' </summary>
    ''' <param name="ds">Dataset from database with "Version" row</param>
    ''' <returns>True if correct DB, false if out of date or other problem</returns>
    ''' <remarks></remarks>
    Public Function CheckDBVersion(ByVal ds As DataSet) As Boolean
        Dim Compatible As Boolean = False
        Try
            ' Wenn die DB-Version hoeher als die Software ist, warnung anzeigen
            ' -----------------------------------------------------------------
            If ds.Tables(0).Rows(0)(0).ToString.Substring(0, 3) > GetVersion() Then
                MessageBox.Show("This database requires the latest version of the C64-Archiv. Please update the C64-Archiv!", "Update", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Compatible = True
            End If

        Catch ex As Exception

        End Try
        Return Compatible
    End Function

    ''' <summary>
    ''' Return a formated Select-Item-Title for a SQL Query
    ''' </summary>
    ''' <param name="tField">SQL Field</param>
    ''' <param name="tName">Orig Titlename</param>
    ''' <param name="fTranslate">Translate</param>
    ''' <returns>
    ''' Field as Translate
    ''' if the translation and "field" is the same, the translation is forced to the first letter to become uppercase
    ''' </returns>
    ''' <remarks></remarks>
    Public Function MakeFieldName(ByVal tField As String, ByVal tName As String, Optional ByVal fTranslate As Boolean = True) As String
        If fTranslate Then
            tName = TranslateText(tName)
        End If
        ' The name, translated or not, is placed inside [ ] as an alias, so its square brackets are
        ' replaced by "-". Dots are also replaced when a language file is set.
        tName = Replace(tName, "[", "-")
        tName = Replace(tName, "]", "-")
        If Config("LanguageFile").Value <> "" Then tName = Replace(tName, ".", " ")
        ' When the name equals the field name, the bare field is returned with only its
        ' first letter in uppercase, for example "name" becomes "Name", instead of an alias.
        If tField.ToUpper = tName.ToUpper Then
            Return UCase(Left(tName, 1)) & LCase(Mid(tName, 2))
        Else
            Return tField & " as [" & tName & "]"
        End If
    End Function

    ''' <summary>
    ''' write the new version to the current database
    ''' </summary>
    ''' <param name="SQlCommand"></param>
    ''' <remarks></remarks>
    Public Sub WriteDBVersion(ByVal SQlCommand As SQLiteCommand)
        ' The NULL ID lets SQLite assign the row ID. Every call inserts another Version row rather
        ' than updating an existing one.
        ExecuteQuery(SQlCommand,
                     "INSERT INTO Config (ID,tItem,mConfig,tsCreated) Values " & _
                     "(NULL,'Version','" & GetVersion() & "','" & DateToSQL(Date.Now) & "')")
    End Sub


End Module
