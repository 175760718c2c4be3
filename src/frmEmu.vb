''' <summary>
''' Dialog for creating, copying or editing one emulator entry against a collection of existing
''' entries. The constructor receives that collection, the entry to edit (Nothing for a new one) and
''' a copy flag. Load fills the path list from every entry, fills the type list from EmuNames and
''' records the starting name and path. OK runs CheckForm, which validates the input, builds or
''' updates ActEmul and sets Changed. The dialog returns OK only when something changed, and the
''' caller then reads ActEmul.
''' </summary>
Public Class frmEmu

    ''' <summary>
    ''' Nothing means a new entry; after OK it holds the created or updated entry.
    ''' </summary>
    Public ActEmul As strEmu
    Private ActEmuCol As Dictionary(Of Integer, strEmu)
    ''' <summary>
    ''' Set only by CheckForm; it decides whether OK is reported to the caller.
    ''' </summary>
    Private Changed As Boolean = False
    Private mCopy As Boolean
    ''' <summary>
    ''' OldPath and OldName hold the values at load; they are blanked for new entries and copies so
    ''' that name and path always count as changed.
    ''' </summary>
    Private OldPath As String
    Private OldName As String

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdPath_Click(sender As Object, e As EventArgs) Handles cmdPath.Click
        Dim tPath As String = OpenFile("C64-Emulator auswählen", "C64-Emulator (*.exe)|*.exe", ExtractDir(Me.cboPath.Text))
        If tPath <> "" Then
            SetPath(tPath)
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        If CheckForm() Then
            If Changed Then
                Me.DialogResult = DialogResult.OK
            Else
                ' Valid but unchanged input closes the form without reporting OK.
                Me.DialogResult = DialogResult.None
            End If
            Me.Close()
        End If

    End Sub

    Private Function CheckForm() As Boolean

        Dim tName As String = Me.txtName.Text, tPath As String = Me.cboPath.Text
        Dim F As Boolean

        If tName = "" OrElse Me.cboEmus.SelectedIndex = -1 Then
            MessageBox.Show(TranslateText("Bitte geben Sie einen Emulator an!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            If tName = "" Then
                txtName.Select()
            Else
                cboEmus.Select()
            End If
            Return False
        End If

        ' Duplicate names are checked only when the name differs from the one loaded, so an edited
        ' entry may keep its own name. A copy starts from a blank OldName, so reusing the source's
        ' name is rejected.
        If tName <> OldName Then
            For Each ActEmu As strEmu In ActEmuCol.Values
                If ActEmu.Name = tName Then
                    MessageBox.Show(TranslateText("Dieser Name besteht schon!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    txtName.Select()
                    Return False
                End If
            Next
            F = True
        End If

        ' "Notepad.exe" is accepted without a file check; any other path must exist.
        If tPath = "" OrElse Not (tPath = "Notepad.exe" OrElse FileExists(tPath)) Then
            MsgBox(TranslateText("Ungültiger Emulator-Pfad: ") & tPath, MsgBoxStyle.Information)
            Return False
        End If

        ' F is true when the name or the path changed.
        F = F Or tPath <> OldPath

        If F Then
            ' For a new entry, a file name containing SIDPLAY or VSID in any case forces type 7.
            ' For example, "vsid.exe" becomes "VSID.EXE", which matches.
            If IsNothing(ActEmul) Then
                If GetFileName(tPath).ToUpper.Contains("SIDPLAY") OrElse GetFileName(tPath).ToUpper.Contains("VSID") Then
                    If cboEmus.SelectedIndex <> 7 Then
                        cboEmus.SelectedIndex = 7
                    End If
                End If
            End If

            ' The default checkbox is shown only for new, non-copied entries. Type 7 gets
            ' sidplayer defaults built from the path and name, and other types get defaults by
            ' index. An edited existing entry keeps its object and only has its fields updated.
            If chkDefault.Visible AndAlso chkDefault.Checked Then
                If Me.cboEmus.SelectedIndex = 7 Then
                    ActEmul = CreateDefaultSidplayer(tPath, tName, False)
                Else
                    ActEmul = CreateDefaultEmu(Me.cboEmus.SelectedIndex)
                End If
            ElseIf IsNothing(ActEmul) OrElse mCopy Then
                ActEmul = CreateEmul(Me.cboEmus.SelectedIndex, tName, tPath)
            End If

            ' Overrides whatever name and path the factory methods set.
            ActEmul.Name = tName
            ActEmul.Path = tPath

            Changed = True
        End If

        ' A type change alone also marks the entry changed.
        If ActEmul.EmulType <> Me.cboEmus.SelectedIndex Then
            ActEmul.EmulType = Me.cboEmus.SelectedIndex
            Changed = True
        End If

        Return True

    End Function

    Private Sub frmEmu_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        SetWindowPos(Me)

        ' Adds every known path, without duplicates, so the user can pick one. The edited entry's
        ' path is selected afterwards.
        For Each ActEmu As strEmu In ActEmuCol.Values
            SetPath(ActEmu.Path)
        Next

        Dim EmulType As Integer
        ' For a new entry, no type is selected below, so CheckForm requires the user to choose
        ' one.
        If IsNothing(ActEmul) Then
            Me.cboEmus.Select()
        Else
            EmulType = ActEmul.EmulType
            OldName = ActEmul.Name
            txtName.Text = OldName
            OldPath = ActEmul.Path
            SetPath(OldPath)
        End If

        Dim i As Integer
        For i = 0 To EmuNames.Length - 1
            With cboEmus
                If i = 0 Then
                    .Items.Add(EmuNames(0))
                Else
                    .Items.Add(EmuNames(i))
                End If
                If i = EmulType And IsNothing(ActEmul) = False Then
                    .SelectedIndex = i
                End If
            End With
        Next

        ' Copying reuses the source's values but clears OldName and OldPath, so CheckForm runs the
        ' duplicate-name check and builds a fresh entry through CreateEmul.
        If IsNothing(ActEmul) OrElse mCopy Then
            Text = TranslateText("Neuer Emulator") & "/" & TranslateText("Programm")
            OldName = ""
            OldPath = ""
            chkDefault.Visible = Not mCopy
            If chkDefault.Visible Then
                chkDefault.Checked = True
            End If
            If mCopy Then
                Me.txtName.Select()
            End If
        Else
            Text = TranslateText("Emulator") & "/" & TranslateText("Programm")
        End If

        TranslateForm(Me, False, False)

    End Sub

    ''' <summary>
    ''' Adds the path only if absent, then selects it.
    ''' </summary>
    Private Sub SetPath(tPath As String)

        If cboPath.Items.Contains(tPath) = False Then
            Me.cboPath.Items.Add(tPath)
        End If
        cboPath.SelectedIndex = cboPath.Items.IndexOf(tPath)

    End Sub

    Public Sub New()

        MyBase.New()

        InitializeComponent()

    End Sub

    Public Sub New(ByVal EmuCol As Dictionary(Of Integer, strEmu), ByRef EditEmul As strEmu, CopyEmu As Boolean)

        Me.New()

        ActEmuCol = EmuCol
        ActEmul = EditEmul
        mCopy = CopyEmu

    End Sub

    Private Sub frmEmu_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
    End Sub

    Private Sub cboEmus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboEmus.SelectedIndexChanged
        ' Matches the visibility rule set in Load, so changing the type never shows the checkbox
        ' when editing or copying.
        Me.chkDefault.Visible = IsNothing(ActEmul) And Not mCopy
    End Sub
End Class
