''' <summary>
''' The program starts with its window laid out, and makes and opens a new database.
''' </summary>
Public Class StartupTests

    <Fact> Public Sub NewDatabaseIsCreatedAndOpened()
        Dim DBPath As String = NewFolder("newdb") & "Archiv.db"
        Main.BeginInvoke(Sub() CallPrivate(Main, "DoCommand", "NEWDB"))
        ' The save dialog: the new file's path typed as its name, then Save.
        WaitFor(Function() Application.OpenForms.Cast(Of Form).Any(Function(Dialog) Dialog.Text = "Neue Datenbank erstellen"))
        UI(Sub()
               Dim Dialog As Form = Application.OpenForms.Cast(Of Form).First(Function(f) f.Text = "Neue Datenbank erstellen")
               Dialog.Controls.OfType(Of ComboBox).First(Function(Box) Box.GetType Is GetType(ComboBox) AndAlso Box.Text = "").Text = DBPath
               Dialog.Controls.OfType(Of Button).First(Function(Save) Save.Text = "Save").PerformClick()
           End Sub)
        WaitFor(Function() UI(Function() Config("DBPath").Value) = DBPath)
        Using Connection As New System.Data.SQLite.SQLiteConnection(ConnectionPath)
            Connection.Open()
            Assert.Equal(GetVersion(), GetValue("Select mConfig from Config where tItem='Version'", Connection).ToString)
        End Using
        Assert.StartsWith("4.5.", GetVersion())
    End Sub

    <Fact> Public Sub InfoShowsTheVersion()
        Main.BeginInvoke(Sub() CallPrivate(Main, "DoCommand", "INFO"))
        WaitFor(Function() OpenForm("frmInfo") IsNot Nothing AndAlso UI(Function() OpenForm("frmInfo").Text) <> "")
        Dim Caption As String = UI(Function() OpenForm("frmInfo").Text)
        UI(Sub() DirectCast(OpenForm("frmInfo"), frmInfo).cmdOK.PerformClick())
        WaitFor(Function() OpenForm("frmInfo") Is Nothing)
        Assert.StartsWith("C64-Archiv " & GetVersion(), Caption)
    End Sub

    <Fact> Public Sub SidebarFillsTheWindowSizedAtStart()
        ' Sub Main sizes the window to the screen while the sidebar is still hidden; the splitter
        ' positions are then taken as set, not scaled with the sidebar.
        Assert.Equal(UI(Function() Main.ClientSize.Height), UI(Function() Main.splitSidebar.Bottom))
        Assert.Equal(UI(Function() Config("SplitPosSidebar").Value), UI(Function() Main.splitSidebar.SplitterDistance.ToString))
        Assert.Equal(UI(Function() Config("SplitPosListsPreview").Value), UI(Function() Main.splitFilesPreview.SplitterDistance.ToString))
        ' The lists side by side: their divider stays where it was left, not scaled when the
        ' preview's divider beside them moves from its designed place to the stored one.
        Dim Left As String = UI(Function() Config("SplitPosMainLists").Value)
        UI(Sub()
               Main.splitFilesPreview.SplitterDistance -= 100
               Config("SplitOrientMainLists").Value = "1"
               Config("SplitPosMainLists").Value = "400"
               CallPrivate(Main, "frmMain_Load", Main, EventArgs.Empty)
               ' The load marks the window as starting, which only its first Shown ends.
               GetType(frmMain).GetField("mfStart", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Main, False)
           End Sub)
        Dim SideBySide As Integer = UI(Function() Main.splitMainLists.SplitterDistance)
        UI(Sub()
               Config("SplitOrientMainLists").Value = "0"
               Config("SplitPosMainLists").Value = Left
               Main.splitMainLists.Orientation = Orientation.Horizontal
               Main.splitMainLists.SplitterDistance = CInt(Left)
           End Sub)
        Assert.Equal(400, SideBySide)
    End Sub

End Class
