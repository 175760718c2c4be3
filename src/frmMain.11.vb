' Handles the main form's list, menu, welcome-wizard and sidebar events, and opens databases.
' Selecting a preview-list item fills SelectedItem from lvPreview.Tag plus the item's ID text,
' then refreshes the buttons. InitDB reads the newest Version row from an .mdb or .db file's
' Config table and may apply schema changes or show frmDBUpdate before returning whether the
' database is usable. Each sidebar compare button cycles a per-field mode stored in Config and
' reruns the search when its combo box has text.
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.IO
Imports Microsoft.Win32

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Groups what a player launch needs: current and maximum tune, the main file ID, player type,
    ''' arguments, paths and the started process.
    ''' </summary>
    Private Structure SidPlayerSettings
        Public ActTune As Integer
        Public MaxTunes As Integer
        Public MainFileID As Integer
        Public SidPlayerTyp As Sidplayer
        Public Arguments As String
        Public Path As String
        Public SidFile As String
        Public SidFilePath As String
        Public StartProcess As System.Diagnostics.Process
    End Structure

    Public Delegate Sub UpdateLabelDlg(text As String)
    Public Delegate Sub UpdateTextBoxDelg(text As String)

#Region "ChronicList Events"


    Private Sub ChronicList_LoadingTime(sender As Object, Seconds As Double, RowCount As Integer) Handles ChronicList.LoadingTime
        ShowListCaptions(SelectedLists.ChronicFiles)
    End Sub

    Private Sub ChronicList_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ChronicList.MouseUp
        Dim ht As DataGridView.HitTestInfo = ChronicList.HitTest(e.X, e.Y)
        ' A column header hit has RowIndex -1, so the type test lets header clicks through while
        ' clicks on empty grid space are dropped.
        If ht.RowIndex < 0 AndAlso ht.Type <> DataGridViewHitTestType.ColumnHeader Then Exit Sub

        If e.Button = MouseButtons.Right Then
            If ht.Type = DataGridViewHitTestType.Cell Then
                ' The row is selected before the menu opens so the menu's commands act on the
                ' clicked row, not the previous selection.
                SelectRow(ChronicList, ht.RowIndex)
                popMenu.Show(ChronicList, New Point(e.X, e.Y))
            ElseIf ht.Type = DataGridViewHitTestType.ColumnHeader Then
                ChronicList.ShowColumnDialog(e.X, e.Y)
            End If
        Else
            If ht.Type = DataGridViewHitTestType.Cell Then
                GetListItem(ChronicList, ht.RowIndex)
            End If
        End If
    End Sub

    Private Sub ChronicList_SelectionChanged(sender As Object, e As System.EventArgs) Handles ChronicList.SelectionChanged
        ' Selection changes raised while the list is still loading are ignored, so rows are only
        ' fetched once loading is over.
        If Not ChronicList.IsLoading Then
            GetListItem(ChronicList, ChronicList.CurrentRow.Index)
        End If
    End Sub

#End Region

#Region "File Preview Events"

    Private Sub lvPreview_DoubleClick(sender As Object, e As System.EventArgs) Handles lvPreview.DoubleClick
        If lvPreview.SelectedItems.Count > 0 Then
            ListDoubleClick()
        End If
    End Sub

    Private Sub lvPreview_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvPreview.ItemSelectionChanged
        ' ItemSelectionChanged fires for the item losing selection too; only the newly selected
        ' item is handled.
        If e.IsSelected Then
            SelectPreviewItem(e.Item.SubItems.Item(0).Text)
        End If
    End Sub

    Private Sub lvPreview_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lvPreview.MouseDown
        Dim HitInfo As ListViewHitTestInfo = lvPreview.HitTest(e.X, e.Y)
        ' Right-clicking empty space leaves ContextMenuStrip as it was; only a hit on an item
        ' selects it and attaches popMenu.
        If Not IsNothing(HitInfo.Item) AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
            SelectPreviewItem(HitInfo.Item.Text)
            lvPreview.ContextMenuStrip = popMenu
        End If
    End Sub

    Private Sub SelectPreviewItem(SubItemText As String)
        With SelectedItem
            .Clear()
            ' lvPreview.Tag must hold an ItemStructure, or DirectCast throws; main file ID and
            ' type come from it, not from the clicked row.
            .Mainfile_ID = DirectCast(lvPreview.Tag, ItemStructure).Mainfile_ID
            .Type = DirectCast(lvPreview.Tag, ItemStructure).Type
            ' Text "17" sets C64Files_ID to 17; "0" or non-numeric text leaves the value Clear
            ' gave it, so the selection then means the main file alone.
            If IsNumeric(SubItemText) AndAlso SubItemText <> "0" Then
                .C64Files_ID = CInt(SubItemText)
            End If
            .SelectedList = SelectedLists.PreviewList
        End With

        SetButtons()
    End Sub

    Private Sub frmC64File_FileStart(sender As Object, e As OptionChangedArgs)
        ' The option args carry the start mode in Value and the parameter dictionary in
        ' OptionParam; the IDs come from the current SelectedItem.
        StartFile(SelectedItem.Mainfile_ID, SelectedItem.C64Files_ID, CInt(e.Value), CType(e.OptionParam, Dictionary(Of Integer, strParam)))
    End Sub

