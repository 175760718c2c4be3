''' <summary>
''' Made once by frmMain and shown again and again, so the values are loaded on each show. OK writes
''' the settings and raises OptionsChanged; emulator changes are raised at once, as frmEmu, frmProfil
''' and frmParam change gEmulList directly.
''' </summary>
Public Class frmOptions

    ''' <summary>
    ''' Raised only through RaiseOption; the argument's OptionTyp names the changed group,
    ''' OptionParam the key where there is one, and Value the new value where the handler needs it.
    ''' </summary>
    Public Event OptionsChanged(sender As Object, e As OptionChangedArgs)

    ''' <summary>
    ''' "emulator ID/profile ID": the next show opens that profile; cleared after use.
    ''' </summary>
    Public EmuIDProfilID As String = ""

    ''' <summary>
    ''' True while code fills controls itself (FillEmulators, lvFileTypes_SelectedIndexChanged), so
    ''' tvEmul_AfterCheck and cboStartProgram_SelectedIndexChanged ignore those changes; without it,
    ''' building the tree would write every Aktiv back and raise Emul events, and selecting a file
    ''' type would overwrite its pending Tag.
    ''' </summary>
    Private mfFill As Boolean

    ''' <summary>
    ''' Captions of the search fields, index-aligned with SearchDefControls.
    ''' </summary>
    Private SearchTexts() As String = {"C64-Datei", "Disk, Tape,...", "Image", "Dateipfad", "Dateiendungen", "Filter", "Favoriten"}

    ''' <summary>
    ''' The caller's ImageList supplies the file type icons; LoadValues picks them by the index
    ''' FType.Type - 1. The installed fonts are listed once here rather than on each show.
    ''' </summary>
    Public Sub New(Images As ImageList)
        InitializeComponent()
        lvFileTypes.SmallImageList = Images
        For Each FF As FontFamily In FontFamily.Families
            cboFont.Items.Add(FF.Name)
        Next
    End Sub

    ''' <summary>
    ''' Load runs only on the first show; later shows reuse the translated controls and only reload
    ''' values.
    ''' </summary>
    Private Sub frmOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TranslateForm(Me, True, False)
        ReTranslateForm(False)
    End Sub

    ''' <summary>
    ''' TranslateForm skips tab pages and list columns, so they are translated here.
    ''' </summary>
    Public Sub ReTranslateForm(ChangeLanguage As Boolean)
        ' Only a language change translates the whole form again; the flag is also passed on to
        ' each TranslateText call for the tab pages and columns.
        If ChangeLanguage Then TranslateForm(Me, True, True)
        For Each Page As TabPage In tabOptions.TabPages
            Page.Text = TranslateText(Page.Text, "", ChangeLanguage)
        Next
        For Each Col As ColumnHeader In lvFileTypes.Columns
            Col.Text = TranslateText(Col.Text, "", ChangeLanguage)
        Next
    End Sub

    ''' <summary>
    ''' Reloading on every show drops edits from a show that closed without OK, since only cmdOK
    ''' calls SaveValues.
    ''' </summary>
    Private Sub frmOptions_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then LoadValues()
    End Sub

    ''' <summary>
    ''' Runs on every close, with or without OK, so the window position is kept either way.
    ''' </summary>
    Private Sub frmOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Config.Windows(Me.Name).SavePos(Me)
    End Sub

    ''' <summary>
    ''' Values are written before the form closes; emulator edits and start-program clean-ups from
    ''' deletions do not wait for OK.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        SaveValues()
        Me.Close()
    End Sub

