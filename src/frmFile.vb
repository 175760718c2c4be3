' A dialog that renames one file recorded in the MainFiles SQLite table. On load it reads the row
' for ActID, splits the stored name into an editable base name and a fixed extension label, and
' remembers the old path and base name. On OK, CheckFile renames or moves the file on disk, then
' points the row at the new name and path. For Z64 entries it handles four numbered part files
' together. The form needs the constructor that takes the ID and image list, because Load indexes
' ImgList.
Imports System.Data
Imports System.Data.SQLite

Public Class frmFile
    Public ActID As Integer
    ''' <summary>
    ''' Set when an existing target was replaced and its own MainFiles row was deleted, so callers
    ''' can read it after the dialog closes.
    ''' </summary>
    Public FileOverwritten As Boolean
    Private ActFileType As FileType
    Private Changed As Boolean
    Private ImgList As ImageList
    Private OldFilePath As String
    ''' <summary>
    ''' Base name without extension as loaded, used to detect an unchanged entry.
    ''' </summary>
    Private tOldFileName As String

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The caller sees OK only when a rename was actually written; an unchanged name closes with
    ''' None.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If CheckFile() Then
            If Changed Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the name is unchanged, or when the disk operation and the database update
    ''' both succeed. An empty name, a missing source, a declined overwrite or an exception leaves
    ''' it False, and the form stays open.
    ''' </summary>
    Private Function CheckFile() As Boolean
        Dim tNewFileName As String = txtFile.Text
        Dim CheckFail As Boolean = False
        Changed = False
        CheckFile = False
        FileOverwritten = False
        If tNewFileName = "" Then
            MessageBox.Show(TranslateText("Bitte geben Sie einen Dateinamen an!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtFile.Select()
        ElseIf tNewFileName = tOldFileName Then
            CheckFile = True
            Exit Function
        Else
            Try
                Dim tNewFullName As String = tNewFileName & Me.lblExtension.Text
                ' The target always stays in the old file's folder; only the name changes.
                Dim tPath As String = QualifyPath(ExtractDir(OldFilePath))
                Dim tNewFile As String = tPath & tNewFullName
                ' A Z64 set is stored under its part-1 name, so base "b" with ".z64" becomes tPath
                ' & "1!b.z64".
                If ActFileType = FileType.Z64 Then tNewFile = tPath & "1!" & tNewFullName
                If ActFileType = FileType.Z64 Then
                    ' The old part-1 name is checked before anything is moved.
                    If Not CheckExistZ64Files(OldFilePath, "1!" & tOldFileName & Me.lblExtension.Text, True) Then Exit Function
                Else
                    If Not FileExistsMsg(OldFilePath, Me.Text) Then Exit Function
                End If
                ' Only this single path is tested, which for Z64 is the part-1 file.
                If FileExists(tNewFile) Then
                    If MessageBox.Show(TranslateText("Datei ist schon vorhanden: ") & tNewFile & vbCrLf & vbCrLf & TranslateText("Soll die Datei überschrieben werden?"), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        If ActFileType = FileType.Z64 Then
                            Dim tOldFullFileName As String
                            ' All four parts are moved with overwrite, and tNewFile is then reset
                            ' to part 1, since the loop leaves it pointing at part 4.
                            For i As Integer = 1 To 4
                                tOldFullFileName = tPath & i.ToString & "!" & tOldFileName & Me.lblExtension.Text
                                tNewFile = tPath & i.ToString & "!" & tNewFullName
                                My.Computer.FileSystem.MoveFile(tOldFullFileName, tNewFile, True)
                            Next
                            tNewFile = tPath & "1!" & tNewFullName
                        Else
                            My.Computer.FileSystem.MoveFile(OldFilePath, tNewFile, True)
                        End If
                        FileOverwritten = True
                    Else
                        CheckFail = True
                    End If
                ElseIf ActFileType = FileType.Z64 Then
                    For i As Integer = 1 To 4
                        Dim tOldFullFileName As String = tPath & i.ToString & "!" & tOldFileName & Me.lblExtension.Text
                        ' RenameFile takes a bare name, not a path, so the numbered prefix is
                        ' rebuilt here for each part.
                        My.Computer.FileSystem.RenameFile(tOldFullFileName, i.ToString & "!" & tNewFullName)
                    Next
                    tNewFile = tPath & "1!" & tNewFullName
                Else
                    My.Computer.FileSystem.RenameFile(OldFilePath, tNewFullName)
                End If
                If Not CheckFail Then
                    Using connection As New SQLite.SQLiteConnection(ConnectionPath)
                        connection.Open()
                        Dim command As New SQLite.SQLiteCommand(connection)
                        ' The overwritten target's row is found by its path and deleted before
                        ' this row takes that path. If no row exists, FileOverwritten is cleared,
                        ' so it reports only overwrites that touched the table.
                        If FileOverwritten Then
                            command.CommandText = "Select ID From MainFiles where tPath=@tPath"
                            command.Parameters.Add(New SQLiteParameter("@tPath", tNewFile))
                            Dim idObj As Object = command.ExecuteScalar()
                            command.Parameters.Clear()
                            If IsNothing(idObj) Then
                                FileOverwritten = False
                            Else
                                DeleteMainFile(command, CInt(idObj))
                            End If
                        End If
                        ' tPath holds the full new path, which is the part-1 path for Z64.
                        command.CommandText = "UPDATE MainFiles SET tFilename=@tNewFile,tPath=@tNewPath WHERE ID = @ID;"
                        With command.Parameters
                            .Add(New SQLiteParameter("@tNewFile", tNewFullName))
                            .Add(New SQLiteParameter("@tNewPath", tNewFile))
                            .Add(New SQLiteParameter("@ID", ActID))
                        End With
                        command.ExecuteNonQuery()
                    End Using
                    Changed = True
                    CheckFile = True
                End If
            Catch ex As Exception
                MessageBox.Show("Error: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Function

    Private Sub frmFile_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
    End Sub

    Private Sub frmFile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetWindowPos(Me)
        TranslateForm(Me, True, False)
        Try
            ' Only the first row is read, so the ID is assumed to exist.
            Dim ds As DataSet = GetDataSet("Select * From MainFiles where ID=" & ActID.ToString)
            If Not IsNothing(ds) Then
                Dim dr As DataRow = ds.Tables(0).Rows(0)
                Dim tFile As String = dr("tPath").ToString
                OldFilePath = tFile
                ' "game.z64" gives the text "game" and the label ".z64"; a name with no extension
                ' keeps an empty label, so rejoining the two reproduces the stored name.
                If GetFileExtension(dr("tFileName").ToString) = "" Then
                    txtFile.Text = dr("tFileName").ToString
                    lblExtension.Text = ""
                Else
                    txtFile.Text = GetOnlyFileName(dr("tFileName").ToString)
                    lblExtension.Text = "." & GetFileExtension(dr("tFileName").ToString)
                End If
                tOldFileName = txtFile.Text
                lblCreated.Text = dr("tsChanged").ToString
                lblImported.Text = dr("tsCreated").ToString
                ActFileType = CType(dr("iFileType"), FileType)
                ' iFileType is one-based while the image list is zero-based, hence the minus one.
                picType.Image = ImgList.Images(CInt(dr("iFileType")) - 1)
                ' An entry with an unpack path lies inside an archive, so renaming is disabled and
                ' the displayed path is extended by the inner path.
                If dr("tUnpackPath").ToString <> "" Then
                    txtFile.Enabled = False
                    tFile &= "\" & dr("tUnpackPath").ToString
                    picZip.Image = ImgList.Images(CInt(FileTypes.GetFileProperty(FileType.ZIP).Type) - 1)
                End If
                lblTempPath.Text = tFile
                ToolTip1.SetToolTip(lblTempPath, tFile)
                dr = Nothing
                ds = Nothing
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Both values must be set before Load runs, which reads ActID and ImgList.
    ''' </summary>
    Public Sub New(ByVal FileID As Integer, ByVal ActImageList As ImageList)
        Me.New()
        ActID = FileID
        ImgList = ActImageList
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub txtFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFile.KeyDown
    End Sub

End Class
