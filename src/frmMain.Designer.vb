Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.mnuHead = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuImportFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSearchPRG = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.popMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDetails = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBasHex = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRefreshFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOpenPath = New System.Windows.Forms.ToolStripMenuItem()
        Me.popUpSepC64File = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExtractPrg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCompare = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSplitLists = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMainList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuC64FileList = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCategory = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuChronic = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEmulatoren = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCheckDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCompactDB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCreateLangFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportLanguage = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbMain = New System.Windows.Forms.ToolStrip()
        Me.tbOpenDB = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbImportFile = New System.Windows.Forms.ToolStripSplitButton()
        Me.tbImportFolder = New System.Windows.Forms.ToolStripSplitButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbFilter = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbStart = New System.Windows.Forms.ToolStripButton()
        Me.tbDetails = New System.Windows.Forms.ToolStripButton()
        Me.tbBasHex = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbDelete = New System.Windows.Forms.ToolStripButton()
        Me.tbOptions = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbPrevious = New System.Windows.Forms.ToolStripButton()
        Me.tbPlay = New System.Windows.Forms.ToolStripButton()
        Me.tbStopSid = New System.Windows.Forms.ToolStripButton()
        Me.tbNext = New System.Windows.Forms.ToolStripButton()
        Me.tbSong = New System.Windows.Forms.ToolStripLabel()
        Me.splitSidebar = New System.Windows.Forms.SplitContainer()
        Me.SideBar = New C64Archiv.SideBar()
        Me.grView = New C64Archiv.SideGroup()
        Me.sbMainList = New C64Archiv.SideButton()
        Me.sbC64FileList = New C64Archiv.SideButton()
        Me.sbNewFiles = New C64Archiv.SideButton()
        Me.sbCategory = New C64Archiv.SideButton()
        Me.sbChronic = New C64Archiv.SideButton()
        Me.sbPreview = New C64Archiv.SideButton()
        Me.sbEmulator = New C64Archiv.SideButton()
        Me.grFilter = New C64Archiv.SideGroup()
        Me.sbNoFilter = New C64Archiv.SideButton()
        Me.sbAddFilter = New C64Archiv.SideButton()
        Me.grFolder = New C64Archiv.SideGroup()
        Me.grDatabase = New C64Archiv.SideGroup()
        Me.chkNewFiles = New System.Windows.Forms.CheckBox()
        Me.btnImage = New System.Windows.Forms.Button()
        Me.btnPath = New System.Windows.Forms.Button()
        Me.btnMainFile = New System.Windows.Forms.Button()
        Me.btnC64 = New System.Windows.Forms.Button()
        Me.cboImage = New System.Windows.Forms.ComboBox()
        Me.lblImage = New C64Archiv.LabelGradient.LabelGradient()
        Me.lblFavorites = New System.Windows.Forms.CheckBox()
        Me.cboPath = New System.Windows.Forms.ComboBox()
        Me.cboMainFile = New System.Windows.Forms.ComboBox()
        Me.cboC64 = New System.Windows.Forms.ComboBox()
        Me.cboFilter = New C64Archiv.ImageComboBox()
        Me.cboFileTypes = New C64Archiv.CheckComboBox.CheckedComboBox()
        Me.lblPath = New C64Archiv.LabelGradient.LabelGradient()
        Me.lblMainFile = New C64Archiv.LabelGradient.LabelGradient()
        Me.lblC64 = New C64Archiv.LabelGradient.LabelGradient()
        Me.lblFileTypes = New C64Archiv.LabelGradient.LabelGradient()
        Me.lblFilter = New C64Archiv.LabelGradient.LabelGradient()
        Me.cmdStopSearch = New System.Windows.Forms.Button()
        Me.lblSearch = New C64Archiv.LabelGradient.LabelGradient()
        Me.splitFilesPreview = New System.Windows.Forms.SplitContainer()
        Me.splitMainLists = New System.Windows.Forms.SplitContainer()
        Me.lblMainList = New C64Archiv.LabelGradient.LabelGradient()
        Me.spltC64ButtonLabel = New System.Windows.Forms.SplitContainer()
        Me.cmdAllC64 = New System.Windows.Forms.Button()
        Me.lblC64List = New C64Archiv.LabelGradient.LabelGradient()
        Me.splitPreview = New System.Windows.Forms.SplitContainer()
        Me.btToggleFont = New System.Windows.Forms.Button()
        Me.lblPreview = New C64Archiv.LabelGradient.LabelGradient()
        Me.lvPreview = New System.Windows.Forms.ListView()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        Me.lvProfils = New System.Windows.Forms.ListView()
        Me.popEditProfil = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.popEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblEmulatoren = New C64Archiv.LabelGradient.LabelGradient()
        Me.popDeleteDB = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.popDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SearchTimer = New System.Windows.Forms.Timer(Me.components)
        Me.imgMain = New System.Windows.Forms.ImageList(Me.components)
        Me.TimerSidLabel = New System.Windows.Forms.Timer(Me.components)
        Me.mnuHead.SuspendLayout()
        Me.popMenu.SuspendLayout()
        Me.tlbMain.SuspendLayout()
        CType(Me.splitSidebar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitSidebar.Panel1.SuspendLayout()
        Me.splitSidebar.Panel2.SuspendLayout()
        Me.splitSidebar.SuspendLayout()
        CType(Me.splitFilesPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitFilesPreview.Panel1.SuspendLayout()
        Me.splitFilesPreview.Panel2.SuspendLayout()
        Me.splitFilesPreview.SuspendLayout()
        CType(Me.splitMainLists, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitMainLists.Panel1.SuspendLayout()
        Me.splitMainLists.Panel2.SuspendLayout()
        Me.splitMainLists.SuspendLayout()
        CType(Me.spltC64ButtonLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltC64ButtonLabel.Panel1.SuspendLayout()
        Me.spltC64ButtonLabel.Panel2.SuspendLayout()
        Me.spltC64ButtonLabel.SuspendLayout()
        CType(Me.splitPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitPreview.Panel1.SuspendLayout()
        Me.splitPreview.Panel2.SuspendLayout()
        Me.splitPreview.SuspendLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.popEditProfil.SuspendLayout()
        Me.popDeleteDB.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuHead
        '
        Me.mnuHead.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.mnuHead.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuView, Me.ToolsToolStripMenuItem})
        Me.mnuHead.Location = New System.Drawing.Point(0, 0)
        Me.mnuHead.Name = "mnuHead"
        Me.mnuHead.Size = New System.Drawing.Size(952, 24)
        Me.mnuHead.TabIndex = 0
        Me.mnuHead.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewDB, Me.mnuOpenDB, Me.ToolStripSeparator3, Me.mnuImportFile, Me.mnuImportFolder, Me.mnuSearchPRG, Me.ToolStripSeparator4, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(46, 20)
        Me.mnuFile.Text = "Datei"
        '
        'mnuNewDB
        '
        Me.mnuNewDB.Image = My.Resources.Resources.Database
        Me.mnuNewDB.Name = "mnuNewDB"
        Me.mnuNewDB.Size = New System.Drawing.Size(218, 22)
        Me.mnuNewDB.Text = "Neue Datenbank"
        '
        'mnuOpenDB
        '
        Me.mnuOpenDB.Image = My.Resources.Resources.OpenDatabase
        Me.mnuOpenDB.Name = "mnuOpenDB"
        Me.mnuOpenDB.Size = New System.Drawing.Size(218, 22)
        Me.mnuOpenDB.Text = "Datenbank öffnen"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(215, 6)
        '
        'mnuImportFile
        '
        Me.mnuImportFile.Image = My.Resources.Resources.Import
        Me.mnuImportFile.Name = "mnuImportFile"
        Me.mnuImportFile.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.mnuImportFile.Size = New System.Drawing.Size(218, 22)
        Me.mnuImportFile.Text = "Datei importieren"
        '
        'mnuImportFolder
        '
        Me.mnuImportFolder.Image = CType(resources.GetObject("mnuImportFolder.Image"), System.Drawing.Image)
        Me.mnuImportFolder.Name = "mnuImportFolder"
        Me.mnuImportFolder.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.mnuImportFolder.Size = New System.Drawing.Size(218, 22)
        Me.mnuImportFolder.Text = "Ordner importieren"
        '
        'mnuSearchPRG
        '
        Me.mnuSearchPRG.Image = My.Resources.Resources.find
        Me.mnuSearchPRG.Name = "mnuSearchPRG"
        Me.mnuSearchPRG.ShowShortcutKeys = False
        Me.mnuSearchPRG.Size = New System.Drawing.Size(218, 22)
        Me.mnuSearchPRG.Text = "Programm suchen"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(215, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.mnuExit.Size = New System.Drawing.Size(218, 22)
        Me.mnuExit.Text = "Beenden"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDown = Me.popMenu
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(75, 20)
        Me.mnuEdit.Text = "Bearbeiten"
        '
        'popMenu
        '
        Me.popMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.popMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuStart, Me.ToolStripSeparator14, Me.mnuDetails, Me.mnuBasHex, Me.mnuDelete, Me.ToolStripSeparator5, Me.mnuCopy, Me.mnuMove, Me.mnuRefreshFile, Me.ToolStripSeparator13, Me.mnuOpenPath, Me.popUpSepC64File, Me.mnuExtractPrg, Me.mnuCompare, Me.ToolStripSeparator12, Me.mnuClipboard})
        Me.popMenu.Name = "popMenu"
        Me.popMenu.OwnerItem = Me.mnuEdit
        Me.popMenu.Size = New System.Drawing.Size(226, 320)
        '
        'mnuStart
        '
        Me.mnuStart.Image = My.Resources.Resources.Start16
        Me.mnuStart.Name = "mnuStart"
        Me.mnuStart.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuStart.Size = New System.Drawing.Size(225, 26)
        Me.mnuStart.Text = "Start"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(222, 6)
        '
        'mnuDetails
        '
        Me.mnuDetails.Image = My.Resources.Resources.Edit
        Me.mnuDetails.Name = "mnuDetails"
        Me.mnuDetails.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnuDetails.Size = New System.Drawing.Size(225, 26)
        Me.mnuDetails.Text = "Eigenschaften"
        '
        'mnuBasHex
        '
        Me.mnuBasHex.Image = My.Resources.Resources.text_code
        Me.mnuBasHex.Name = "mnuBasHex"
        Me.mnuBasHex.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.mnuBasHex.Size = New System.Drawing.Size(225, 26)
        Me.mnuBasHex.Text = "Basic-/Hex-Ansicht"
        '
        'mnuDelete
        '
        Me.mnuDelete.Image = CType(resources.GetObject("mnuDelete.Image"), System.Drawing.Image)
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.mnuDelete.Size = New System.Drawing.Size(225, 26)
        Me.mnuDelete.Text = "Löschen"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(222, 6)
        '
        'mnuCopy
        '
        Me.mnuCopy.Image = CType(resources.GetObject("mnuCopy.Image"), System.Drawing.Image)
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(225, 26)
        Me.mnuCopy.Text = "Datei kopieren"
        '
        'mnuMove
        '
        Me.mnuMove.Image = CType(resources.GetObject("mnuMove.Image"), System.Drawing.Image)
        Me.mnuMove.Name = "mnuMove"
        Me.mnuMove.Size = New System.Drawing.Size(225, 26)
        Me.mnuMove.Text = "Datei verschieben"
        '
        'mnuRefreshFile
        '
        Me.mnuRefreshFile.Image = CType(resources.GetObject("mnuRefreshFile.Image"), System.Drawing.Image)
        Me.mnuRefreshFile.Name = "mnuRefreshFile"
        Me.mnuRefreshFile.Size = New System.Drawing.Size(225, 26)
        Me.mnuRefreshFile.Text = "Datei aktualisieren"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(222, 6)
        '
        'mnuOpenPath
        '
        Me.mnuOpenPath.Name = "mnuOpenPath"
        Me.mnuOpenPath.Size = New System.Drawing.Size(225, 26)
        Me.mnuOpenPath.Text = "Dateipfad öffnen"
        '
        'popUpSepC64File
        '
        Me.popUpSepC64File.Name = "popUpSepC64File"
        Me.popUpSepC64File.Size = New System.Drawing.Size(222, 6)
        Me.popUpSepC64File.Visible = False
        '
        'mnuExtractPrg
        '
        Me.mnuExtractPrg.Image = My.Resources.Resources.data_down
        Me.mnuExtractPrg.Name = "mnuExtractPrg"
        Me.mnuExtractPrg.Size = New System.Drawing.Size(225, 26)
        Me.mnuExtractPrg.Text = "Als PRG-Datei speichern"
        '
        'mnuCompare
        '
        Me.mnuCompare.Image = My.Resources.Resources.logic_and
        Me.mnuCompare.Name = "mnuCompare"
        Me.mnuCompare.Size = New System.Drawing.Size(225, 26)
        Me.mnuCompare.Text = "Programme vergleichen"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(222, 6)
        '
        'mnuClipboard
        '
        Me.mnuClipboard.Image = My.Resources.Resources.clipboard
        Me.mnuClipboard.Name = "mnuClipboard"
        Me.mnuClipboard.Size = New System.Drawing.Size(225, 26)
        Me.mnuClipboard.Text = "In Zwischenablage kopieren"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSplitLists, Me.ToolStripSeparator2, Me.mnuMainList, Me.mnuC64FileList, Me.mnuNewFiles, Me.mnuCategory, Me.mnuChronic, Me.mnuPreview, Me.mnuEmulatoren, Me.ToolStripSeparator6})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(59, 20)
        Me.mnuView.Text = "Ansicht"
        '
        'mnuSplitLists
        '
        Me.mnuSplitLists.Name = "mnuSplitLists"
        Me.mnuSplitLists.Size = New System.Drawing.Size(204, 22)
        Me.mnuSplitLists.Text = "Listen vertikal/horizontal"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(201, 6)
        '
        'mnuMainList
        '
        Me.mnuMainList.Image = My.Resources.Resources.SingleList
        Me.mnuMainList.Name = "mnuMainList"
        Me.mnuMainList.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D1), System.Windows.Forms.Keys)
        Me.mnuMainList.Size = New System.Drawing.Size(204, 22)
        Me.mnuMainList.Tag = "Mainlist"
        Me.mnuMainList.Text = "Disks, Tapes,..."
        '
        'mnuC64FileList
        '
        Me.mnuC64FileList.Image = CType(resources.GetObject("mnuC64FileList.Image"), System.Drawing.Image)
        Me.mnuC64FileList.Name = "mnuC64FileList"
        Me.mnuC64FileList.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.mnuC64FileList.Size = New System.Drawing.Size(204, 22)
        Me.mnuC64FileList.Tag = "C64list"
        Me.mnuC64FileList.Text = "C64-Dateien"
        '
        'mnuNewFiles
        '
        Me.mnuNewFiles.Enabled = False
        Me.mnuNewFiles.Image = My.Resources.Resources.NewFiles24
        Me.mnuNewFiles.Name = "mnuNewFiles"
        Me.mnuNewFiles.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D3), System.Windows.Forms.Keys)
        Me.mnuNewFiles.Size = New System.Drawing.Size(204, 22)
        Me.mnuNewFiles.Tag = "Newfiles"
        Me.mnuNewFiles.Text = "Neue Dateien"
        '
        'mnuCategory
        '
        Me.mnuCategory.Image = My.Resources.Resources.Category
        Me.mnuCategory.Name = "mnuCategory"
        Me.mnuCategory.Size = New System.Drawing.Size(204, 22)
        Me.mnuCategory.Tag = "Category"
        Me.mnuCategory.Text = "Kategorien"
        Me.mnuCategory.Visible = False
        '
        'mnuChronic
        '
        Me.mnuChronic.Image = My.Resources.Resources.Chronic
        Me.mnuChronic.Name = "mnuChronic"
        Me.mnuChronic.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D4), System.Windows.Forms.Keys)
        Me.mnuChronic.Size = New System.Drawing.Size(204, 22)
        Me.mnuChronic.Tag = "Chronic"
        Me.mnuChronic.Text = "Chronik"
        '
        'mnuPreview
        '
        Me.mnuPreview.Image = My.Resources.Resources.Preview24
        Me.mnuPreview.Name = "mnuPreview"
        Me.mnuPreview.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D5), System.Windows.Forms.Keys)
        Me.mnuPreview.Size = New System.Drawing.Size(204, 22)
        Me.mnuPreview.Tag = "Preview"
        Me.mnuPreview.Text = "Voransicht"
        '
        'mnuEmulatoren
        '
        Me.mnuEmulatoren.Image = My.Resources.Resources.Start16
        Me.mnuEmulatoren.Name = "mnuEmulatoren"
        Me.mnuEmulatoren.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D6), System.Windows.Forms.Keys)
        Me.mnuEmulatoren.Size = New System.Drawing.Size(204, 22)
        Me.mnuEmulatoren.Tag = "Emulators"
        Me.mnuEmulatoren.Text = "Emulatoren"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(201, 6)
        Me.ToolStripSeparator6.Visible = False
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCheckDB, Me.mnuCompactDB, Me.ToolStripSeparator7, Me.mnuOptions, Me.ToolStripSeparator9, Me.mnuPage, Me.mnuInfo, Me.mnuCreateLangFiles, Me.mnuImportLanguage})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.ToolsToolStripMenuItem.Text = "Extras"
        '
        'mnuCheckDB
        '
        Me.mnuCheckDB.Image = CType(resources.GetObject("mnuCheckDB.Image"), System.Drawing.Image)
        Me.mnuCheckDB.Name = "mnuCheckDB"
        Me.mnuCheckDB.Size = New System.Drawing.Size(209, 22)
        Me.mnuCheckDB.Text = "Dateien überprüfen"
        '
        'mnuCompactDB
        '
        Me.mnuCompactDB.Name = "mnuCompactDB"
        Me.mnuCompactDB.Size = New System.Drawing.Size(209, 22)
        Me.mnuCompactDB.Text = "Datenbank komprimieren"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(206, 6)
        '
        'mnuOptions
        '
        Me.mnuOptions.Image = CType(resources.GetObject("mnuOptions.Image"), System.Drawing.Image)
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(209, 22)
        Me.mnuOptions.Text = "Optionen"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(206, 6)
        '
        'mnuPage
        '
        Me.mnuPage.Name = "mnuPage"
        Me.mnuPage.Size = New System.Drawing.Size(209, 22)
        Me.mnuPage.Text = "Homepage"
        '
        'mnuInfo
        '
        Me.mnuInfo.Name = "mnuInfo"
        Me.mnuInfo.Size = New System.Drawing.Size(209, 22)
        Me.mnuInfo.Text = "Info über C64-Archiv"
        '
        'mnuCreateLangFiles
        '
        Me.mnuCreateLangFiles.Name = "mnuCreateLangFiles"
        Me.mnuCreateLangFiles.Size = New System.Drawing.Size(209, 22)
        Me.mnuCreateLangFiles.Text = "Sprachdateien anlegen"
        Me.mnuCreateLangFiles.Visible = False
        '
        'mnuImportLanguage
        '
        Me.mnuImportLanguage.Name = "mnuImportLanguage"
        Me.mnuImportLanguage.Size = New System.Drawing.Size(209, 22)
        Me.mnuImportLanguage.Text = "Sprachdatei importieren"
        Me.mnuImportLanguage.Visible = False
        '
        'tlbMain
        '
        Me.tlbMain.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tlbMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbOpenDB, Me.ToolStripSeparator1, Me.tbImportFile, Me.tbImportFolder, Me.ToolStripSeparator8, Me.tbFilter, Me.ToolStripSeparator10, Me.tbStart, Me.tbDetails, Me.tbBasHex, Me.ToolStripSeparator11, Me.tbDelete, Me.tbOptions, Me.ToolStripSeparator15, Me.tbPrevious, Me.tbPlay, Me.tbStopSid, Me.tbNext, Me.tbSong})
        Me.tlbMain.Location = New System.Drawing.Point(0, 24)
        Me.tlbMain.Name = "tlbMain"
        Me.tlbMain.Size = New System.Drawing.Size(952, 27)
        Me.tlbMain.TabIndex = 5
        Me.tlbMain.Text = "ToolStrip1"
        '
        'tbOpenDB
        '
        Me.tbOpenDB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbOpenDB.Image = My.Resources.Resources.OpenDatabase
        Me.tbOpenDB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbOpenDB.Name = "tbOpenDB"
        Me.tbOpenDB.Size = New System.Drawing.Size(24, 24)
        Me.tbOpenDB.Text = "Datenbank öffnen"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 27)
        '
        'tbImportFile
        '
        Me.tbImportFile.Image = My.Resources.Resources.Import
        Me.tbImportFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbImportFile.Name = "tbImportFile"
        Me.tbImportFile.Size = New System.Drawing.Size(70, 24)
        Me.tbImportFile.Text = "Datei"
        '
        'tbImportFolder
        '
        Me.tbImportFolder.Image = My.Resources.Resources.Explorer
        Me.tbImportFolder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbImportFolder.Name = "tbImportFolder"
        Me.tbImportFolder.Size = New System.Drawing.Size(80, 24)
        Me.tbImportFolder.Text = "Ordner"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 27)
        '
        'tbFilter
        '
        Me.tbFilter.Image = My.Resources.Resources.Filter
        Me.tbFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbFilter.Name = "tbFilter"
        Me.tbFilter.Size = New System.Drawing.Size(57, 24)
        Me.tbFilter.Text = "Filter"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 27)
        '
        'tbStart
        '
        Me.tbStart.Image = My.Resources.Resources.Start16
        Me.tbStart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbStart.Name = "tbStart"
        Me.tbStart.Size = New System.Drawing.Size(55, 24)
        Me.tbStart.Text = "Start"
        '
        'tbDetails
        '
        Me.tbDetails.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbDetails.Image = My.Resources.Resources.Edit
        Me.tbDetails.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbDetails.Name = "tbDetails"
        Me.tbDetails.Size = New System.Drawing.Size(24, 24)
        Me.tbDetails.Text = "Eigenschaften"
        '
        'tbBasHex
        '
        Me.tbBasHex.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbBasHex.Image = My.Resources.Resources.text_code
        Me.tbBasHex.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbBasHex.Name = "tbBasHex"
        Me.tbBasHex.Size = New System.Drawing.Size(24, 24)
        Me.tbBasHex.Text = "Basic-/Hex-Ansicht"
        Me.tbBasHex.ToolTipText = "Basic-/Hex-Ansicht"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(6, 27)
        '
        'tbDelete
        '
        Me.tbDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbDelete.Image = CType(resources.GetObject("tbDelete.Image"), System.Drawing.Image)
        Me.tbDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbDelete.Name = "tbDelete"
        Me.tbDelete.Size = New System.Drawing.Size(24, 24)
        Me.tbDelete.Text = "Löschen"
        '
        'tbOptions
        '
        Me.tbOptions.Image = My.Resources.Resources.Options
        Me.tbOptions.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbOptions.Name = "tbOptions"
        Me.tbOptions.Size = New System.Drawing.Size(81, 24)
        Me.tbOptions.Text = "Optionen"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(6, 27)
        '
        'tbPrevious
        '
        Me.tbPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPrevious.Image = CType(resources.GetObject("tbPrevious.Image"), System.Drawing.Image)
        Me.tbPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPrevious.Name = "tbPrevious"
        Me.tbPrevious.Size = New System.Drawing.Size(24, 24)
        Me.tbPrevious.Text = "Previous Tune"
        Me.tbPrevious.Visible = False
        '
        'tbPlay
        '
        Me.tbPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbPlay.Image = CType(resources.GetObject("tbPlay.Image"), System.Drawing.Image)
        Me.tbPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbPlay.Name = "tbPlay"
        Me.tbPlay.Size = New System.Drawing.Size(24, 24)
        Me.tbPlay.Text = "Pause/Play"
        Me.tbPlay.Visible = False
        '
        'tbStopSid
        '
        Me.tbStopSid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbStopSid.Enabled = False
        Me.tbStopSid.Image = My.Resources.Resources._Stop
        Me.tbStopSid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbStopSid.Name = "tbStopSid"
        Me.tbStopSid.Size = New System.Drawing.Size(24, 24)
        Me.tbStopSid.Text = "Sid"
        Me.tbStopSid.ToolTipText = "Stop Tune"
        Me.tbStopSid.Visible = False
        '
        'tbNext
        '
        Me.tbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbNext.Image = CType(resources.GetObject("tbNext.Image"), System.Drawing.Image)
        Me.tbNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbNext.Name = "tbNext"
        Me.tbNext.Size = New System.Drawing.Size(24, 24)
        Me.tbNext.Text = "Next Tune"
        Me.tbNext.Visible = False
        '
        'tbSong
        '
        Me.tbSong.AutoToolTip = True
        Me.tbSong.BackColor = System.Drawing.Color.White
        Me.tbSong.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.tbSong.ForeColor = System.Drawing.Color.Black
        Me.tbSong.Name = "tbSong"
        Me.tbSong.Size = New System.Drawing.Size(34, 24)
        Me.tbSong.Text = "Tune"
        Me.tbSong.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tbSong.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal
        Me.tbSong.Visible = False
        '
        'splitSidebar
        '
        Me.splitSidebar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splitSidebar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitSidebar.Location = New System.Drawing.Point(0, 48)
        Me.splitSidebar.Margin = New System.Windows.Forms.Padding(0)
        Me.splitSidebar.Name = "splitSidebar"
        '
        'splitSidebar.Panel1
        '
        Me.splitSidebar.Panel1.Controls.Add(Me.SideBar)
        Me.splitSidebar.Panel1MinSize = 50
        '
        'splitSidebar.Panel2
        '
        Me.splitSidebar.Panel2.Controls.Add(Me.chkNewFiles)
        Me.splitSidebar.Panel2.Controls.Add(Me.btnImage)
        Me.splitSidebar.Panel2.Controls.Add(Me.btnPath)
        Me.splitSidebar.Panel2.Controls.Add(Me.btnMainFile)
        Me.splitSidebar.Panel2.Controls.Add(Me.btnC64)
        Me.splitSidebar.Panel2.Controls.Add(Me.cboImage)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblImage)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblFavorites)
        Me.splitSidebar.Panel2.Controls.Add(Me.cboPath)
        Me.splitSidebar.Panel2.Controls.Add(Me.cboMainFile)
        Me.splitSidebar.Panel2.Controls.Add(Me.cboC64)
        Me.splitSidebar.Panel2.Controls.Add(Me.cboFilter)
        Me.splitSidebar.Panel2.Controls.Add(Me.cboFileTypes)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblPath)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblMainFile)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblC64)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblFileTypes)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblFilter)
        Me.splitSidebar.Panel2.Controls.Add(Me.cmdStopSearch)
        Me.splitSidebar.Panel2.Controls.Add(Me.lblSearch)
        Me.splitSidebar.Panel2.Controls.Add(Me.splitFilesPreview)
        Me.splitSidebar.Panel2MinSize = 50
        Me.splitSidebar.Size = New System.Drawing.Size(949, 557)
        Me.splitSidebar.SplitterDistance = 161
        Me.splitSidebar.TabIndex = 6
        Me.splitSidebar.TabStop = False
        '
        'SideBar
        '
        Me.SideBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideBar.Groups.AddRange(New C64Archiv.SideGroup() {Me.grView, Me.grFilter, Me.grFolder, Me.grDatabase})
        Me.SideBar.Location = New System.Drawing.Point(0, 0)
        Me.SideBar.Name = "SideBar"
        Me.SideBar.Size = New System.Drawing.Size(157, 553)
        Me.SideBar.TabIndex = 8
        '
        'grView
        '
        Me.grView.Buttons.AddRange(New C64Archiv.SideButton() {Me.sbMainList, Me.sbC64FileList, Me.sbNewFiles, Me.sbCategory, Me.sbChronic, Me.sbPreview, Me.sbEmulator})
        Me.grView.Image = My.Resources.Resources.Views
        Me.grView.Key = "Views"
        Me.grView.RadioMode = False
        Me.grView.Text = "Ansicht"
        '
        'sbMainList
        '
        Me.sbMainList.Image = My.Resources.Resources.SingleList
        Me.sbMainList.Key = "Mainlist"
        Me.sbMainList.Text = "Disks, Tapes,..."
        '
        'sbC64FileList
        '
        Me.sbC64FileList.Image = CType(resources.GetObject("sbC64FileList.Image"), System.Drawing.Image)
        Me.sbC64FileList.Key = "C64list"
        Me.sbC64FileList.Text = "C64-Dateien"
        '
        'sbNewFiles
        '
        Me.sbNewFiles.Image = My.Resources.Resources.NewFiles24
        Me.sbNewFiles.Key = "Newfiles"
        Me.sbNewFiles.Text = "Neue Dateien"
        Me.sbNewFiles.Visible = False
        '
        'sbCategory
        '
        Me.sbCategory.Image = My.Resources.Resources.Category
        Me.sbCategory.Key = "Category"
        Me.sbCategory.Text = "Kategorien"
        '
        'sbChronic
        '
        Me.sbChronic.Image = My.Resources.Resources.Chronic
        Me.sbChronic.Key = "Chronic"
        Me.sbChronic.Text = "Chronik"
        '
        'sbPreview
        '
        Me.sbPreview.Image = My.Resources.Resources.Preview24
        Me.sbPreview.Key = "Preview"
        Me.sbPreview.Text = "Voransicht"
        '
        'sbEmulator
        '
        Me.sbEmulator.Image = My.Resources.Resources.Start24
        Me.sbEmulator.Key = "Emulators"
        Me.sbEmulator.Text = "Emulatoren"
        '
        'grFilter
        '
        Me.grFilter.Buttons.AddRange(New C64Archiv.SideButton() {Me.sbNoFilter, Me.sbAddFilter})
        Me.grFilter.Image = My.Resources.Resources.Filter
        Me.grFilter.Key = "Filter"
        Me.grFilter.Text = "Filter"
        '
        'sbNoFilter
        '
        Me.sbNoFilter.Image = CType(resources.GetObject("sbNoFilter.Image"), System.Drawing.Image)
        Me.sbNoFilter.Key = "NoFilter"
        Me.sbNoFilter.Text = "Deaktivieren"
        '
        'sbAddFilter
        '
        Me.sbAddFilter.Image = My.Resources.Resources.AddFilter48
        Me.sbAddFilter.Key = "EditFilter"
        Me.sbAddFilter.Text = "Bearbeiten"
        '
        'grFolder
        '
        Me.grFolder.Image = My.Resources.Resources.Explorer
        Me.grFolder.Key = "Folder"
        Me.grFolder.Text = "Ordner"
        '
        'grDatabase
        '
        Me.grDatabase.Image = My.Resources.Resources.data_table
        Me.grDatabase.Key = "Database"
        Me.grDatabase.Text = "Datenbanken"
        '
        'chkNewFiles
        '
        Me.chkNewFiles.AutoSize = True
        Me.chkNewFiles.Enabled = False
        Me.chkNewFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNewFiles.ForeColor = System.Drawing.Color.Red
        Me.chkNewFiles.Location = New System.Drawing.Point(558, 21)
        Me.chkNewFiles.Name = "chkNewFiles"
        Me.chkNewFiles.Size = New System.Drawing.Size(104, 17)
        Me.chkNewFiles.TabIndex = 26
        Me.chkNewFiles.Text = "Neue Dateien"
        Me.chkNewFiles.UseVisualStyleBackColor = True
        '
        'btnImage
        '
        Me.btnImage.BackColor = System.Drawing.Color.White
        Me.btnImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnImage.Location = New System.Drawing.Point(631, 19)
        Me.btnImage.Name = "btnImage"
        Me.btnImage.Size = New System.Drawing.Size(21, 23)
        Me.btnImage.TabIndex = 25
        Me.btnImage.Text = ">"
        Me.btnImage.UseVisualStyleBackColor = False
        Me.btnImage.Visible = False
        '
        'btnPath
        '
        Me.btnPath.BackColor = System.Drawing.Color.White
        Me.btnPath.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnPath.Location = New System.Drawing.Point(359, 19)
        Me.btnPath.Name = "btnPath"
        Me.btnPath.Size = New System.Drawing.Size(21, 23)
        Me.btnPath.TabIndex = 24
        Me.btnPath.Text = ">"
        Me.btnPath.UseVisualStyleBackColor = False
        Me.btnPath.Visible = False
        '
        'btnMainFile
        '
        Me.btnMainFile.BackColor = System.Drawing.Color.White
        Me.btnMainFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnMainFile.Location = New System.Drawing.Point(179, 19)
        Me.btnMainFile.Name = "btnMainFile"
        Me.btnMainFile.Size = New System.Drawing.Size(21, 23)
        Me.btnMainFile.TabIndex = 23
        Me.btnMainFile.Text = ">"
        Me.btnMainFile.UseVisualStyleBackColor = False
        Me.btnMainFile.Visible = False
        '
        'btnC64
        '
        Me.btnC64.BackColor = System.Drawing.Color.White
        Me.btnC64.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnC64.Location = New System.Drawing.Point(85, 19)
        Me.btnC64.Name = "btnC64"
        Me.btnC64.Size = New System.Drawing.Size(21, 23)
        Me.btnC64.TabIndex = 22
        Me.btnC64.Text = ">"
        Me.btnC64.UseVisualStyleBackColor = False
        Me.btnC64.Visible = False
        '
        'cboImage
        '
        Me.cboImage.FormattingEnabled = True
        Me.cboImage.Location = New System.Drawing.Point(652, 20)
        Me.cboImage.Name = "cboImage"
        Me.cboImage.Size = New System.Drawing.Size(72, 21)
        Me.cboImage.TabIndex = 20
        Me.cboImage.Visible = False
        '
        'lblImage
        '
        Me.lblImage.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblImage.GradientColorTwo = System.Drawing.Color.Linen
        Me.lblImage.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblImage.Location = New System.Drawing.Point(631, 0)
        Me.lblImage.Name = "lblImage"
        Me.lblImage.Size = New System.Drawing.Size(93, 19)
        Me.lblImage.TabIndex = 21
        Me.lblImage.Tag = ""
        Me.lblImage.Text = "Image:"
        Me.lblImage.XButton = False
        '
        'lblFavorites
        '
        Me.lblFavorites.AutoSize = True
        Me.lblFavorites.Location = New System.Drawing.Point(558, 2)
        Me.lblFavorites.Name = "lblFavorites"
        Me.lblFavorites.Size = New System.Drawing.Size(70, 17)
        Me.lblFavorites.TabIndex = 18
        Me.lblFavorites.Text = "Favoriten"
        Me.lblFavorites.UseVisualStyleBackColor = True
        '
        'cboPath
        '
        Me.cboPath.FormattingEnabled = True
        Me.cboPath.Location = New System.Drawing.Point(381, 20)
        Me.cboPath.Name = "cboPath"
        Me.cboPath.Size = New System.Drawing.Size(76, 21)
        Me.cboPath.TabIndex = 4
        Me.cboPath.Visible = False
        '
        'cboMainFile
        '
        Me.cboMainFile.FormattingEnabled = True
        Me.cboMainFile.Location = New System.Drawing.Point(200, 20)
        Me.cboMainFile.Name = "cboMainFile"
        Me.cboMainFile.Size = New System.Drawing.Size(71, 21)
        Me.cboMainFile.TabIndex = 2
        Me.cboMainFile.Visible = False
        '
        'cboC64
        '
        Me.cboC64.FormattingEnabled = True
        Me.cboC64.Location = New System.Drawing.Point(106, 20)
        Me.cboC64.Name = "cboC64"
        Me.cboC64.Size = New System.Drawing.Size(72, 21)
        Me.cboC64.TabIndex = 1
        Me.cboC64.Visible = False
        '
        'cboFilter
        '
        Me.cboFilter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cboFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilter.FormattingEnabled = True
        Me.cboFilter.Location = New System.Drawing.Point(274, 20)
        Me.cboFilter.Name = "cboFilter"
        Me.cboFilter.Size = New System.Drawing.Size(86, 21)
        Me.cboFilter.TabIndex = 3
        Me.cboFilter.Visible = False
        '
        'cboFileTypes
        '
        Me.cboFileTypes.CheckOnClick = True
        Me.cboFileTypes.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cboFileTypes.DropDownHeight = 1
        Me.cboFileTypes.FirstItemIsSelectAll = False
        Me.cboFileTypes.FormattingEnabled = True
        Me.cboFileTypes.IntegralHeight = False
        Me.cboFileTypes.Location = New System.Drawing.Point(457, 20)
        Me.cboFileTypes.MaxDropDownItems = 15
        Me.cboFileTypes.Name = "cboFileTypes"
        Me.cboFileTypes.Size = New System.Drawing.Size(97, 21)
        Me.cboFileTypes.TabIndex = 5
        Me.cboFileTypes.ValueSeparator = ", "
        Me.cboFileTypes.Visible = False
        '
        'lblPath
        '
        Me.lblPath.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblPath.GradientColorTwo = System.Drawing.Color.Linen
        Me.lblPath.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblPath.Location = New System.Drawing.Point(359, 0)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(98, 19)
        Me.lblPath.TabIndex = 17
        Me.lblPath.Tag = ""
        Me.lblPath.Text = "Dateipfad:"
        Me.lblPath.XButton = False
        '
        'lblMainFile
        '
        Me.lblMainFile.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblMainFile.GradientColorTwo = System.Drawing.Color.Linen
        Me.lblMainFile.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblMainFile.Location = New System.Drawing.Point(179, 0)
        Me.lblMainFile.Name = "lblMainFile"
        Me.lblMainFile.Size = New System.Drawing.Size(93, 19)
        Me.lblMainFile.TabIndex = 15
        Me.lblMainFile.Tag = ""
        Me.lblMainFile.Text = "Disk, Tape,...:"
        Me.lblMainFile.XButton = False
        '
        'lblC64
        '
        Me.lblC64.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.lblC64.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblC64.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblC64.GradientColorTwo = System.Drawing.Color.Linen
        Me.lblC64.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblC64.Location = New System.Drawing.Point(85, 0)
        Me.lblC64.Name = "lblC64"
        Me.lblC64.Size = New System.Drawing.Size(93, 19)
        Me.lblC64.TabIndex = 13
        Me.lblC64.Tag = ""
        Me.lblC64.Text = "C64-Datei:"
        Me.lblC64.XButton = False
        '
        'lblFileTypes
        '
        Me.lblFileTypes.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblFileTypes.GradientColorTwo = System.Drawing.Color.Linen
        Me.lblFileTypes.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblFileTypes.Location = New System.Drawing.Point(454, 0)
        Me.lblFileTypes.Name = "lblFileTypes"
        Me.lblFileTypes.Size = New System.Drawing.Size(98, 19)
        Me.lblFileTypes.TabIndex = 10
        Me.lblFileTypes.Tag = ""
        Me.lblFileTypes.Text = "Dateiendungen:"
        Me.lblFileTypes.XButton = False
        '
        'lblFilter
        '
        Me.lblFilter.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblFilter.GradientColorTwo = System.Drawing.Color.Linen
        Me.lblFilter.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblFilter.Location = New System.Drawing.Point(273, 0)
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(87, 19)
        Me.lblFilter.TabIndex = 8
        Me.lblFilter.Tag = ""
        Me.lblFilter.Text = "Filter:"
        Me.lblFilter.Visible = False
        Me.lblFilter.XButton = False
        '
        'cmdStopSearch
        '
        Me.cmdStopSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cmdStopSearch.Enabled = False
        Me.cmdStopSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStopSearch.ForeColor = System.Drawing.Color.Red
        Me.cmdStopSearch.Image = My.Resources.Resources.Delete16
        Me.cmdStopSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdStopSearch.Location = New System.Drawing.Point(3, 19)
        Me.cmdStopSearch.Margin = New System.Windows.Forms.Padding(1)
        Me.cmdStopSearch.Name = "cmdStopSearch"
        Me.cmdStopSearch.Size = New System.Drawing.Size(79, 23)
        Me.cmdStopSearch.TabIndex = 0
        Me.cmdStopSearch.Text = "Löschen"
        Me.cmdStopSearch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdStopSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.cmdStopSearch.UseVisualStyleBackColor = False
        '
        'lblSearch
        '
        Me.lblSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearch.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblSearch.GradientColorTwo = System.Drawing.Color.Orange
        Me.lblSearch.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblSearch.Location = New System.Drawing.Point(3, 0)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(78, 19)
        Me.lblSearch.TabIndex = 6
        Me.lblSearch.Tag = ""
        Me.lblSearch.Text = "Suche:"
        Me.lblSearch.XButton = False
        '
        'splitFilesPreview
        '
        Me.splitFilesPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splitFilesPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitFilesPreview.Location = New System.Drawing.Point(3, 42)
        Me.splitFilesPreview.Name = "splitFilesPreview"
        '
        'splitFilesPreview.Panel1
        '
        Me.splitFilesPreview.Panel1.Controls.Add(Me.splitMainLists)
        Me.splitFilesPreview.Panel1MinSize = 250
        '
        'splitFilesPreview.Panel2
        '
        Me.splitFilesPreview.Panel2.Controls.Add(Me.splitPreview)
        Me.splitFilesPreview.Panel2MinSize = 50
        Me.splitFilesPreview.Size = New System.Drawing.Size(772, 513)
        Me.splitFilesPreview.SplitterDistance = 586
        Me.splitFilesPreview.TabIndex = 5
        Me.splitFilesPreview.TabStop = False
        '
        'splitMainLists
        '
        Me.splitMainLists.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splitMainLists.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitMainLists.Location = New System.Drawing.Point(0, 0)
        Me.splitMainLists.Name = "splitMainLists"
        Me.splitMainLists.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitMainLists.Panel1
        '
        Me.splitMainLists.Panel1.Controls.Add(Me.lblMainList)
        Me.splitMainLists.Panel1MinSize = 50
        '
        'splitMainLists.Panel2
        '
        Me.splitMainLists.Panel2.Controls.Add(Me.spltC64ButtonLabel)
        Me.splitMainLists.Panel2MinSize = 100
        Me.splitMainLists.Size = New System.Drawing.Size(584, 509)
        Me.splitMainLists.SplitterDistance = 158
        Me.splitMainLists.TabIndex = 3
        Me.splitMainLists.TabStop = False
        '
        'lblMainList
        '
        Me.lblMainList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMainList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMainList.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblMainList.GradientColorTwo = System.Drawing.Color.Orange
        Me.lblMainList.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblMainList.Location = New System.Drawing.Point(0, 0)
        Me.lblMainList.Name = "lblMainList"
        Me.lblMainList.Size = New System.Drawing.Size(579, 17)
        Me.lblMainList.TabIndex = 6
        Me.lblMainList.Tag = "Mainlist"
        Me.lblMainList.Text = "Disks, Tapes,..."
        Me.lblMainList.XButton = True
        '
        'spltC64ButtonLabel
        '
        Me.spltC64ButtonLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spltC64ButtonLabel.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spltC64ButtonLabel.IsSplitterFixed = True
        Me.spltC64ButtonLabel.Location = New System.Drawing.Point(0, 0)
        Me.spltC64ButtonLabel.Name = "spltC64ButtonLabel"
        '
        'spltC64ButtonLabel.Panel1
        '
        Me.spltC64ButtonLabel.Panel1.Controls.Add(Me.cmdAllC64)
        Me.spltC64ButtonLabel.Panel1Collapsed = True
        '
        'spltC64ButtonLabel.Panel2
        '
        Me.spltC64ButtonLabel.Panel2.Controls.Add(Me.lblC64List)
        Me.spltC64ButtonLabel.Size = New System.Drawing.Size(579, 19)
        Me.spltC64ButtonLabel.SplitterDistance = 96
        Me.spltC64ButtonLabel.SplitterWidth = 1
        Me.spltC64ButtonLabel.TabIndex = 3
        '
        'cmdAllC64
        '
        Me.cmdAllC64.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdAllC64.FlatAppearance.BorderSize = 2
        Me.cmdAllC64.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdAllC64.Location = New System.Drawing.Point(1, 0)
        Me.cmdAllC64.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.cmdAllC64.Name = "cmdAllC64"
        Me.cmdAllC64.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAllC64.Size = New System.Drawing.Size(97, 19)
        Me.cmdAllC64.TabIndex = 3
        Me.cmdAllC64.Text = "Alle C64"
        Me.cmdAllC64.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAllC64.UseVisualStyleBackColor = True
        '
        'lblC64List
        '
        Me.lblC64List.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblC64List.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblC64List.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblC64List.GradientColorTwo = System.Drawing.Color.Orange
        Me.lblC64List.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblC64List.Location = New System.Drawing.Point(0, 0)
        Me.lblC64List.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.lblC64List.Name = "lblC64List"
        Me.lblC64List.Size = New System.Drawing.Size(579, 17)
        Me.lblC64List.TabIndex = 1
        Me.lblC64List.Tag = "C64list"
        Me.lblC64List.Text = "C64-Dateien"
        Me.lblC64List.XButton = True
        '
        'splitPreview
        '
        Me.splitPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.splitPreview.Location = New System.Drawing.Point(0, 0)
        Me.splitPreview.Name = "splitPreview"
        Me.splitPreview.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitPreview.Panel1
        '
        Me.splitPreview.Panel1.Controls.Add(Me.btToggleFont)
        Me.splitPreview.Panel1.Controls.Add(Me.lblPreview)
        Me.splitPreview.Panel1.Controls.Add(Me.lvPreview)
        Me.splitPreview.Panel1.Controls.Add(Me.picPreview)
        Me.splitPreview.Panel1MinSize = 50
        '
        'splitPreview.Panel2
        '
        Me.splitPreview.Panel2.Controls.Add(Me.lvProfils)
        Me.splitPreview.Panel2.Controls.Add(Me.lblEmulatoren)
        Me.splitPreview.Panel2MinSize = 50
        Me.splitPreview.Size = New System.Drawing.Size(179, 509)
        Me.splitPreview.SplitterDistance = 322
        Me.splitPreview.TabIndex = 0
        '
        'btToggleFont
        '
        Me.btToggleFont.Image = CType(resources.GetObject("btToggleFont.Image"), System.Drawing.Image)
        Me.btToggleFont.Location = New System.Drawing.Point(0, 19)
        Me.btToggleFont.Name = "btToggleFont"
        Me.btToggleFont.Size = New System.Drawing.Size(19, 19)
        Me.btToggleFont.TabIndex = 8
        Me.btToggleFont.UseVisualStyleBackColor = True
        Me.btToggleFont.Visible = False
        '
        'lblPreview
        '
        Me.lblPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPreview.AutoEllipsis = True
        Me.lblPreview.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPreview.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblPreview.GradientColorTwo = System.Drawing.Color.Orange
        Me.lblPreview.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblPreview.Location = New System.Drawing.Point(0, 0)
        Me.lblPreview.Name = "lblPreview"
        Me.lblPreview.Size = New System.Drawing.Size(176, 19)
        Me.lblPreview.TabIndex = 5
        Me.lblPreview.Tag = "Preview"
        Me.lblPreview.Text = "Voransicht"
        Me.lblPreview.XButton = True
        '
        'lvPreview
        '
        Me.lvPreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvPreview.BackColor = System.Drawing.Color.MediumBlue
        Me.lvPreview.ForeColor = System.Drawing.Color.Transparent
        Me.lvPreview.FullRowSelect = True
        Me.lvPreview.HideSelection = False
        Me.lvPreview.Location = New System.Drawing.Point(1, 20)
        Me.lvPreview.MultiSelect = False
        Me.lvPreview.Name = "lvPreview"
        Me.lvPreview.Size = New System.Drawing.Size(174, 299)
        Me.lvPreview.TabIndex = 6
        Me.lvPreview.UseCompatibleStateImageBehavior = False
        Me.lvPreview.View = System.Windows.Forms.View.Details
        '
        'picPreview
        '
        Me.picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picPreview.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picPreview.Location = New System.Drawing.Point(0, 0)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(179, 322)
        Me.picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picPreview.TabIndex = 7
        Me.picPreview.TabStop = False
        Me.picPreview.Visible = False
        '
        'lvProfils
        '
        Me.lvProfils.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvProfils.BackColor = System.Drawing.Color.White
        Me.lvProfils.ContextMenuStrip = Me.popEditProfil
        Me.lvProfils.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lvProfils.FullRowSelect = True
        Me.lvProfils.HideSelection = False
        Me.lvProfils.Location = New System.Drawing.Point(1, 19)
        Me.lvProfils.MultiSelect = False
        Me.lvProfils.Name = "lvProfils"
        Me.lvProfils.ShowItemToolTips = True
        Me.lvProfils.Size = New System.Drawing.Size(174, 160)
        Me.lvProfils.TabIndex = 7
        Me.lvProfils.Tag = "0"
        Me.lvProfils.UseCompatibleStateImageBehavior = False
        Me.lvProfils.View = System.Windows.Forms.View.Details
        '
        'popEditProfil
        '
        Me.popEditProfil.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.popEditProfil.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popEdit})
        Me.popEditProfil.Name = "popEdit"
        Me.popEditProfil.Size = New System.Drawing.Size(135, 30)
        '
        'popEdit
        '
        Me.popEdit.Image = CType(resources.GetObject("popEdit.Image"), System.Drawing.Image)
        Me.popEdit.Name = "popEdit"
        Me.popEdit.Size = New System.Drawing.Size(134, 26)
        Me.popEdit.Text = "Bearbeiten"
        '
        'lblEmulatoren
        '
        Me.lblEmulatoren.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEmulatoren.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmulatoren.GradientColorOne = System.Drawing.Color.MintCream
        Me.lblEmulatoren.GradientColorTwo = System.Drawing.Color.Orange
        Me.lblEmulatoren.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblEmulatoren.Location = New System.Drawing.Point(0, 0)
        Me.lblEmulatoren.Name = "lblEmulatoren"
        Me.lblEmulatoren.Size = New System.Drawing.Size(176, 18)
        Me.lblEmulatoren.TabIndex = 6
        Me.lblEmulatoren.Tag = "Emulators"
        Me.lblEmulatoren.Text = "Emulatoren"
        Me.lblEmulatoren.XButton = True
        '
        'popDeleteDB
        '
        Me.popDeleteDB.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.popDeleteDB.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.popDelete})
        Me.popDeleteDB.Name = "popEdit"
        Me.popDeleteDB.Size = New System.Drawing.Size(123, 30)
        '
        'popDelete
        '
        Me.popDelete.Image = CType(resources.GetObject("popDelete.Image"), System.Drawing.Image)
        Me.popDelete.Name = "popDelete"
        Me.popDelete.Size = New System.Drawing.Size(122, 26)
        Me.popDelete.Text = "Löschen"
        '
        'SearchTimer
        '
        Me.SearchTimer.Interval = 800
        '
        'imgMain
        '
        Me.imgMain.ImageStream = CType(resources.GetObject("imgMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgMain.TransparentColor = System.Drawing.Color.Transparent
        Me.imgMain.Images.SetKeyName(0, "d64")
        Me.imgMain.Images.SetKeyName(1, "d71")
        Me.imgMain.Images.SetKeyName(2, "t64")
        Me.imgMain.Images.SetKeyName(3, "prg")
        Me.imgMain.Images.SetKeyName(4, "p00")
        Me.imgMain.Images.SetKeyName(5, "tap")
        Me.imgMain.Images.SetKeyName(6, "g64")
        Me.imgMain.Images.SetKeyName(7, "crt")
        Me.imgMain.Images.SetKeyName(8, "txt")
        Me.imgMain.Images.SetKeyName(9, "pdf")
        Me.imgMain.Images.SetKeyName(10, "d81")
        Me.imgMain.Images.SetKeyName(11, "zip")
        Me.imgMain.Images.SetKeyName(12, "rar")
        Me.imgMain.Images.SetKeyName(13, "7z")
        Me.imgMain.Images.SetKeyName(14, "jpg")
        Me.imgMain.Images.SetKeyName(15, "png")
        Me.imgMain.Images.SetKeyName(16, "nfo")
        Me.imgMain.Images.SetKeyName(17, "diz")
        Me.imgMain.Images.SetKeyName(18, "vsf")
        Me.imgMain.Images.SetKeyName(19, "bmp")
        Me.imgMain.Images.SetKeyName(20, "gif")
        Me.imgMain.Images.SetKeyName(21, "mp3")
        Me.imgMain.Images.SetKeyName(22, "c64")
        Me.imgMain.Images.SetKeyName(23, "tiff")
        Me.imgMain.Images.SetKeyName(24, "vfl")
        Me.imgMain.Images.SetKeyName(25, "mp4")
        Me.imgMain.Images.SetKeyName(26, "avi")
        Me.imgMain.Images.SetKeyName(27, "lnx")
        Me.imgMain.Images.SetKeyName(28, "z64")
        Me.imgMain.Images.SetKeyName(29, "gz")
        Me.imgMain.Images.SetKeyName(30, "nib")
        Me.imgMain.Images.SetKeyName(31, "lha")
        Me.imgMain.Images.SetKeyName(32, "sfx")
        Me.imgMain.Images.SetKeyName(33, "arc")
        Me.imgMain.Images.SetKeyName(34, "sda")
        Me.imgMain.Images.SetKeyName(35, "iso")
        Me.imgMain.Images.SetKeyName(36, "sid")
        Me.imgMain.Images.SetKeyName(37, "error")
        Me.imgMain.Images.SetKeyName(38, "time")
        Me.imgMain.Images.SetKeyName(39, "C64")
        '
        'TimerSidLabel
        '
        Me.TimerSidLabel.Interval = 400
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(952, 605)
        Me.Controls.Add(Me.splitSidebar)
        Me.Controls.Add(Me.tlbMain)
        Me.Controls.Add(Me.mnuHead)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnuHead
        Me.MinimumSize = New System.Drawing.Size(650, 441)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "C64"
        Me.mnuHead.ResumeLayout(False)
        Me.mnuHead.PerformLayout()
        Me.popMenu.ResumeLayout(False)
        Me.tlbMain.ResumeLayout(False)
        Me.tlbMain.PerformLayout()
        Me.splitSidebar.Panel1.ResumeLayout(False)
        Me.splitSidebar.Panel2.ResumeLayout(False)
        Me.splitSidebar.Panel2.PerformLayout()
        CType(Me.splitSidebar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitSidebar.ResumeLayout(False)
        Me.splitFilesPreview.Panel1.ResumeLayout(False)
        Me.splitFilesPreview.Panel2.ResumeLayout(False)
        CType(Me.splitFilesPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitFilesPreview.ResumeLayout(False)
        Me.splitMainLists.Panel1.ResumeLayout(False)
        Me.splitMainLists.Panel2.ResumeLayout(False)
        CType(Me.splitMainLists, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitMainLists.ResumeLayout(False)
        Me.spltC64ButtonLabel.Panel1.ResumeLayout(False)
        Me.spltC64ButtonLabel.Panel2.ResumeLayout(False)
        CType(Me.spltC64ButtonLabel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltC64ButtonLabel.ResumeLayout(False)
        Me.splitPreview.Panel1.ResumeLayout(False)
        Me.splitPreview.Panel2.ResumeLayout(False)
        CType(Me.splitPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitPreview.ResumeLayout(False)
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.popEditProfil.ResumeLayout(False)
        Me.popDeleteDB.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