#Region "Load and save"

    Private Sub LoadValues()
        'Allgemein
        txtTempPath.Text = Config("TempPath").Value
        chkCacheLimit.Checked = GetBoolConfig("UseCacheLimit")
        ' SetNumber shows the absolute value clamped to the control's range. For example, a stored
        ' DaysToRemember of -30 shows 30 with its check box cleared, and SaveValues restores the
        ' sign.
        SetNumber(numCacheLimit, "CacheLimit")
        ' DaysToRemember above 0 offers compaction after that many days; the sign switches it.
        chkDaysToRemember.Checked = GetIntConfig("DaysToRemember") > 0
        SetNumber(numDaysToRemember, "DaysToRemember")
        SetNumber(numMaxZipSize, "MaxZipSize")
        SetNumber(numTransactionCount, "TransactionCount")
        chkCaseSensitive.Checked = GetBoolConfig("SearchCaseSensitive")
        chkRefreshExisting.Checked = GetBoolConfig("RefreshExistingFiles")
        chkRefreshZip.Checked = GetBoolConfig("RefreshZipFiles")
        chkSevenZip.Checked = GetBoolConfig("UseSeven7zWrapper")
        chkCloseForm.Checked = GetBoolConfig("AfterActionCloseForm")
        chkDoubleClick.Checked = GetBoolConfig("DoppelClickStart")
        chkHideSidplayer.Checked = GetBoolConfig("HideSideplayer")

        cboLanguage.Items.Clear()
        cboLanguage.Items.Add(New ComboItem("", "Deutsch"))
        ' German is built in with the empty key and stays first; each *.lng file in LanguagePath
        ' is added with its file name as the key. A missing folder leaves German as the only
        ' entry.
        If IO.Directory.Exists(Config("LanguagePath").Value) Then
            For Each tFile As String In IO.Directory.GetFiles(Config("LanguagePath").Value, "*.lng")
                tFile = IO.Path.GetFileName(tFile)
                cboLanguage.Items.Add(New ComboItem(tFile, GetOnlyFileName(tFile)))
            Next
        End If
        ' If the stored file is not in the list, nothing is selected, and SaveValues then raises
        ' no language change.
        SelectComboKey(cboLanguage, Config("LanguageFile").Value)

        'Ansicht
        For Each chk As CheckBox In grpViews.Controls
            ' Each view check box carries its config key in Tag; the loop casts every control in
            ' grpViews to CheckBox, so the group may hold nothing else.
            chk.Checked = GetBoolConfig(chk.Tag.ToString)
        Next

        ' Shown fields first in their order, then the hidden ones unchecked.
        Dim tSearch() As String = Split(Config("SearchControls").Value, ";")
        ' Stored names not in SearchDefControls are skipped, and SearchTexts is looked up at the
        ' same index. For example, with defaults {A, B, C} and a stored "C;A", the list is C and A
        ' checked, then B unchecked.
        lstSearch.Items.Clear()
        For Each tName As String In tSearch
            Dim i As Integer = Array.IndexOf(SearchDefControls, tName)
            If i >= 0 Then lstSearch.Items.Add(New ComboItem(tName, TranslateText(SearchTexts(i))), True)
        Next
        ' Fields missing from the stored list follow in default order.
        For i As Integer = 0 To SearchDefControls.Length - 1
            If Array.IndexOf(tSearch, SearchDefControls(i)) < 0 Then lstSearch.Items.Add(New ComboItem(SearchDefControls(i), TranslateText(SearchTexts(i))), False)
        Next

        ' A saved font that is not installed is still added, so that it stays selected and
        ' SaveValues does not write an empty name.
        If Not cboFont.Items.Contains(Config("C64Font").Value) Then cboFont.Items.Add(Config("C64Font").Value)
        cboFont.SelectedItem = Config("C64Font").Value
        SetNumber(numFontSize, "PreviewFontSize")
        ' Colours are kept as ARGB integers, matching ToArgb in SaveValues.
        lblSample.ForeColor = Color.FromArgb(GetIntConfig("PreviewForeColor"))
        lblSample.BackColor = Color.FromArgb(GetIntConfig("PreviewBackColor"))
        chkFontButton.Checked = GetBoolConfig("FontButtonVisible")
        chkC64FontInList.Checked = GetBoolConfig("UseC64FontInList")
        cboFontMode.Items.Clear()
        cboFontMode.Items.AddRange(New String() {TranslateText("Wie gespeichert"), TranslateText("Großbuchstaben"), TranslateText("Kleinbuchstaben")})
        ' The items are rebuilt on each show so that they follow the current language; a stored
        ' mode outside 0 to 2 is clamped, so 5 selects lower case.
        cboFontMode.SelectedIndex = Math.Min(2, Math.Max(0, GetIntConfig("FontMode")))

        'Dateitypen: the pending start program is kept in the item's Tag
        lvFileTypes.Items.Clear()
        ' Each item's key is the numeric file type, which SaveValues turns back with CInt. The
        ' list must be filled before FillEmulators, because its call to FillStartPrograms writes
        ' the empty second column.
        For Each FType As modC64.FileProperty In FileTypes.Types.Values
            With lvFileTypes.Items.Add(CInt(FType.Type).ToString, FType.Extension.ToUpper, FType.Type - 1)
                .Checked = FType.Import
                .Tag = FType.StartProgram & ""
                .SubItems.Add("")
            End With
        Next

        'Emulatoren
        FillEmulators(Replace(EmuIDProfilID, "/", "\"))
        ' The "/" in the requested path was replaced by "\" to match the node paths. The request
        ' is cleared so that the next show opens normally.
        If EmuIDProfilID <> "" Then tabOptions.SelectedTab = tabEmul
        EmuIDProfilID = ""
    End Sub

    Private Sub SaveValues()
        ' The new path is only passed on with the event; this method does not store it in Config.
        If txtTempPath.Text <> Config("TempPath").Value Then RaiseOption(Options.DB, "TempPath", txtTempPath.Text)
        ' Or, not OrElse, so that both SetConfig calls always run; OrElse would skip storing
        ' CacheLimit whenever the flag had changed.
        If SetConfig("UseCacheLimit", chkCacheLimit.Checked) Or SetConfig("CacheLimit", CInt(numCacheLimit.Value)) Then
            RaiseOption(Options.DB, "UseCacheLimit", Nothing)
        End If
        ' The check box becomes the sign: 30 with the box cleared is stored as -30.
        SetConfig("DaysToRemember", CInt(numDaysToRemember.Value) * If(chkDaysToRemember.Checked, 1, -1))
        SetConfig("MaxZipSize", CInt(numMaxZipSize.Value))
        SetConfig("TransactionCount", CInt(numTransactionCount.Value))
        SetConfig("SearchCaseSensitive", chkCaseSensitive.Checked)
        SetConfig("RefreshExistingFiles", chkRefreshExisting.Checked)
        SetConfig("RefreshZipFiles", chkRefreshZip.Checked)
        SetConfig("UseSeven7zWrapper", chkSevenZip.Checked)
        SetConfig("AfterActionCloseForm", chkCloseForm.Checked)
        SetConfig("DoppelClickStart", chkDoubleClick.Checked)
        If SetConfig("HideSideplayer", chkHideSidplayer.Checked) Then RaiseOption(Options.Miscellaneous, Nothing, Nothing)

        ' frmMain writes the view keys itself.
        For Each chk As CheckBox In grpViews.Controls
            ' Only views whose stored flag differs from the check box raise an event, with 1 or 0
            ' as the value.
            If GetBoolConfig(chk.Tag.ToString) <> chk.Checked Then RaiseOption(Options.Main, chk.Tag.ToString, If(chk.Checked, 1, 0))
        Next

        ' Only checked fields are kept, in list order. For example, A (checked), B, C (checked)
        ' gives "A;C"; B comes back unchecked at the end on the next load.
        Dim tSearch As New List(Of String)
        For Each Item As ComboItem In lstSearch.CheckedItems
            tSearch.Add(Item.Key)
        Next
        If SetConfig("SearchControls", String.Join(";", tSearch)) Then RaiseOption(Options.Main, "", Nothing)

        ' Or evaluates every SetConfig, so all seven preview values are stored even when an
        ' earlier one already changed; one Preview event covers them all.
        If SetConfig("C64Font", cboFont.Text) Or SetConfig("PreviewFontSize", CInt(numFontSize.Value)) Or
           SetConfig("PreviewForeColor", lblSample.ForeColor.ToArgb) Or SetConfig("PreviewBackColor", lblSample.BackColor.ToArgb) Or
           SetConfig("FontButtonVisible", chkFontButton.Checked) Or SetConfig("UseC64FontInList", chkC64FontInList.Checked) Or
           SetConfig("FontMode", cboFontMode.SelectedIndex) Then
            RaiseOption(Options.Preview, Nothing, Nothing)
        End If

        ' Writes each type's import flag and pending start program straight into FileTypes, keyed
        ' by the item name set in LoadValues; no event is raised for this.
        For Each Item As ListViewItem In lvFileTypes.Items
            With FileTypes.GetFileProperty(CInt(Item.Name))
                .Import = Item.Checked
                .StartProgram = Item.Tag.ToString
            End With
        Next
        ' Rebuilt from the Import flags on the next read.
        FileTypes.ImportedFileTypes = ""

        ' Last, because frmMain retranslates this form too.
        If cboLanguage.SelectedIndex >= 0 AndAlso CType(cboLanguage.SelectedItem, ComboItem).Key <> Config("LanguageFile").Value Then
            ' The value is the chosen file name, or "" for German; Config is not written here.
            RaiseOption(Options.Lang, Nothing, CType(cboLanguage.SelectedItem, ComboItem).Key)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the stored text changed.
    ''' </summary>
    Private Function SetConfig(Key As String, Value As Object) As Boolean
        ' Compares and stores the text form, so Booleans become "True"/"False". For example, a
        ' CacheLimit of 100 over a stored "100" returns False, and no event follows.
        If Config(Key).Value = Value.ToString Then Return False
        Config(Key).Value = Value.ToString
        Return True
    End Function

    Private Sub SetNumber(Num As NumericUpDown, Key As String)
        ' For example, with a maximum of 1000, a stored "-5000" becomes 5000 and is clamped to
        ' 1000.
        Num.Value = Math.Min(Num.Maximum, Math.Max(Num.Minimum, Math.Abs(CDec(Config(Key).Value))))
    End Sub

    Private Sub SelectComboKey(Combo As ComboBox, Key As String)
        ' Starts at -1 so that an unknown key leaves nothing selected; if keys repeat, the last
        ' match wins.
        Combo.SelectedIndex = -1
        For i As Integer = 0 To Combo.Items.Count - 1
            If CType(Combo.Items(i), ComboItem).Key = Key Then Combo.SelectedIndex = i
        Next
    End Sub

    Private Sub RaiseOption(OptionTyp As Options, OptionParam As Object, Value As Object)
        Dim tArgs As New OptionChangedArgs
        tArgs.OptionTyp = OptionTyp
        tArgs.OptionParam = OptionParam
        tArgs.Value = Value
        RaiseEvent OptionsChanged(Me, tArgs)
    End Sub

#End Region

#Region "Ansicht"

    Private Sub cmdMove_Click(sender As Object, e As EventArgs) Handles cmdUp.Click, cmdDown.Click
        ' Up moves by -1 and Down by +1; Up on the first entry, Down on the last, or no selection
        ' leaves the list unchanged.
        Dim i As Integer = lstSearch.SelectedIndex
        Dim NewPos As Integer = i + If(sender Is cmdUp, -1, 1)
        If i < 0 OrElse NewPos < 0 OrElse NewPos >= lstSearch.Items.Count Then Exit Sub

        Dim Item As Object = lstSearch.Items(i)
        Dim Checked As Boolean = lstSearch.GetItemChecked(i)
        ' Removing and inserting drops the check state, so it is saved before and set again after.
        ' Reselecting the entry lets repeated clicks keep moving it.
        lstSearch.Items.RemoveAt(i)
        lstSearch.Items.Insert(NewPos, Item)
        lstSearch.SetItemChecked(NewPos, Checked)
        lstSearch.SelectedIndex = NewPos
    End Sub

    Private Sub cmdColor_Click(sender As Object, e As EventArgs) Handles cmdForeColor.Click, cmdBackColor.Click
        Using ColorForm As New ColorDialog
            ' The button that raised the event decides which colour is edited. Only lblSample
            ' changes here; SaveValues reads the colours back from it.
            ColorForm.Color = If(sender Is cmdForeColor, lblSample.ForeColor, lblSample.BackColor)
            If ColorForm.ShowDialog(Me) = DialogResult.OK Then
                If sender Is cmdForeColor Then lblSample.ForeColor = ColorForm.Color Else lblSample.BackColor = ColorForm.Color
            End If
        End Using
    End Sub

    Private Sub cmdTempPath_Click(sender As Object, e As EventArgs) Handles cmdTempPath.Click
        ' An empty result means the dialog was cancelled, so the text is kept.
        Dim tPath As String = OpenFolder("Temp-Verzeichnis auswählen", txtTempPath.Text, Me)
        If tPath <> "" Then txtTempPath.Text = tPath
    End Sub

#End Region

#Region "Dateitypen"

    ''' <summary>
    ''' Builds the start program list and shows each type's pending choice.
    ''' </summary>
    Private Sub FillStartPrograms()
        ' Index 0 is the system entry with key ""; FindStartProgram falls back to it.
        cboStartProgram.Items.Clear()
        cboStartProgram.Items.Add(New ComboItem("", PROFIL_SYSTEM))
        For Each Emu As strEmu In gEmulList.Values
            For Each Profil As strProfile In Emu.Profils.Values
                cboStartProgram.Items.Add(New ComboItem(CreateStartParam(Emu.EmulType, Emu.ID, Profil.ID), Emu.Name & " - " & Profil.Name))
            Next
        Next
        For Each Item As ListViewItem In lvFileTypes.Items
            ' Writes each type's pending start program text, for example the system entry for a
            ' Tag of "".
            Item.SubItems(1).Text = cboStartProgram.Items(FindStartProgram(Item.Tag.ToString)).ToString
        Next
    End Sub

    ''' <summary>
    ''' Index of the start program in cboStartProgram, 0 (system) if unknown. Emulator and profile
    ''' decide, as in StartFile; the emulator type in front may be outdated.
    ''' </summary>
    Private Function FindStartProgram(StartProgram As String) As Integer
        ' Starts at 1 because the system key has no backslash to cut at. Only the part from the
        ' first backslash is compared, so "X\3\7" matches a stored "Y\3\7". The leading backslash
        ' keeps "\3\7" from matching "\13\7".
        For i As Integer = 1 To cboStartProgram.Items.Count - 1
            Dim tKey As String = CType(cboStartProgram.Items(i), ComboItem).Key
            If StartProgram.EndsWith(tKey.Substring(tKey.IndexOf("\"))) Then Return i
        Next
        Return 0
    End Function

    Private Sub lvFileTypes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvFileTypes.SelectedIndexChanged
        ' Setting the index under mfFill shows the type's choice without writing it back into its
        ' Tag.
        cboStartProgram.Enabled = lvFileTypes.SelectedItems.Count > 0
        If cboStartProgram.Enabled Then
            mfFill = True
            cboStartProgram.SelectedIndex = FindStartProgram(lvFileTypes.SelectedItems(0).Tag.ToString)
            mfFill = False
        End If
    End Sub

    Private Sub cboStartProgram_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboStartProgram.SelectedIndexChanged
        ' -1 occurs when the items are cleared. A choice is applied to every selected type at
        ' once.
        If mfFill OrElse cboStartProgram.SelectedIndex < 0 Then Exit Sub
        For Each Item As ListViewItem In lvFileTypes.SelectedItems
            Item.Tag = CType(cboStartProgram.SelectedItem, ComboItem).Key
            Item.SubItems(1).Text = cboStartProgram.Text
        Next
    End Sub

    ''' <summary>
    ''' Start programs on a deleted emulator (ProfilID "") or profile fall back to the system, as
    ''' StartFile would not find them.
    ''' </summary>
    Private Sub ClearStartProgram(EmuID As String, ProfilID As String)
        ' Both the stored types and the pending Tags are cleared, so that a later OK does not
        ' write back the deleted program.
        For Each FType As modC64.FileProperty In FileTypes.Types.Values
            If IsStartProgramOf(FType.StartProgram, EmuID, ProfilID) Then FType.StartProgram = ""
        Next
        For Each Item As ListViewItem In lvFileTypes.Items
            If IsStartProgramOf(Item.Tag.ToString, EmuID, ProfilID) Then Item.Tag = ""
        Next
    End Sub

    Private Function IsStartProgramOf(StartProgram As String, EmuID As String, ProfilID As String) As Boolean
        ' For example, "2\5\1" matches EmuID "5" with ProfilID "" (the whole emulator) but not
        ' ProfilID "3"; a value without three parts, such as the system "", never matches.
        Dim tStart() As String = Split(StartProgram, "\")
        Return tStart.Length = 3 AndAlso tStart(1) = EmuID AndAlso (ProfilID = "" OrElse tStart(2) = ProfilID)
    End Function

#End Region

#Region "Emulatoren"

    ''' <summary>
    ''' Emulator, profile and parameter nodes are keyed by their IDs; SelectPath ("emulator\profile\
    ''' parameter", as far as given) selects a node.
    ''' </summary>
    Private Sub FillEmulators(SelectPath As String)
        ' Each node's Tag holds its emulator, profile or parameter, which tvEmul_AfterCheck
        ' updates directly; mfFill keeps the Checked assignments below from doing so during the
        ' fill.
        mfFill = True
        tvEmul.BeginUpdate()
        tvEmul.Nodes.Clear()
        For Each Emu As strEmu In gEmulList.Values
            ' Node names are the IDs as text, which SelectPath, NodeKey and cmdDelete_Click
            ' (CInt(Node.Name)) rely on.
            Dim EmuNode As TreeNode = tvEmul.Nodes.Add(Emu.ID.ToString, Emu.Name & " (" & EmuNames(Emu.EmulType) & ")")
            EmuNode.Tag = Emu
            EmuNode.Checked = Emu.Aktiv
            For Each Profil As strProfile In Emu.Profils.Values
                Dim ProfilNode As TreeNode = EmuNode.Nodes.Add(Profil.ID.ToString, Profil.Name)
                ProfilNode.Tag = Profil
                ProfilNode.Checked = Profil.Aktiv
                For Each Param As strParam In Profil.Params.Values
                    With ProfilNode.Nodes.Add(Param.ID.ToString, Param.Param)
                        .Tag = Param
                        .Checked = Param.Aktiv
                    End With
                Next
            Next
        Next
        tvEmul.EndUpdate()

        Dim Nodes As TreeNodeCollection = tvEmul.Nodes
        ' Descends one level per key and stops at the first key that is missing. For example, with
        ' "3\7\2" where profile 7 is gone, emulator 3 stays selected.
        For Each tKey As String In Split(SelectPath, "\")
            If Not Nodes.ContainsKey(tKey) Then Exit For
            tvEmul.SelectedNode = Nodes(tKey)
            Nodes = tvEmul.SelectedNode.Nodes
        Next
        If Not IsNothing(tvEmul.SelectedNode) Then tvEmul.SelectedNode.EnsureVisible()
        mfFill = False

        ' Runs after mfFill is reset, because emulators or profiles may have been renamed, added
        ' or removed.
        FillStartPrograms()
    End Sub

    ''' <summary>
    ''' Every emulator edit rebuilds the tree with the given node selected, and reports the change
    ''' at once.
    ''' </summary>
    Private Sub EmulChanged(SelectPath As String)
        FillEmulators(SelectPath)
        RaiseOption(Options.Emul, Nothing, Nothing)
    End Sub

    Private Function NodeKey(Node As TreeNode) As String
        ' For example, parameter 2 of profile 7 of emulator 3 gives "3\7\2", the form
        ' FillEmulators selects.
        If IsNothing(Node.Parent) Then Return Node.Name
        Return NodeKey(Node.Parent) & "\" & Node.Name
    End Function

    Private Sub tvEmul_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tvEmul.AfterCheck
        If mfFill Then Exit Sub
        ' The node level decides the Tag's type: 0 emulator, 1 profile, 2 parameter. The change is
        ' reported at once, not on OK.
        Select Case e.Node.Level
            Case 0
                CType(e.Node.Tag, strEmu).Aktiv = e.Node.Checked
            Case 1
                CType(e.Node.Tag, strProfile).Aktiv = e.Node.Checked
            Case 2
                CType(e.Node.Tag, strParam).Aktiv = e.Node.Checked
        End Select
        RaiseOption(Options.Emul, Nothing, Nothing)
    End Sub

    Private Sub tvEmul_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvEmul.AfterSelect
        ' The caption matches what cmdNew creates: a profile under an emulator, otherwise a
        ' parameter.
        cmdNew.Text = TranslateText(If(e.Node.Level = 0, "Neues Profil", "Neuer Parameter"))
    End Sub

    Private Sub cmdNewEmu_Click(sender As Object, e As EventArgs) Handles cmdNewEmu.Click
        EditEmulator(Nothing, False)
    End Sub

    ''' <summary>
    ''' New, Edit and Copy share this handler; Edit and Copy keep the node's level and pass its Tag.
    ''' </summary>
    Private Sub cmdNew_Click(sender As Object, e As EventArgs) Handles cmdNew.Click, cmdEdit.Click, cmdCopy.Click
        Dim Node As TreeNode = tvEmul.SelectedNode
        If IsNothing(Node) Then Exit Sub

        ' New adds below the selected node: a profile to an emulator, a parameter to a profile (or
        ' beside a parameter).
        Dim Level As Integer = Node.Level
        Dim Item As Object = Node.Tag
        If sender Is cmdNew Then
            ' For example, on a parameter (level 2) the level stays 2; the profile node below is
            ' then its parent, so the new parameter goes beside it.
            Level = Math.Min(Level + 1, 2)
            Item = Nothing
        End If

        ' The root node is the emulator for a node at any level.
        Dim EmuNode As TreeNode = Node
        While Not IsNothing(EmuNode.Parent)
            EmuNode = EmuNode.Parent
        End While
        Dim Emu As strEmu = CType(EmuNode.Tag, strEmu)

        Select Case Level
            Case 0
                EditEmulator(Emu, sender Is cmdCopy)
            Case 1
                Using ProfilForm As New frmProfil(Emu, Item, sender Is cmdCopy)
                    ' The selection path is built from the dialog's result, so the new or edited
                    ' profile is selected after the rebuild.
                    If ProfilForm.ShowDialog(Me) = DialogResult.OK Then EmulChanged(Emu.ID & "\" & ProfilForm.ActProfil.ID)
                End Using
            Case 2
                Dim ProfilNode As TreeNode = If(Node.Level = 2, Node.Parent, Node)
                Using ParamForm As New frmParam(Emu, CType(ProfilNode.Tag, strProfile), Item, sender Is cmdCopy)
                    If ParamForm.ShowDialog(Me) = DialogResult.OK Then EmulChanged(Emu.ID & "\" & ProfilNode.Name & "\" & ParamForm.Parameter.ID)
                End Using
        End Select
    End Sub

    ''' <summary>
    ''' Emu Nothing makes a new emulator. A new or copied one comes back with ID 0 and is added
    ''' here; a copy has no profiles.
    ''' </summary>
    Private Sub EditEmulator(Emu As strEmu, Copy As Boolean)
        Using EmuForm As New frmEmu(gEmulList, Emu, Copy)
            If EmuForm.ShowDialog(Me) = DialogResult.OK Then
                ' The selection path on the next line uses ActEmul.ID after the add.
                If EmuForm.ActEmul.ID = 0 Then AddEmulToCol(gEmulList, EmuForm.ActEmul)
                EmulChanged(EmuForm.ActEmul.ID.ToString)
            End If
        End Using
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click
        Dim Node As TreeNode = tvEmul.SelectedNode
        If IsNothing(Node) Then Exit Sub
        ' The node text is the message, and the translated "Löschen?" is the caption.
        If MessageBox.Show(Node.Text, TranslateText("Löschen") & "?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        Select Case Node.Level
            Case 0
                ' Removing an emulator also drops its profiles' start programs (ProfilID ""). A
                ' profile drops only its own, and parameters leave start programs untouched.
                gEmulList.Remove(CInt(Node.Name))
                ClearStartProgram(Node.Name, "")
            Case 1
                CType(Node.Parent.Tag, strEmu).Profils.Remove(CInt(Node.Name))
                ClearStartProgram(Node.Parent.Name, Node.Name)
            Case 2
                CType(Node.Parent.Tag, strProfile).Params.Remove(CInt(Node.Name))
        End Select
        ' The node is still in the old tree, so its parent can still be read; after deleting an
        ' emulator, the empty path selects nothing.
        EmulChanged(If(IsNothing(Node.Parent), "", NodeKey(Node.Parent)))
    End Sub

#End Region

End Class
