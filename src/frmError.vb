''' <summary>
''' Lists a caller-supplied map of file paths to error messages, lets the user copy every message to
''' the clipboard, and opens the location behind a selected entry. ErrorList must be assigned before
''' the form loads, because Load reads it to fill both the list and the clipboard text. Double-click
''' and the path button both run ShowPath, and the button is enabled only while an item is selected.
''' </summary>
Public Class frmError
    Public ErrorList As Dictionary(Of String, String)
    Private mClipboard As New System.Text.StringBuilder

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub frmError_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
    End Sub

    Private Sub frmError_Load(sender As Object, e As EventArgs) Handles Me.Load
        SetWindowPos(Me, False)
        TranslateForm(Me, True, False)

        mClipboard.Clear()

        With lvErrors
            ' The zero-width first column keeps the path out of sight while ShowPath still reads
            ' it from the item text.
            .Columns.Add("Pfad", 0)
            .Columns.Add(TranslateText("Fehler"), -2, HorizontalAlignment.Left)
            .HeaderStyle = ColumnHeaderStyle.None

            For Each de_key As String In ErrorList.Keys
                lvErrors.Items.Add(de_key).SubItems.Add(ErrorList.Item(de_key))
                ' Each message is prefixed with a newline, so the copied text begins with an empty
                ' line.
                mClipboard.Append(Environment.NewLine & ErrorList.Item(de_key))
            Next
        End With
    End Sub

    Private Sub lvErrors_DoubleClick(sender As Object, e As EventArgs) Handles lvErrors.DoubleClick
        ShowPath()
    End Sub
    Private Sub ShowPath()
        If lvErrors.SelectedItems.Count > 0 Then
            Dim mPath As String = lvErrors.SelectedItems.Item(0).SubItems(0).Text
            Dim mArchivIndex As Integer = 0
            Dim mArchivIndexLast As Integer = 0

            For Each mArchive As String In Split(".ZIP;.7Z;.RAR;.GZ;.LHA;.ISO", ";")
                Dim mSearch As String = mArchive.ToLower & "\"
                If mPath.ToLower.Contains(mSearch) Then
                    ' Only the first match of each extension is used. For "c:\a.zip\b.7z\f.txt",
                    ' .ZIP gives 4+4=8, then .7Z moves 8 into mArchivIndexLast and gives 10+3=13.
                    If mArchivIndex <> 0 Then mArchivIndexLast = mArchivIndex
                    mArchivIndex = mPath.ToLower.IndexOf(mSearch) + mArchive.Length
                End If
            Next

            ' Archiv wurde nicht gefunden
            ' Test auf Zusatzinfos in Klammern
            If mArchivIndex = 0 Then
                If GetFileExtension(mPath).Contains(" (") Then
                    For mIndex As Integer = mPath.Length - 1 To 1 Step -1
                        ' Scanning backwards finds the last " (", so "c:\x\f.bin (1 MB)" is cut to
                        ' "c:\x\f.bin".
                        If mPath.Substring(mIndex - 1, 2) = " (" Then
                            mPath = mPath.Substring(0, mIndex - 1)
                            Exit For
                        End If
                    Next
                End If
            Else
                ' Of the last two matches the earlier one wins, so the example opens "c:\a.zip".
                If mArchivIndexLast <> 0 AndAlso mArchivIndexLast < mArchivIndex Then mArchivIndex = mArchivIndexLast
                mPath = mPath.Substring(0, mArchivIndex)
            End If

            OpenFilePath(mPath)
        End If
    End Sub

    Private Sub cmdClipboard_Click(sender As Object, e As EventArgs) Handles cmdClipboard.Click
        ' Clipboard.SetText rejects an empty string.
        If mClipboard.Length <> 0 Then
            Clipboard.SetText(mClipboard.ToString)
        End If
    End Sub

    Private Sub cmdPath_Click(sender As Object, e As EventArgs) Handles cmdPath.Click
        ShowPath()
    End Sub

    Private Sub lvErrors_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvErrors.SelectedIndexChanged
        cmdPath.Enabled = lvErrors.SelectedItems.Count > 0
    End Sub
End Class
