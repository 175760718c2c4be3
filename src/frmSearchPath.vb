''' <summary>
''' Dialog that lets the user pick one lost directory, or all of them, plus a new folder to search
''' in. The caller passes a DataSet whose first table holds rows with tPath and X columns; on first
''' activation the combo box is filled with the distinct directories of rows where X is not null, in
''' sorted order. The new folder comes from the constructor argument or from the folder picker, and
''' OK is enabled once one is set. After an OK result the caller reads SearchPath (empty meaning
''' all) and NewPath.
''' </summary>
Public Class frmSearchPath

    Public dsLostPath As DataSet
    Public SearchPath As String = ""
    Public NewPath As String

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal LostPath As DataSet, ByVal tNewPath As String)
        Me.New()

        dsLostPath = LostPath
        If tNewPath <> "" Then
            lblNewPath.Text = QualifyPath(tNewPath)
            cmdOK.Enabled = True
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()


    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK

        ' Index 0 is the "Alle" entry, so SearchPath keeps its empty default, meaning all
        ' directories.
        If cboLostPath.SelectedIndex <> 0 Then
            SearchPath = cboLostPath.SelectedItem.ToString
        End If

        NewPath = lblNewPath.Text
        Me.Close()

    End Sub

    Private Sub frmSearchPath_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)

    End Sub

    Private Sub frmSearchPath_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        SetWindowPos(Me)
        TranslateForm(Me, True, False)

    End Sub

    Private Sub frmSearchPath_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.Shown

        Static loaded As Boolean
        Dim i, ii As Integer
        Dim Path As SortedList
        Dim NPath, SPath As String

        ' Activated fires again on every refocus; the item count check keeps the list from being
        ' filled twice.
        If loaded = False AndAlso cboLostPath.Items.Count <= 0 Then

            i = 0
            Path = New SortedList
            NPath = ""
            SPath = ""

            ' "Alle" stays first; sorted with the paths it would follow those starting with "/".
            cboLostPath.Items.Add(TranslateText("Alle"))

            For Each dRow As DataRow In dsLostPath.Tables(0).Rows

                NPath = ExtractDir(dRow.Item("tPath").ToString)

                ' SPath holds the previous row's directory, so consecutive rows in the same
                ' directory skip the lookup; the SortedList still catches repeats that are not
                ' adjacent.
                If IsDBNull(dRow.Item("X")) = False AndAlso
                NPath <> SPath Then
                    SPath = NPath

                    If Path.ContainsKey(NPath) = False Then
                        i += 1
                        Path.Add(NPath, i)
                    End If
                End If

            Next

            For Each s As String In Path.Keys
                cboLostPath.Items.Add(s)
            Next

            cboLostPath.SelectedIndex = 0
        End If

    End Sub

    Private Sub cmdPath_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPath.Click

        Dim strPath As String = lblNewPath.Text

        ' With no folder chosen yet, the picker starts at the configured import folder.
        If strPath.Length = 0 Then
            strPath = Config("ImportFolder").Value
        End If

        strPath = OpenFolder("Ordner importieren", strPath, Me)

        If strPath <> "" Then
            lblNewPath.Text = QualifyPath(strPath)
            cmdOK.Enabled = True
        End If


    End Sub

End Class
