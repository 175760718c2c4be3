' Edits one C64Files record (its memo, the emulator or profile it starts with, and its own start
' parameters) and can pass those settings to a listener that launches the file. Load reads the
' record joined with its MainFiles row and fills the profile combo. Selecting an entry refills the
' parameter grid through FillParams, which also snapshots the grid as the baseline for change
' detection. On OK, CheckFile compares the memo, the grid text and the selected key with the
' loaded values and writes only the changed columns in one UPDATE. ActC64FileID must be set before
' the form loads, normally through the ID constructor.
Imports System.Data.SQLite

Public Class frmC64File

  ''' <summary>
  ''' Raised only by the Start button, carrying the emulator id and the grid's parameters, so the
  ''' listener can launch without anything being saved.
  ''' </summary>
  Public Event C64FileStart(ByVal sender As Object, ByVal e As OptionChangedArgs)

  ''' <summary>
  ''' Primary key of the C64Files row being edited; Load selects by it and CheckFile's UPDATE
  ''' targets it.
  ''' </summary>
  Public ActC64FileID As Integer

  ''' <summary>
  ''' Grid contents in MakeParamString form, captured each time FillParams reloads the grid;
  ''' CheckFile treats any difference from it as changed parameters.
  ''' </summary>
  Private AktProfilParams As String
  ''' <summary>
  ''' Set by CheckFile only after an UPDATE ran, and decides whether OK returns DialogResult.OK.
  ''' </summary>
  Private Changed As Boolean
  ''' <summary>
  ''' Start-program key of the file type, used as the effective choice when the record's tStartProg
  ''' is DBNull.
  ''' </summary>
  Private DefaultProfil As String = ""
  ''' <summary>
  ''' Loaded memo as text, so a DBNull memo is held as an empty string.
  ''' </summary>
  Private OldMemo As String
  ''' <summary>
  ''' Raw tStartProg value, kept untyped so it can hold DBNull and be tested with IsDBNull.
  ''' </summary>
  Private StartProg
  ''' <summary>
  ''' Stored tStartParam text, shown in the grid only while the saved emulator-level key is
  ''' selected.
  ''' </summary>
  Private StartParams As String = ""
  Private fInitForm As Boolean

#Region "Form-Events"

  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Me.Close()
  End Sub

  Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

    If Me.CheckFile() Then

      If Changed Then
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Else
        Me.DialogResult = System.Windows.Forms.DialogResult.None
      End If

      Me.Close()
    End If

  End Sub

  ''' <summary>
  ''' Returns False only when an exception is shown, which keeps the dialog open; a run with nothing
  ''' changed still returns True.
  ''' </summary>
  Private Function CheckFile() As Boolean

    Dim blnRes As Boolean
    Dim NewParams As String 'Startparameter
    Dim NewMemo
    Dim NewProfil As String
    Dim FieldChanged(2) As Boolean

    Changed = False
    blnRes = False

    Try
      'Zust. auf Memo prüfen
      NewMemo = If(Me.txtMemo.Text = "", DBNull.Value, CObj(Me.txtMemo.Text))
      FieldChanged(0) = NewMemo.ToString <> OldMemo.ToString

      'Differenzen in Profilen testen (hat sich was bei den Start-Parameter geändert)
      NewParams = MakeParamString()
      ' Any added, removed, edited or toggled row makes the text differ from the snapshot taken in
      ' FillParams.
      FieldChanged(1) = NewParams <> AktProfilParams

      'Differenzen in der Profil-Zuordnung testen
      NewProfil = DirectCast(Me.cboProfils.SelectedItem, ComboItem).Key
      Dim strkey() As String = Split(NewProfil, "\")

      ' A three-part key is a profile entry. When its parameters were edited, the file stores only
      ' the emulator part plus its own parameters, e.g. "1\3\7" is saved as "1\3".
      If strkey.Length = 3 Then

        If FieldChanged(1) Then
          NewProfil = strkey(0) & "\" & strkey(1)
        End If

      End If

      ' Compared with DefaultProfil when nothing was stored, so picking the default entry for a
      ' record without a start program counts as no change.
      FieldChanged(2) = ((IsDBNull(StartProg) AndAlso NewProfil <> DefaultProfil) OrElse (Not IsDBNull(StartProg) AndAlso NewProfil <> StartProg.ToString))

      ' Stored parameters belong to the previous start program, so they are cleared when it changes.
      If FieldChanged(2) AndAlso Not FieldChanged(1) AndAlso StartParams <> "" Then
        NewParams = ""
        FieldChanged(1) = True
      End If

      If FieldChanged(0) OrElse FieldChanged(1) OrElse FieldChanged(2) Then

        Using cn As New SQLiteConnection(ConnectionPath)
          cn.Open()

          ' The SET list is built from the flags; the outer check guarantees at least one column,
          ' and each later column adds a comma only if an earlier one was added.
          Dim cmd As New SQLiteCommand("UPDATE C64Files SET ", cn)

          If FieldChanged(0) Then
            cmd.CommandText = cmd.CommandText & "tMemo=@tMemo"
            cmd.Parameters.AddWithValue("@tMemo", NewMemo)
          End If

          If FieldChanged(1) Then

            If FieldChanged(0) Then
              cmd.CommandText = cmd.CommandText & ","
            End If

            cmd.CommandText = cmd.CommandText & "tStartParam=@tStartParam"

            If IsNothing(NewParams) Then
              cmd.Parameters.AddWithValue("@tStartParam", DBNull.Value)
            Else
              cmd.Parameters.AddWithValue("@tStartParam", NewParams)
            End If

          End If


          If FieldChanged(2) Then

            If FieldChanged(0) OrElse FieldChanged(1) Then
              cmd.CommandText = cmd.CommandText & ","
            End If

            cmd.CommandText = cmd.CommandText & "tStartProg=@tStartProg"

            If IsNothing(NewProfil) Then
              cmd.Parameters.AddWithValue("@tStartProg", DBNull.Value)
            Else
              cmd.Parameters.AddWithValue("@tStartProg", NewProfil)
            End If

          End If

          ' The ID is appended as text rather than as a parameter; it comes from the integer
          ' field.
          cmd.CommandText = cmd.CommandText & " where ID=" & Me.ActC64FileID.ToString
          cmd.ExecuteNonQuery()

          cmd = Nothing

        End Using

        Changed = True
      End If

      blnRes = True
    Catch ex As Exception
      MessageBox.Show("Error: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
      ' Reset so a failed write never reports OK to the caller.
      Changed = False
    End Try

    Return blnRes

  End Function

  ''' <summary>
  ''' Replaces all grid rows with ID, active flag and text, in the dictionary's key order; Nothing
  ''' leaves the grid empty.
  ''' </summary>
  Private Sub FillParams(ByVal Params As Dictionary(Of Integer, strParam))

    With Me.dvParams
      .Rows.Clear()
      If Not IsNothing(Params) Then

        For Each nKey As Integer In Params.Keys
          .Rows.Add(New Object() {Params(nKey).ID, Params(nKey).Aktiv, Params(nKey).Param})
        Next

      End If
      ' Mono begins the edit of the first check box before the row's values are set.
      .CancelEdit()
    End With

    ' Taken after the rows are loaded, so only the user's later edits count as changes.
    AktProfilParams = Me.MakeParamString()
    SetButtons()

  End Sub

  Private Sub frmFile_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    ' Stores the window position under the form's name; SetWindowPos in Load restores it.
    Config.Windows(Me.Name).SavePos(Me)
  End Sub

  Private Sub frmFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    SetWindowPos(Me)
    TranslateForm(Me, True, False)

    Me.ToolTip1.SetToolTip(Me.cmdNewPos, TranslateText("Neu"))
    Me.ToolTip1.SetToolTip(Me.cmdEdit, TranslateText("Bearbeiten"))
    Me.ToolTip1.SetToolTip(Me.cmdDelPos, TranslateText("Löschen"))

    ' The flag is only set around loading; the shown handlers do not read it.
    Me.fInitForm = True
    Me.txtFile.Font = New System.Drawing.Font(Config("C64Font").Value, 8, FontStyle.Bold)
    Me.lblEmu.Text = TranslateText("Emulator") & "/ " & TranslateText("Standardprofil")

    Try
      Dim ds As DataSet

      'Namen, Größe, Typ der übergebenen ID ermitteln
      ds = GetDataSet("Select iFiletype,tUnpackpath,tPath,tProgram,iSize,tExtension,tMemo,tStartProg,tStartParam From C64Files as C,MainFiles as F where C.Mainfiles_ID=F.ID And C.ID=" & ActC64FileID.ToString)

      Dim dr As DataRow

      If Not IsNothing(ds) Then

        dr = ds.Tables(0).Rows(0)

        Me.txtFile.Text = dr.Item("tProgram").ToString
        Me.lblExt.Text = dr.Item("tExtension").ToString
        Me.lblSize.Text = GetFileSize(CLng(dr.Item("iSize").ToString), CInt(dr.Item("iFiletype").ToString))
        Me.OldMemo = dr.Item("tMemo").ToString
        Me.txtMemo.Text = Me.OldMemo
        Me.StartProg = dr.Item("tStartProg")
        Me.StartParams = dr.Item("tStartParam").ToString

        Me.DefaultProfil = FileTypes.GetFileProperty(CInt(dr.Item("iFiletype").ToString)).StartProgram

        Dim strPath As String = dr.Item("tPath").ToString

        If dr.Item("tUnpackPath").ToString <> "" Then
          strPath &= "\" & dr.Item("tUnpackPath").ToString
        End If

        Me.lblPath.Text = strPath

        dr = Nothing
        ds = Nothing
      End If

      ' The entry with an empty key stands for the system choice: it disables the grid and starts
      ' with value 0.
      Me.cboProfils.Items.Add(New ComboItem("", PROFIL_SYSTEM))

      For Each nEm As Integer In gEmulList.Keys
        Dim orgname As String = gEmulList(nEm).Name

        'Eintrag in die Lese-Combobox (hier muss aber ein Profil-Item ausgewählt werden)
        Me.cboProfils.Items.Add(New ComboItem(CInt(gEmulList(nEm).EmulType) & "\" & nEm.ToString, orgname))

        For Each nProfil As Integer In gEmulList(nEm).Profils.Keys
          Me.cboProfils.Items.Add(New ComboItem(CreateStartParam(gEmulList(nEm).EmulType, nEm, gEmulList(nEm).Profils(nProfil).ID), orgname & " - " & gEmulList(nEm).Profils(nProfil).Name))
        Next

      Next

      Dim defprofil As Integer

      For i As Integer = 0 To Me.cboProfils.Items.Count - 1
        Dim CI As ComboItem

        CI = CType(Me.cboProfils.Items.Item(i), ComboItem)

        If CI.Key = DefaultProfil Then
          CI.Text &= " (" & TranslateText("Standardprofil") & ")"
          Me.cboProfils.Items.Item(i) = CI

          defprofil = i
        End If

        ' Every pass may reselect, so the last matching entry wins; each selection also runs
        ' cboProfils_SelectedValueChanged and refills the grid.
        If (Not IsDBNull(StartProg) AndAlso CI.Key = StartProg.ToString) OrElse (IsDBNull(StartProg) AndAlso CI.Key = DefaultProfil) Then
          Me.cboProfils.SelectedItem = Me.cboProfils.Items.Item(i)
        End If

      Next

      ' With no match, the default entry is used, or index 0 (the system entry) if no key equalled
      ' DefaultProfil.
      If Me.cboProfils.SelectedIndex = -1 Then
        Me.cboProfils.SelectedIndex = defprofil
      End If

    Catch ex As Exception
      MessageBox.Show("Error: " & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    Me.fInitForm = False

  End Sub

  ''' <summary>
  ''' Opens frmParam on temporary emulator and profile objects. For an edit the current row's ID and
  ''' text are passed in; for a new entry Nothing is passed.
  ''' </summary>
  Private Sub MakeParamItem(ByVal EditItem As Boolean)
    'Param in DataGrid bearbeiten / neu hinzufügen
    Dim ei As New strParam
    Dim ce As strEmu
    Dim cp As strProfile
    Dim CI As ComboItem
    Dim nID As Integer

    With Me.cboProfils

      CI = DirectCast(.SelectedItem, ComboItem)

      ' Takes the emulator type from the key's first character, so it assumes a single-digit type;
      ' the grid is disabled for the empty system key.
      ce = CreateEmul(CInt(CI.Key.Substring(0, 1)), TranslateText("Profil"), "")
      cp = AddProfil(ce, Me.txtFile.Text)

    End With

    With Me.dvParams

      ' The rows are numbered 1..n to match their grid order.
      For Each r As DataGridViewRow In .Rows 'Params aus de DG ins set übertragen (zur Prüfung auf Dubletten)
        nID += 1
        cp.Params.Add(nID, New strParam(r.Cells.Item(2).Value.ToString, CBool(r.Cells.Item(1).Value), nID))
      Next

      If EditItem Then
        'Eintrag aktualisieren
        ei.ID = CInt(Me.dvParams.CurrentRow.Cells(0).Value.ToString)
        ei.Param = Me.dvParams.CurrentRow.Cells(2).Value.ToString
      Else
        ei = Nothing 'neu
      End If

      Dim fp As New frmParam(ce, cp, ei, False)

      If fp.ShowDialog = Windows.Forms.DialogResult.OK Then

        If EditItem Then
          Me.dvParams.CurrentRow.Cells(2).Value = ei.Param

        Else

          With fp.Parameter
            Me.dvParams.Rows.Add(New Object() {.ID, .Aktiv, .Param})
          End With

          ' Scrolls to the appended last row so the new parameter is visible.
          Me.dvParams.FirstDisplayedScrollingRowIndex = Me.dvParams.Rows.Count - 1
        End If

        SetButtons()

      End If

      fp.Dispose()

    End With

  End Sub

  ''' <summary>
  ''' Serialises the grid as rows joined by "@@@", each being the parameter text, "=@=" and the
  ''' active flag as an integer. Two rows "-a" and "-b" give
  ''' "-a=@=&lt;flag&gt;@@@-b=@=&lt;flag&gt;".
  ''' </summary>
  Private Function MakeParamString() As String

    Dim sb As New Text.StringBuilder

    For Each dgr As DataGridViewRow In Me.dvParams.Rows
      If sb.Length > 0 Then sb.Append("@@@")
      sb.Append(dgr.Cells(2).Value.ToString & "=@=" & CInt(dgr.Cells(1).Value))

    Next

    Return sb.ToString

  End Function

  ''' <summary>
  ''' Chains to the designer constructor first so the controls exist before the ID is set.
  ''' </summary>
  Public Sub New(ByVal C64FileID As Integer)
    Me.New()
    Me.ActC64FileID = C64FileID
  End Sub


#End Region

#Region "Params-Events"

  Public Sub New()

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

  End Sub

  Private Sub cboProfils_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboProfils.SelectedValueChanged
    'Params vom ausgewählten Profil zuordnen

    Dim strKey As String = DirectCast(Me.cboProfils.SelectedItem, ComboItem).Key

    If strKey = "" Then 'Radio!!
      FillParams(Nothing)
      Exit Sub
    End If

    Dim strItems As String() = Split(strKey, "\")
    Select Case strItems.Length

      ' The stored parameters belong only to the emulator key saved on the record; any other
      ' emulator entry starts with an empty grid.
      Case 2 'Standard steht ohne ProfilID im Mainfiles

        If strKey = StartProg.ToString Then
          FillParams(ReadParams(StartParams))
        Else
          FillParams(Nothing)
        End If

      Case Else 'PROFIL

        ' Three-part keys load that profile's own parameters from gEmulList: part 1 is the
        ' emulator, part 2 the profile.
        FillParams(gEmulList(CInt(strItems(1))).Profils(CInt(strItems(2))).Params)

    End Select


  End Sub

  Private Sub SetButtons()

    Me.dvParams.Enabled = Not (DirectCast(Me.cboProfils.SelectedItem, ComboItem).Key = "")

    ' New rows are allowed only while the grid is enabled and holds fewer than 30 rows.
    Me.cmdNewPos.Enabled = (Me.dvParams.Enabled AndAlso Me.dvParams.Rows.Count < 30)
    Me.cmdDelPos.Enabled = (Me.dvParams.Enabled AndAlso Me.dvParams.SelectedCells.Count > 0)
    Me.cmdEdit.Enabled = Me.cmdDelPos.Enabled

  End Sub

  Private Sub cmdStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStart.Click

    Dim OPA As New OptionChangedArgs
    OPA.OptionParam = Nothing

    Dim strProfil As String = DirectCast(Me.cboProfils.SelectedItem, ComboItem).Key

    If strProfil = "" Then
      OPA.Value = 0 'Radio
    Else
      Dim strItems As String() = Split(strProfil, "\")
      ' The emulator id is the second key part, for profile keys too.
      OPA.Value = strItems(1)

      'Parameter im Dict speichern
      Dim nParOrder As Integer
      Dim dictParams As New Dictionary(Of Integer, strParam)

      For Each r As DataGridViewRow In Me.dvParams.Rows 'Params aus de DG ins set übertragen (zur Prüfung auf Dubletten)
        nParOrder += 1
        dictParams.Add(nParOrder, New strParam(r.Cells.Item(2).Value.ToString, CBool(r.Cells.Item(1).Value), nParOrder))
      Next

      OPA.OptionParam = dictParams

    End If

    RaiseEvent C64FileStart(Me, OPA)

  End Sub

  Private Sub cmdNewPos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewPos.Click
    MakeParamItem(False)
  End Sub

  Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
    MakeParamItem(True)
  End Sub

  Private Sub cmdDelPos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelPos.Click
    'Param löschen

    With Me.dvParams

      ' With no current row, the last row is removed instead.
      If IsNothing(.CurrentRow) Then
        If .Rows.Count > 0 Then
          .Rows.Remove(.Rows(.Rows.Count - 1))
        End If

      Else
        .Rows.Remove(.CurrentRow)
      End If

      SetButtons()

    End With

  End Sub

#End Region

  ''' <summary>
  ''' Opens the editor only when a cell is current, because MakeParamItem reads the current row.
  ''' </summary>
  Private Sub dvParams_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dvParams.DoubleClick
    If Not IsNothing(Me.dvParams.CurrentCell) Then
      MakeParamItem(True)
    End If
  End Sub


End Class
