''' <summary>
''' Loads a translation file into a sorted list keyed by German source text, and translates texts
''' and whole forms through it. Each load moves the current list into OldLangCol, so a live language
''' switch can map texts already on screen back to their German keys before translating them again.
''' TranslateControls walks a form's control tree and rewrites the text of the supported control
''' types.
''' </summary>
Module modLanguage

    ''' <summary>
    ''' Current translations from German source text to translated text; Nothing means texts are
    ''' shown untranslated.
    ''' </summary>
    Private LangCol As SortedList(Of String, String)
    ''' <summary>
    ''' The list active before the last ReadLangFile call, used only to map displayed text back to
    ''' its key.
    ''' </summary>
    Private OldLangCol As SortedList(Of String, String)

    Public Function GetEmuToolText() As String
        Return TranslateText("Emulatoren") & "/" & TranslateText("Tools")
    End Function

    Public Function ReadLangFile(ByVal FileName As String) As Boolean
        Try
            Dim LangFile As String()
            Dim Entries As String()
            Dim TempCol As SortedList(Of String, String)

            If FileName = "" Then
                OldLangCol = LangCol
                LangCol = Nothing
            Else
                If FileExistsMsg(Config("LanguagePath").Value & FileName, AppName) = False Then
                    ReadLangFile = False
                    Exit Function
                End If

                LangFile = IO.File.ReadAllLines(Config("LanguagePath").Value & FileName, System.Text.Encoding.UTF8)

                TempCol = New SortedList(Of String, String)

                For lop As Integer = 0 To LangFile.Length - 1
                    Entries = Split(LangFile(lop), "@@")
                    If Entries.Length = 2 Then
                        If Entries(0).ToString <> "" AndAlso Entries(1).ToString <> "" AndAlso TempCol.ContainsKey(Entries(0)) = False Then
                            TempCol.Add(Entries(0), Entries(1))
                        End If
                    End If
                Next

                OldLangCol = LangCol
                LangCol = TempCol
            End If

            ReadLangFile = True

        Catch ex As Exception
            MessageBox.Show(TranslateText("Fehler beim Einlesen der Sprachdatei: ") & Err().Description, AppName,
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Public Sub SetWindowPos(ByVal ActForm As Form)
        SetWindowPos(ActForm, True)
    End Sub

    ''' <summary>
    ''' Restores the saved position for a form name already in Config.Windows; a form seen for the
    ''' first time is registered with a new WindowPos instead.
    ''' </summary>
    Public Sub SetWindowPos(ByVal ActForm As Form, ByVal Maximize As Boolean)
        If Config.Windows.ContainsKey(ActForm.Name) Then
            Config.Windows.Item(ActForm.Name).SetPos(ActForm)
        Else
            Config.Windows.Add(ActForm.Name, New WindowPos(ActForm, Maximize))
        End If
    End Sub

    Public Function TranslateText(ByVal tText As String) As String
        TranslateText = TranslateText(tText, "", False)
    End Function

    Public Function TranslateText(ByVal tText As String, ByVal tParam1 As String, ByVal ChangeLanguage As Boolean) As String
        Dim suffix As String = ""
        Dim tPrefix As String = ""
        Dim ID As Integer

        If tText = "" Then
            TranslateText = ""
            Exit Function
        End If

        If tText.StartsWith("&") Then
            tPrefix = "&"
            tText = tText.Substring(1)
        End If

        If tText.EndsWith(":") Then
            suffix = ":"
            tText = tText.Substring(0, tText.Length - 1)
        ElseIf tText.EndsWith(": ") Then
            suffix = ": "
            tText = tText.Substring(0, tText.Length - 2)
        End If

        ' When switching, the incoming text is already in the old language, so its key comes from
        ' a reverse lookup in OldLangCol; if values repeat, the first matching key is used.
        If ChangeLanguage Then
            If IsNothing(OldLangCol) = False Then
                ID = OldLangCol.IndexOfValue(tText)
                If ID <> -1 Then

                    tText = OldLangCol.Keys(ID)
                End If
            End If
        End If

        TranslateText = tText
        ' A missing key leaves the text as given, so untranslated strings pass through unchanged.
        If IsNothing(LangCol) = False Then
            If LangCol.ContainsKey(tText) Then TranslateText = LangCol.Item(tText)
            If LangCol.TryGetValue(tText, TranslateText) = False Then TranslateText = tText
        End If

        ' @1 is replaced only when a parameter is given, so a text containing @1 with an empty
        ' tParam1 keeps the marker.
        If tParam1 <> "" Then
            TranslateText = Replace(TranslateText, "@1", tParam1)
        End If

        TranslateText = tPrefix & TranslateText & suffix
    End Function

    ''' <summary>
    ''' Returns the key whose translation equals tText, or the text itself when no list is loaded;
    ''' if a list exists without that value, the result is Nothing.
    ''' </summary>
    Public Function TranslateToGerman(ByVal tText As String) As String

        If IsNothing(LangCol) Then
            TranslateToGerman = tText
        ElseIf LangCol.ContainsValue(tText) Then
            TranslateToGerman = LangCol.Keys(LangCol.IndexOfValue(tText))
        End If

    End Function

    ''' <summary>
    ''' Does nothing unless a language file is configured or a switch is in progress; the caption is
    ''' translated only when fCaption is set.
    ''' </summary>
    Public Sub TranslateForm(ByVal F As Form, Optional ByVal fCaption As Boolean = False, Optional ByVal ChangeLanguage As Boolean = False)
        If Config("LanguageFile").Value <> "" OrElse ChangeLanguage = True Then
            If fCaption Then F.Text = TranslateText(F.Text, "", ChangeLanguage)
            TranslateControls(F, ChangeLanguage)
        End If
    End Sub

    ''' <summary>
    ''' Recurses into children first and matches exact types, so subclasses of Label, Button and the
    ''' rest are not translated.
    ''' </summary>
    Private Sub TranslateControls(ByVal myControl As Control, ByVal ChangeLanguage As Boolean)
        For Each Item As Control In myControl.Controls
            If Item.Controls.Count > 0 Then TranslateControls(Item, ChangeLanguage)

            If Item.GetType Is GetType(Label) Then
                Item.Text = TranslateText(Item.Text, "", ChangeLanguage)
            ElseIf Item.GetType Is GetType(Button) Then
                Item.Text = TranslateText(Item.Text, "", ChangeLanguage)
            ElseIf Item.GetType.Equals(GetType(ToolStrip)) Then
                For Each lItem As ToolStripItem In DirectCast(Item, ToolStrip).Items
                    lItem.Text = TranslateText(lItem.Text, "", ChangeLanguage)
                Next
            ElseIf Item.GetType Is GetType(CheckBox) Then
                Item.Text = TranslateText(Item.Text, "", ChangeLanguage)
            ElseIf Item.GetType Is GetType(MenuStrip) Then
                ' Only top menu items and their direct drop-down entries are translated.
                For Each MainItem As ToolStripMenuItem In DirectCast(Item, MenuStrip).Items
                    MainItem.Text = TranslateText(MainItem.Text, "", ChangeLanguage)
                    For Each SubItem As ToolStripItem In MainItem.DropDownItems
                        SubItem.Text = TranslateText(SubItem.Text, "", ChangeLanguage)
                    Next
                Next
            ElseIf Item.GetType Is GetType(LabelGradient.LabelGradient) Then
                Item.Text = TranslateText(Item.Text, "", ChangeLanguage)
            ElseIf Item.GetType Is GetType(TreeView) Then
                ' A TreeView with a Tag set is skipped; otherwise nodes are translated down to
                ' three levels.
                If IsNothing(Item.Tag) Then
                    With DirectCast(Item, TreeView)
                        For ActNode As Integer = 0 To .Nodes.Count - 1
                            .Nodes(ActNode).Text = TranslateText(.Nodes(ActNode).Text, "", ChangeLanguage)

                            For ActNodeChild As Integer = 0 To .Nodes(ActNode).Nodes.Count - 1
                                .Nodes(ActNode).Nodes(ActNodeChild).Text = TranslateText(.Nodes(ActNode).Nodes(ActNodeChild).Text, "", ChangeLanguage)

                                For ActNodeChildChild As Integer = 0 To .Nodes(ActNode).Nodes(ActNodeChild).Nodes.Count - 1
                                    .Nodes(ActNode).Nodes(ActNodeChild).Nodes(ActNodeChildChild).Text = TranslateText(.Nodes(ActNode).Nodes(ActNodeChild).Nodes(ActNodeChildChild).Text, "", ChangeLanguage)
                                Next
                            Next
                        Next
                    End With
                End If
            ElseIf Item.GetType Is GetType(SideBar) Then
                For Each Group As SideGroup In DirectCast(Item, SideBar).Groups
                    Group.Text = TranslateText(Group.Text, "", ChangeLanguage)
                    ' A group whose Tag is set keeps its button texts, though the group title is
                    ' still translated.
                    If IsNothing(Group.Tag) Then
                        For Each SButton As SideButton In Group.Buttons
                            SButton.Text = TranslateText(SButton.Text, "", ChangeLanguage)
                        Next
                    End If
                Next
            ElseIf Item.GetType Is GetType(GroupBox) Then
                Item.Text = TranslateText(Item.Text, "", ChangeLanguage)
            ElseIf Item.GetType Is GetType(RadioButton) Then
                Item.Text = TranslateText(Item.Text, "", ChangeLanguage)
            End If
        Next
    End Sub

End Module
