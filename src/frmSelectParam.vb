' Lets the user pick one parameter from the .prm files in the application's Param folder. On the
' first Load, the form lists the files in a combo box and preselects one that matches the
' emulator. Selecting a file parses it once into the ParamsList dictionary, keyed by file name.
' FillGrid then shows that file's entries, filtered by the search box. OK or a double-click copies
' the chosen entry into Parameter and hides the form instead of disposing it, so the instance can
' be shown again.
Imports System.IO

Public Class frmSelectParam

    'General
    Public Parameter As String
    Public LastEmu As String

    'Private
    Private mEmuType As Emutype
    Private cLvwSort As modListViewSorter.ListViewSort
    Private tParamPath As String

    ''' <summary>
    ''' Parameter starts as the current value, so it is kept unchanged when the user cancels or
    ''' selects nothing.
    ''' </summary>
    Sub New(ByVal EmuType As Emutype, ByVal ActParam As String)
        Me.New
        mEmuType = EmuType
        Parameter = ActParam
    End Sub

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub cmdCancel_Click() Handles cmdCancel.Click
        Me.Hide()
    End Sub

    Private Sub cmdOK_Click() Handles cmdOK.Click
        SelectParam()
    End Sub

    Private Sub frmParam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetWindowPos(Me)

        ' Columns only exist after the first Load, so setup runs once even when the hidden form is
        ' shown again.
        If lvParams.Columns.Count = 0 Then
            TranslateForm(Me, True, False)
            With lvParams
                .Columns.Add(TranslateText("Beschreibung"), CInt(Config("ParamColWidth").Value), HorizontalAlignment.Left)
                .Columns.Add(TranslateText("Parameter"), 500, HorizontalAlignment.Left)
            End With

            'Params einlesen
            tParamPath = Config("AppPath").Value & "Param\"
            If Directory.Exists(tParamPath) Then
                Dim ParamFile As String
                For Each currentFile As String In My.Computer.FileSystem.GetFiles(tParamPath, FileIO.SearchOption.SearchTopLevelOnly, "*.prm")
                    ParamFile = GetFileName(currentFile)
                    ParamFile = GetOnlyFileName(ParamFile)
                    cboParams.Items.Add(ParamFile)
                Next
            End If

            'Default-Emu selektieren
            For i As Integer = 0 To cboParams.Items.Count - 1
                ' The default file is the first in sorted order whose first three letters equal
                ' those of the emulator's name, both upper-cased.
                If Strings.Left(cboParams.Items.Item(i).ToString, 3).ToUpper = Strings.Left(EmuNames(mEmuType), 3).ToUpper Then
                    ' Setting SelectedIndex raises SelectedValueChanged, which loads that file and
                    ' fills the grid.
                    cboParams.SelectedIndex = i
                    Exit For
                End If
            Next i
        End If
    End Sub

    Private Sub FillGrid()
        ' Stopping the timer here keeps a pending tick from refilling the grid a second time.
        SearchTimer.Enabled = False
        If cboParams.Text <> "" Then
            With lvParams
                .Items.Clear()
                .BeginUpdate()
                Dim Leftcol As String
                Dim Rightcol As String

                If ParamsList.ContainsKey(cboParams.Text) Then
                    Cursor = Cursors.WaitCursor

                    Dim csl As SortedList = ParamsList(cboParams.Text)
                    For Each key As String In csl.Keys
                        Leftcol = key
                        Rightcol = csl.Item(key).ToString
                        ' The search is a case-insensitive substring match on the description part
                        ' only, not on the parameter key.
                        If txtSearch.Text = "" OrElse Rightcol.ToUpper.Contains(txtSearch.Text.ToUpper) Then
                            ' The description goes in the first column and the key in the second,
                            ' which SelectParam reads back.
                            lvParams.Items.Add(Rightcol).SubItems.Add(Leftcol)
                        End If
                    Next

                    csl = Nothing
                    Cursor = Cursors.Default
                End If

                .EndUpdate()
            End With

            ' The sorter is rebuilt on each fill and orders the rows by description, ascending.
            cLvwSort = New modListViewSorter.ListViewSort(lvParams, True, True)
            cLvwSort.Sort(0, SortOrder.Ascending)
        End If
    End Sub

    Private Sub frmSelectParam_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
        ' Saved here and read back as the first column's width on the next first Load.
        Config("ParamColWidth").Value = lvParams.Columns(0).Width.ToString

        'Modal?
        If e.CloseReason = CloseReason.UserClosing Then
            Me.Hide()
        End If
    End Sub

    Private Sub cboParams_SelectedValueChanged(sender As Object, e As EventArgs) Handles cboParams.SelectedValueChanged
        If cboParams.Text <> "" Then
            ReadFileParams()
        End If
    End Sub

    Private Sub ReadFileParams()
        If IsNothing(ParamsList) Then
            ParamsList = New Dictionary(Of String, SortedList)
        End If

        ' A cached file is not parsed again; later selections reuse its list.
        If Not ParamsList.ContainsKey(cboParams.Text) Then
            Try
                Dim tParamPathFile As String = tParamPath & cboParams.Text & ".prm"
                If FileExistsMsg(tParamPathFile, AppName) Then
                    Dim Lines() As String
                    Lines = File.ReadAllLines(tParamPathFile, System.Text.Encoding.UTF8)

                    Dim csl As New SortedList
                    Dim Parts() As String

                    For j As Integer = 0 To Lines.Length - 1
                        ' Only lines with exactly two non-empty parts are kept, e.g. "a@@b" gives
                        ' key a and description b, while "a@@b@@c" is skipped.
                        Parts = Split(Lines(j), "@@")
                        If Parts.Length = 2 AndAlso Parts(0).ToString <> "" AndAlso Parts(1).ToString <> "" Then
                            ' A repeated key makes Add throw; the catch then shows the message,
                            ' the file is not cached, and it is parsed again on the next
                            ' selection.
                            csl.Add(Parts(0), Parts(1))
                        End If
                    Next
                    ParamsList.Add(cboParams.Text, csl)

                End If
            Catch ex As Exception
                MessageBox.Show(TranslateText("Fehler beim Einlesen der Sprachdatei: ") & Err.Description, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        ' Runs after a cache hit or a failed read as well, refreshing the grid for the current
        ' file.
        FillGrid()
    End Sub

    Private Sub lvParams_DoubleClick(sender As Object, e As EventArgs) Handles lvParams.DoubleClick
        SelectParam()
    End Sub

    Private Sub SearchTimer_Tick(sender As Object, e As EventArgs) Handles SearchTimer.Tick
        FillGrid()
    End Sub

    Private Sub SelectParam()
        If lvParams.SelectedItems.Count > 0 Then
            Parameter = lvParams.SelectedItems(0).SubItems(1).Text
            Me.DialogResult = DialogResult.OK
        End If
        ' Hides even with nothing selected, in which case DialogResult is not set to OK here.
        Me.Hide()
    End Sub

    'Search
    Private Sub txtSearch_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
        ' Enter (character code 13) refreshes at once without waiting for the timer.
        If Asc(e.KeyChar) = 13 Then
            'suchen
            FillGrid()
        End If
    End Sub

    Private Sub txtSearch_LostFocus(sender As Object, e As EventArgs) Handles txtSearch.LostFocus
        FillGrid()
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        SearchTimer.Enabled = False
        ' Turning the timer off and on restarts its interval, so the grid only refreshes after
        ' typing pauses.
        SearchTimer.Enabled = True
    End Sub

End Class