#End Region

#Region "frmWizard Event"

    Private Sub frmWizard_WelcomeAction(sender As Object, e As WelcomeChangedArgs) Handles frmWizard.WelcomeAction
        ' Only NewDB reports back through e.Succeed; the import choices run their commands without
        ' setting it.
        Select Case CType(e.Action, WelcomeOptions)
            Case WelcomeOptions.NewDB
                e.Succeed = MakeNewDB()
            Case WelcomeOptions.ImportFile
                DoCommand("IMPORTFILE")
            Case WelcomeOptions.ImportFolder
                DoCommand("IMPORTFOLDER")
        End Select

    End Sub

#End Region

#Region "Profil Popup Menu"

    Private Sub popEdit_Click(sender As System.Object, e As System.EventArgs) Handles popEditProfil.Click
        If lvProfils.SelectedItems.Count > 0 Then
            ' The options key joins the second and third columns with a slash, e.g. "A" and "B"
            ' become "A/B".
            ShowOptions(lvProfils.SelectedItems(0).SubItems(1).Text & "/" & lvProfils.SelectedItems(0).SubItems(2).Text)
        End If
    End Sub

    ''' <summary>
    ''' The database entry is removed for either delete choice, even when moving the file to the
    ''' recycle bin failed. The item handles the click, so its disabled state guards the open database.
    ''' </summary>
    Private Sub popDelete_Click(sender As System.Object, e As System.EventArgs) Handles popDelete.Click
        Dim DeleteMode As Integer

        ' The value read here is written back after the dialog closes, so Config("DeleteMode")
        ' ends as it was before the dialog opened.
        DeleteMode = CInt(Config("DeleteMode").Value)
        Using Dlg As New frmDeleteFiles(0, mtDBPathToDelete)
            If Dlg.ShowDialog = DialogResult.OK Then
                If Dlg.DeleteResult = DeleteModes.DeleteFromDBandPC Then
                    Try
                        ' Mono's three-argument overload deletes a folder of that name; this one deletes the file.
                        My.Computer.FileSystem.DeleteFile(mtDBPathToDelete, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin, FileIO.UICancelOption.ThrowException)
                    Catch ex As Exception
                        MessageBox.Show(TranslateText("Datei: ") & mtDBPathToDelete & " -> " & ex.Message, TranslateText("Löschen"))
                    End Try
                End If
                RemoveDBEntry(mtDBPathToDelete)
            End If
        End Using

        Config("DeleteMode").Value = DeleteMode.ToString
    End Sub

#End Region

