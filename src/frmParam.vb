''' <summary>
''' Dialog for adding, copying or editing one parameter string of an emulator profile; the
''' four-argument constructor must supply emulator, profile, parameter and copy flag before Load
''' runs. Load offers every distinct parameter from all of the emulator's profiles in cboParam,
''' lists placeholder tokens in lstParam and remembers the starting text as OldName. Double-clicking
''' a token appends its part before " = ", and cmdParam reuses one frmSelectParam whose result
''' replaces the text. SaveParam rejects empty text or a changed name that ExistParam reports, then
''' adds a new entry when no parameter was given or copying, otherwise updates Param in place;
''' closing saves the window position.
''' </summary>
Public Class frmParam

    Public Parameter As strParam

    Private ActEmu As strEmu
    Private ActProfil As strProfile
    Private Changed As Boolean = False
    Private OldName As String
    Private mCopy As Boolean
    Private frmSelect As frmSelectParam

#Region " Initialize Form "

    Public Sub New(ByVal Emul As strEmu, ByVal Profil As strProfile, ByRef Param As strParam, ByVal CopyProfil As Boolean)
        Me.New()

        ActEmu = Emul
        ActProfil = Profil
        Parameter = Param
        mCopy = CopyProfil

    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region

#Region " Private Methods of Class "

    Public Function SaveParam() As Boolean

        Dim tParam As String
        Dim save As Boolean = False

        tParam = cboParam.Text
        Select Case tParam
            Case ""
                MsgBox(TranslateText("Bitte geben Sie einen Parameter an!"), MsgBoxStyle.Information)
                cboParam.Select()
                SaveParam = False
                Exit Function

            Case OldName
                save = True

            Case Else
                If ExistParam(ActProfil, tParam) Then
                    SaveParam = False
                    cboParam.Select()
                    Exit Function
                Else
                    save = True
                End If

        End Select

        If save Then
            If IsNothing(Parameter) OrElse mCopy Then
                Parameter = CreateParam(ActProfil, tParam)
                ActProfil.Params.Add(Parameter.ID, Parameter)
            Else
                Parameter.Param = tParam
            End If
            Changed = True
        End If

        SaveParam = True

    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        If SaveParam() Then
            If Changed Then
                DialogResult = Windows.Forms.DialogResult.OK
            Else
                DialogResult = Windows.Forms.DialogResult.None
            End If
            Me.Close()
        End If

    End Sub

    Private Sub frmParam_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Config.Windows.Item(Me.Name).SavePos(Me)
        If Not IsNothing(frmSelect) Then frmSelect.Dispose()
    End Sub

    Private Sub SetActOption(ByVal tOption As String)

        Dim i As Integer

        For i = 0 To cboParam.Items.Count - 1
            If cboParam.Items(i).ToString = tOption Then
                cboParam.SelectedIndex = i
                Exit Sub
            End If
        Next
        cboParam.Items.Add(tOption)

    End Sub

    Private Sub frmParam_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim profilID As Integer
        Dim paramID As Integer
        Dim param As String

        SetWindowPos(Me)

        For Each profilID In ActEmu.Profils.Keys
            If Not IsNothing(ActEmu.Profils(profilID).Params) Then
                For Each paramID In ActEmu.Profils(profilID).Params.Keys
                    param = ActEmu.Profils(profilID).Params(paramID).Param
                    If Not cboParam.Items.Contains(param) Then
                        cboParam.Items.Add(param)
                    End If
                Next
            End If
        Next

        lblProfil.Text = ActEmu.Name & " - " & ActProfil.Name

        With lstParam.Items
            .Add("<$C64FileName$>")
            .Add("<$C64FileIndex$>")
            .Add("""<$filepath$>""")
            .Add("<$input$> = " & TranslateText("Eingabe beim Start"))
            .Add("""<$path_only$>""")
            .Add("<$UseTempFile$> = " & TranslateText("Temporäre Datei anlegen"))
        End With

        If IsNothing(Parameter) Then
            cboParam.SelectedItem = Nothing
            OldName = ""
        Else
            SetActOption(Parameter.Param)
            cboParam.SelectedValue = Parameter.Param
            OldName = Parameter.Param
        End If
        If IsNothing(Parameter) OrElse mCopy Then
            Me.Text = "Neuer Parameter"
            cboParam.Select()
        End If

        TranslateForm(Me, True, False)
        ToolTip1.SetToolTip(cmdParam, TranslateText("Parameter auswählen"))

    End Sub

    Private Sub cmdParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdParam.Click

        If IsNothing(frmSelect) Then
            frmSelect = New frmSelectParam(ActEmu.EmulType, cboParam.Text)
        End If
        If frmSelect.ShowDialog() = Windows.Forms.DialogResult.OK Then
            cboParam.Text = frmSelect.Parameter
        End If

    End Sub

    Private Sub lstParam_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstParam.DoubleClick

        Dim para() As String

        If IsNothing(lstParam.SelectedItem) Then Exit Sub

        para = Split(lstParam.SelectedItem.ToString, " = ")
        cboParam.Text = cboParam.Text & " " & para(0).ToString

    End Sub

#End Region

End Class
