''' <summary>
''' Dialog that names a profile of one emulator: a new profile, a copy, or a rename of an existing
''' one. The parameterised constructor must set the emulator, the profile (Nothing for new) and the
''' copy flag before the form is shown, because Load reads them. On OK, CheckProfil validates the
''' name against the emulator's profiles, then either adds a profile via AddProfil or renames
''' ActProfil in place, and the caller reads ActProfil back.
''' </summary>
Public Class frmProfil

    Public ActProfil As strProfile                ' Profil, das bearbeitet werden soll
    Private ActEmul As strEmu              ' ZielEmulator, wo das Profil hinkommt
    Private Changed As Boolean = False
    Private mCopy As Boolean              ' True = Profil soll kopiert werden
    ''' <summary>
    ''' Name at load time; left empty for a new or copied profile, so any non-empty name goes
    ''' through the duplicate check.
    ''' </summary>
    Private OldName As String


    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If CheckProfil() Then
            If Changed Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If

            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the dialog may close; returning False keeps it open with focus on the name
    ''' box.
    ''' </summary>
    Private Function CheckProfil() As Boolean

        Dim NewName As String
        Dim exists As Boolean = False

        NewName = txtName.Text

        Select Case NewName
            Case ""
                MessageBox.Show(TranslateText("Bitte geben Sie einen Profilnamen an!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtName.Select()

                Exit Function

            ' An unchanged name passes without any change, so Changed stays False and the dialog
            ' does not report OK.
            Case OldName
                ' Name unverändert

            Case Else
                'Prüfen, ob der Name schon verwendet wird
                For Each i As Integer In ActEmul.Profils.Keys
                    If ActEmul.Profils(i).Name = NewName Then
                        MessageBox.Show(TranslateText("Dieser Name besteht schon!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        txtName.Select()
                        GoTo ErrExit
                    End If
                Next

                exists = True


        End Select

        If exists Then
            ' Nothing or copy mode creates a new profile under the new name; otherwise the edited
            ' profile is renamed.
            If IsNothing(ActProfil) OrElse mCopy Then
                ActProfil = AddProfil(ActEmul, NewName)
            Else                ' ändern
                ActProfil.Name = NewName
            End If
            Changed = True
        End If

        Return True


' Reached only on a duplicate name; falling off the end returns the default False, so the dialog
' stays open.
ErrExit:

    End Function

    Private Sub frmProfil_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Config.Windows(Me.Name).SavePos(Me)

    End Sub

    Private Sub frmProfil_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        SetWindowPos(Me)

        If IsNothing(ActProfil) = False Then
            OldName = ActProfil.Name
            txtName.Text = OldName
        End If

        lblEmul.Text = ActEmul.Name

        If IsNothing(ActProfil) OrElse mCopy Then
            OldName = ""
            Me.Text = "Neues Profil"
        End If

        TranslateForm(Me, True, False)

    End Sub

    Public Sub New(ByRef Emul As strEmu, ByRef Profil As strProfile, ByVal CopyProfil As Boolean)
        Me.New()

        ActEmul = Emul
        ActProfil = Profil
        mCopy = CopyProfil

    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.


    End Sub

End Class