#Region "Init"

    ''' <summary>
    ''' Returns True when the database can be used; tNewDBPath is ByRef and may be replaced by the
    ''' update dialog's path or cleared on cancel. Extensions other than .mdb and .db return False
    ''' with no message.
    ''' </summary>
    Public Function InitDB(ByRef tNewDBPath As String, ActForm As Form) As Boolean
        Dim Hat_fehler As Boolean = False
        Dim strError As String = ""
        Dim DBDataAdapter As OleDb.OleDbDataAdapter
        Dim DBDataset As DataSet
        Dim strSQL As String
        Dim mbDone As Boolean = False
        Dim tExt As String
        Dim DBConnect As OleDbConnection = Nothing
        Dim SQLDBConnect As SQLiteConnection = Nothing
        Dim Command As SQLiteCommand = Nothing
        Dim DBVersion As String
        Dim Dlg As frmDBUpdate
        Dim ex As Exception
        Dim SQLDBVersion As String
        Dim DBUpdated As Boolean = False

        ' Upper-casing makes the match case-insensitive; ".db".ToUpper below compares against
        ' ".DB".
        tExt = IO.Path.GetExtension(tNewDBPath).ToUpper
        If tExt = ".MDB" Then
            Try
                strSQL = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & tNewDBPath & ";"
                DBConnect = New OleDbConnection(strSQL)
                DBConnect.Open()
                ' Sorting by ID descending puts the newest Version entry in the first row, which
                ' is the one read afterwards.
                DBDataAdapter = New OleDb.OleDbDataAdapter("Select mConfig From Config where tItem='Version' order by ID desc", DBConnect)

                DBDataset = New DataSet()
                DBDataAdapter.Fill(DBDataset)
                DBConnect.Close()

                If DBDataset.Tables.Count > 0 Then
                    If CheckDBVersion(DBDataset) Then
                        DBVersion = DBDataset.Tables(0).Rows(0).Item(0).ToString
                        Dlg = New frmDBUpdate(DBVersion, tNewDBPath)
                        ' OK takes the dialog's new path and marks success; any result other than
                        ' OK or Cancel is treated as an error.
                        Select Case Dlg.ShowDialog()
                            Case DialogResult.OK
                                mbDone = True
                                tNewDBPath = Dlg.NewDBPath
                            Case DialogResult.Cancel
                                ' Clearing the path keeps the final check from setting mbDone, so
                                ' a cancel returns False without an error message.
                                tNewDBPath = ""
                            Case Else
                                Hat_fehler = True
                        End Select
                        Dlg.Dispose()
                    End If
                End If

                DBDataset.Dispose()
                DBDataAdapter.Dispose()
            Catch ex
                Hat_fehler = True
                strError = ex.Message
                If DBConnect IsNot Nothing Then DBConnect.Close()
            End Try


        ElseIf tExt = ".db".ToUpper Then
            Dim OldCurrentCursor As Cursor

            OldCurrentCursor = Cursor.Current

            Cursor.Current = Cursors.WaitCursor
            Try
                SQLDBConnect = New SQLiteConnection("Data Source=" & tNewDBPath)
                SQLDBConnect.Open()
                Dim SQLDBAdapter = New System.Data.SQLite.SQLiteDataAdapter("Select mConfig From Config where tItem='Version' order by ID desc limit 1", SQLDBConnect)

                DBDataset = New DataSet()
                SQLDBAdapter.Fill(DBDataset)

                ' A database with no Version row counts as a failure to open.
                If DBDataset.Tables(0).Rows.Count = 0 Then
                    Hat_fehler = True
                Else
                    ' Versionsnummer checken
                    Hat_fehler = Not CheckDBVersion(DBDataset)
                End If

                DBDataset.Dispose()
                SQLDBAdapter.Dispose()

                If Not Hat_fehler Then
                    ' DB-Version extra checken

                    Command = SQLDBConnect.CreateCommand
                    SQLDBVersion = DBDataset.Tables(0).Rows(0).Item(0).ToString
                    ' Only a database at exactly "4.0" gets the iFavorite columns; the index step
                    ' below needs those columns to exist.
                    If SQLDBVersion = "4.0" Then
                        ExecuteQuery(Command, "ALTER TABLE MainFiles ADD COLUMN 'iFavorite' INTEGER Default 0")
                        ExecuteQuery(Command, "ALTER TABLE C64Files ADD COLUMN 'iFavorite' INTEGER")
                        DBUpdated = True
                    End If
                    ' Versions compare as text, character by character: "4.0" and "4.1" are below
                    ' "4.2". A "4.0" database therefore runs all three upgrade steps in order.
                    If SQLDBVersion < "4.2" Then
                        ' Index im Favoriten angelegt
                        ExecuteQuery(Command, "CREATE INDEX IDX_MainFiles_Favorite ON MainFiles (iFavorite)")
                        ExecuteQuery(Command, "CREATE INDEX IDX_C64Files_Favorite ON C64Files (iFavorite)")
                        DBUpdated = True
                    End If
                    If SQLDBVersion < "4.3.0" Then
                        Dim Dlg2 As New frmDBUpdate(SQLDBVersion, tNewDBPath)
                        ' A result other than OK leaves mbDone untouched; it still becomes True at
                        ' the end if no error occurred.
                        Dim dlgResult As DialogResult = Dlg2.ShowDialog(Me)
                        If dlgResult = Windows.Forms.DialogResult.OK Then
                            mbDone = True
                            DBUpdated = True
                        End If
                        Dlg2.Dispose()
                    End If

                    ' The version is written once, after all steps, and only if at least one step
                    ' ran.
                    If DBUpdated Then WriteDBVersion(Command)

                    Dim LastDBCompressed = GetValue("Select mConfig From Config where tItem='LastDBCompressed'", SQLDBConnect)
                    ' A missing LastDBCompressed row is stored as an empty string, so the setting
                    ' never keeps a value from a previously opened database.
                    If IsNothing(LastDBCompressed) Then
                        Config("LastDBCompressed").Value = ""
                    Else
                        Config("LastDBCompressed").Value = LastDBCompressed.ToString
                    End If

                    Command.Dispose()
                End If
                SQLDBConnect.Close()
            Catch ex
                Hat_fehler = True
                strError = ex.Message
                ' On any exception the command and connection are released here, since the normal
                ' path that would close them was skipped.
                If Command IsNot Nothing Then Command.Dispose()
                If SQLDBConnect IsNot Nothing Then SQLDBConnect.Close()
            End Try

            ' The wait cursor is restored on success and failure alike, because the Try above
            ' catches every exception.
            Cursor.Current = OldCurrentCursor
        End If

        If Hat_fehler Then
            ' When only the version check failed, strError is still empty and the message shows
            ' just the path.
            MessageBox.Show(Me, TranslateText("Fehler beim Öffnen der Datenbank:  @1", tNewDBPath, False) + vbNewLine + strError,
                            Application.ProductName,
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
        ElseIf tNewDBPath <> "" Then
            ' Success needs no error and a non-empty path; the path is empty only after the update
            ' dialog was cancelled.
            mbDone = True
        End If

        Return mbDone
    End Function
#End Region

#Region "Sidebuttons"

    Private Sub btnC64_Click(sender As Object, e As System.EventArgs) Handles btnC64.Click, btnImage.Click, btnPath.Click, btnMainFile.Click
        Dim btnName As String
        Dim iCompare As Integer

        ' The button name minus its three-letter prefix keys everything else, e.g. "btnC64" gives
        ' "C64", used for Config "C64Search", cboC64 and btnC64.
        btnName = CType(sender, Button).Name.Substring(3)

        ' Adds one to the stored compare mode; SetSearchCondition wraps it back to the first mode
        ' past the end.
        iCompare = CInt(Config.Item(btnName & "Search").Value) + 1
        SetSearchCondition(btnName, iCompare)
        ' Changing the mode with an empty search field only updates the button; no search is
        ' started.
        If DirectCast(splitSidebar.Panel2.Controls("cbo" & btnName), ComboBox).Text <> "" Then
            StartSearch()
        End If
    End Sub

    Private Sub SetSearchCondition(btnName As String, iCompare As Integer)
        Dim btn As Button = DirectCast(splitSidebar.Panel2.Controls("btn" & btnName), Button)
        ' With three entries in SearchCompare, an index of 3 wraps to 0.
        If iCompare > SearchCompare.Length - 1 Then iCompare = 0

        Config(btnName & "Search").Value = iCompare.ToString
        btn.Text = SearchCompare(iCompare)
        ToolTip1.SetToolTip(btn, TranslateText(SearchCompareText(iCompare)))
    End Sub

    Private Sub splitSidebar_Resize(sender As Object, e As System.EventArgs) Handles splitSidebar.Resize
        ' Arranging only while visible skips the resize events raised before the form is shown.
        If Visible Then ArrangeSearchControls()
    End Sub

#End Region

#Region "FileManager_ImportMessage"

    Private Sub FileManager_ImportMessage(MsgEvent As ImportMsgEvent)
        ' Only FileUnpackStart messages are shown; every other message type is ignored here.
        Select Case MsgEvent.MessageTyp
            Case MsgTyp.FileUnpackStart
                ShowUnpackMessage(MsgEvent.Message)
        End Select
    End Sub

#End Region

End Class
