''' <summary>
''' Issue 2: the program starts, makes and opens a new database, and keeps its settings in
''' C64-Archiv.cfg.
''' </summary>
Public Class StartupTests

    <Fact> Public Sub NewDatabaseIsCreatedAndOpened()
        Dim DBPath As String = NewFolder("newdb") & "Archiv.db"
        Dim Opened As Boolean = UI(Function() CBool(CallPrivate(Main, "OpenDatabase", CreateNewDB(DBPath, NewDBMode.NewDB_All, False))))
        Assert.True(Opened)
        Assert.Equal(DBPath, UI(Function() Config("DBPath").Value))
        Using Connection As New System.Data.SQLite.SQLiteConnection(ConnectionPath)
            Connection.Open()
            Assert.Equal(GetVersion(), GetValue("Select mConfig from Config where tItem='Version'", Connection).ToString)
        End Using
        Assert.StartsWith("4.5.", GetVersion())
    End Sub

    <Fact> Public Sub SidebarFillsTheWindowSizedAtStart()
        ' Sub Main sizes the window to the screen while the sidebar is still hidden; the splitter
        ' positions are then taken as set, not scaled with the sidebar.
        Assert.Equal(UI(Function() Main.ClientSize.Height), UI(Function() Main.splitSidebar.Bottom))
        Assert.Equal(UI(Function() Config("SplitPosSidebar").Value), UI(Function() Main.splitSidebar.SplitterDistance.ToString))
        Assert.Equal(UI(Function() Config("SplitPosListsPreview").Value), UI(Function() Main.splitFilesPreview.SplitterDistance.ToString))
    End Sub

    <Fact> Public Sub SettingsAreWrittenAndReadBack()
        UI(Sub()
               Config("CacheLimit").Value = "800"
               Config.Folders.Add("C:\Games\")
               Assert.True(SaveXMlFile())
               Config("CacheLimit").Value = "500"
               ClearSettings()
               Assert.True(CallPrivate(GetType(modMain), "ReadXMlFile"))
           End Sub)
        Assert.True(File.Exists(WorkPath & "C64-Archiv.cfg"))
        Assert.Equal("800", Config("CacheLimit").Value)
        Assert.Equal("C:\Games\", Config.Folders(0).ToString)
    End Sub

End Class
