''' <summary>
''' A four-step setup wizard whose Forward button advances only when the current step checks out:
''' step 1 raises WelcomeAction with NewDB and reads the handler's Succeed flag, and step 3 needs an
''' existing emulator file. ShowNextStep shares iStep with the click handlers, swaps the visible
''' numbered panel and sets the step label and buttons. Closing the form registers VICE, the chosen
''' emulator and OTHERS in gEmulList, using the entered path.
''' </summary>
Public Class frmWelcome
    Public Event WelcomeAction(sender As Object, e As WelcomeChangedArgs)
    Public Changed As Actions

    ''' <summary>
    ''' The current 1-based step; panels pnl1 to pnl4 are looked up by this number.
    ''' </summary>
    Dim iStep As Integer = 1
    Dim iMaxSteps As Integer

    Private Sub cmdBack_Click() Handles cmdBack.Click
        ShowNextStep(iStep - 1)
    End Sub

    Private Sub cmdOk_Click() Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub cmdForward_Click() Handles cmdForward.Click
        Dim bCheck As Boolean = False

        Select Case iStep
            Case 1
                Dim Args As New WelcomeChangedArgs
                Args.Action = WelcomeOptions.NewDB
                RaiseEvent WelcomeAction(Me, Args)
                bCheck = Args.Succeed

            Case 2
                'Konnte ja nur sichgemacht werden!
                bCheck = True

            Case 3
                ' An empty path opens the file dialog instead of advancing, so a second click
                ' validates the chosen file.
                If txtPath.Text = "" Then
                    OpenPath()
                Else
                    bCheck = FileExistsMsg(txtPath.Text, Me.Text)
                End If

            Case iMaxSteps
                Me.Close()
        End Select

        If bCheck = True Then
            ShowNextStep(iStep + 1)
        End If
    End Sub

    Private Sub ShowNextStep(iActStep As Integer)
        lblStep.Text = TranslateText("Schritt: ") & iActStep & " / " & iMaxSteps
        ' The last step reuses pnl1 for the finish message, so leaving it must hide pnl1. For
        ' example, going back from 4 to 3 hides pnl1 and shows pnl3.
        If iStep = iMaxSteps Then iStep = 1

        DirectCast(Me.Controls.Item("pnl" & iStep), Panel).Visible = False    'Von hinten nach vorne eingeblendet
        iStep = iActStep

        If iActStep = iMaxSteps Then
            iActStep = 1
            lblMsg.Text = TranslateText("Fertig! Viel Spaß!")
        End If

        With DirectCast(Me.Controls.Item("pnl" & iActStep), Panel)
            .Visible = True
            ' Every panel is moved onto pnl1's position so all steps appear in the same place.
            .Location = New Point(pnl1.Location.X, pnl1.Location.Y)
        End With

        ' Back is enabled only from step 3 on, so step 1 (new database) cannot be revisited.
        cmdBack.Enabled = iStep > 2
        cmdForward.Enabled = iStep < iMaxSteps
    End Sub

    Private Sub frmWelcome_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The combo text's index in EmuNames is cast to Emutype; no selection gives -1 and falls
        ' back to VICE.
        Dim EMU As Emutype = Array.IndexOf(EmuNames, cboEmus.SelectedItem)
        If EMU < 0 Then EMU = Emutype.VICE

        If EMU <> Emutype.VICE Then AddEmulToCol(gEmulList, CreateDefaultEmu(Emutype.VICE))
        Dim DefaultEmu As strEmu = CreateDefaultEmu(EMU)
        AddEmulToCol(gEmulList, DefaultEmu)
        If txtPath.Text <> "" Then gEmulList(DefaultEmu.ID).Path = txtPath.Text

        SetProfilsToFileTyps(gEmulList, EMU)
        AddEmulToCol(gEmulList, CreateDefaultEmu(Emutype.OTHERS))
        CreateNotepadAndSetProfil()
        CheckExistToolSidplay3()
    End Sub

    Private Sub frmWelcome_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        iMaxSteps = 4

        With cboEmus
            For i As Integer = 0 To EmuNames.Length - 1
                Select Case i
                    ' These types are kept out of the combo list.
                    Case Emutype.OTHERS, Emutype.VID, Emutype.TED, Emutype.SIDPLAYER
                    Case Else
                        .Items.Add(EmuNames(i))
                        If i = Emutype.VICE Then .SelectedIndex = .Items.IndexOf(EmuNames(i))
                End Select
            Next
        End With

        ShowNextStep(1)
        TranslateForm(Me, True, False)
    End Sub

    Private Sub cmdPath_Click(sender As Object, e As EventArgs) Handles cmdPath.Click
        OpenPath()
    End Sub

    Private Sub OpenPath()
        Dim file As String = C64Archiv.OpenFile("C64-Emulator auswählen", "C64-Emulator (*.exe)|*.exe", Application.StartupPath)
        ' Only a non-empty result replaces the current path.
        If file <> "" Then txtPath.Text = file
    End Sub

    Private Sub cmdFile_Click(sender As Object, e As EventArgs) Handles cmdFile.Click
        Dim Args As New WelcomeChangedArgs
        Args.Action = WelcomeOptions.ImportFile
        RaiseEvent WelcomeAction(Me, Args)
    End Sub

    Private Sub cmdFolder_Click(sender As Object, e As EventArgs) Handles cmdFolder.Click
        Dim Args As New WelcomeChangedArgs
        Args.Action = WelcomeOptions.ImportFolder
        RaiseEvent WelcomeAction(Me, Args)
    End Sub
End Class

Public Class WelcomeChangedArgs
    Inherits EventArgs

    Public Action As WelcomeOptions
    ''' <summary>
    ''' Starts False, so a handler that leaves it unset keeps the wizard on step 1.
    ''' </summary>
    Public Succeed As Boolean = False
End Class
