<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tabOptions = New TabControl()
        Me.tabGeneral = New TabPage()
        Me.tabView = New TabPage()
        Me.tabFileTypes = New TabPage()
        Me.tabEmul = New TabPage()
        Me.cmdOK = New Button()
        Me.cmdCancel = New Button()
        Me.lblTempPath = New Label()
        Me.txtTempPath = New TextBox()
        Me.cmdTempPath = New Button()
        Me.chkCacheLimit = New CheckBox()
        Me.numCacheLimit = New NumericUpDown()
        Me.chkDaysToRemember = New CheckBox()
        Me.numDaysToRemember = New NumericUpDown()
        Me.lblMaxZipSize = New Label()
        Me.numMaxZipSize = New NumericUpDown()
        Me.lblTransactionCount = New Label()
        Me.numTransactionCount = New NumericUpDown()
        Me.lblLanguage = New Label()
        Me.cboLanguage = New ComboBox()
        Me.chkCaseSensitive = New CheckBox()
        Me.chkRefreshExisting = New CheckBox()
        Me.chkRefreshZip = New CheckBox()
        Me.chkSevenZip = New CheckBox()
        Me.chkCloseForm = New CheckBox()
        Me.chkDoubleClick = New CheckBox()
        Me.chkHideSidplayer = New CheckBox()
        Me.grpViews = New GroupBox()
        Me.chkToolbar = New CheckBox()
        Me.chkSidebar = New CheckBox()
        Me.chkPreview = New CheckBox()
        Me.chkEmulators = New CheckBox()
        Me.chkChronic = New CheckBox()
        Me.chkFilter = New CheckBox()
        Me.chkFolder = New CheckBox()
        Me.chkDatabase = New CheckBox()
        Me.grpSearch = New GroupBox()
        Me.lstSearch = New CheckedListBox()
        Me.cmdUp = New Button()
        Me.cmdDown = New Button()
        Me.grpPreview = New GroupBox()
        Me.lblFont = New Label()
        Me.cboFont = New ComboBox()
        Me.lblFontSize = New Label()
        Me.numFontSize = New NumericUpDown()
        Me.lblSample = New Label()
        Me.cmdForeColor = New Button()
        Me.cmdBackColor = New Button()
        Me.lblFontMode = New Label()
        Me.cboFontMode = New ComboBox()
        Me.chkFontButton = New CheckBox()
        Me.chkC64FontInList = New CheckBox()
        Me.lvFileTypes = New ListView()
        Me.lblStartProgram = New Label()
        Me.cboStartProgram = New ComboBox()
        Me.tvEmul = New TreeView()
        Me.cmdNewEmu = New Button()
        Me.cmdNew = New Button()
        Me.cmdEdit = New Button()
        Me.cmdCopy = New Button()
        Me.cmdDelete = New Button()
        Me.colType = New ColumnHeader()
        Me.colStart = New ColumnHeader()
        Me.SuspendLayout()
        Me.tabOptions.Controls.AddRange(New Control() {Me.tabGeneral, Me.tabView, Me.tabFileTypes, Me.tabEmul})
        Me.tabOptions.Location = New Point(6, 6)
        Me.tabOptions.Size = New Size(548, 356)
        Me.tabGeneral.Controls.AddRange(New Control() {Me.lblTempPath, Me.txtTempPath, Me.cmdTempPath,
            Me.chkCacheLimit, Me.numCacheLimit, Me.chkDaysToRemember, Me.numDaysToRemember, Me.lblMaxZipSize,
            Me.numMaxZipSize, Me.lblTransactionCount, Me.numTransactionCount, Me.lblLanguage, Me.cboLanguage,
            Me.chkCaseSensitive, Me.chkRefreshExisting, Me.chkRefreshZip, Me.chkSevenZip, Me.chkCloseForm,
            Me.chkDoubleClick, Me.chkHideSidplayer})
        Me.tabGeneral.Padding = New Padding(3)
        Me.tabGeneral.Text = "Allgemein"
        Me.tabGeneral.UseVisualStyleBackColor = True
        Me.tabView.Controls.AddRange(New Control() {Me.grpViews, Me.grpSearch, Me.grpPreview})
        Me.tabView.Padding = New Padding(3)
        Me.tabView.Text = "Ansicht"
        Me.tabView.UseVisualStyleBackColor = True
        Me.tabFileTypes.Controls.AddRange(New Control() {Me.lvFileTypes, Me.lblStartProgram, Me.cboStartProgram})
        Me.tabFileTypes.Padding = New Padding(3)
        Me.tabFileTypes.Text = "Dateitypen"
        Me.tabFileTypes.UseVisualStyleBackColor = True
        Me.tabEmul.Controls.AddRange(New Control() {Me.tvEmul, Me.cmdNewEmu, Me.cmdNew, Me.cmdEdit, Me.cmdCopy,
            Me.cmdDelete})
        Me.tabEmul.Padding = New Padding(3)
        Me.tabEmul.Text = "Emulatoren"
        Me.tabEmul.UseVisualStyleBackColor = True
        Me.cmdOK.Location = New Point(398, 368)
        Me.cmdOK.Text = "OK"
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New Point(479, 368)
        Me.cmdCancel.Text = "Abbrechen"
        Me.lblTempPath.AutoSize = True
        Me.lblTempPath.Location = New Point(8, 11)
        Me.lblTempPath.Text = "Temp-Verzeichnis:"
        Me.txtTempPath.Location = New Point(130, 8)
        Me.txtTempPath.Size = New Size(360, 20)
        Me.cmdTempPath.Location = New Point(496, 7)
        Me.cmdTempPath.Size = New Size(30, 22)
        Me.cmdTempPath.Text = "..."
        Me.chkCacheLimit.AutoSize = True
        Me.chkCacheLimit.Location = New Point(8, 38)
        Me.chkCacheLimit.Text = "Cache-Limit (Einträge):"
        Me.numCacheLimit.Increment = New Decimal(100)
        Me.numCacheLimit.Location = New Point(330, 37)
        Me.numCacheLimit.Maximum = New Decimal(5000)
        Me.numCacheLimit.Minimum = New Decimal(200)
        Me.numCacheLimit.Size = New Size(80, 20)
        Me.numCacheLimit.Value = New Decimal(500)
        Me.chkDaysToRemember.AutoSize = True
        Me.chkDaysToRemember.Location = New Point(8, 64)
        Me.chkDaysToRemember.Text = "Komprimieren anbieten nach Tagen:"
        Me.numDaysToRemember.Location = New Point(330, 63)
        Me.numDaysToRemember.Maximum = New Decimal(999)
        Me.numDaysToRemember.Minimum = New Decimal(1)
        Me.numDaysToRemember.Size = New Size(80, 20)
        Me.numDaysToRemember.Value = New Decimal(100)
        Me.lblMaxZipSize.AutoSize = True
        Me.lblMaxZipSize.Location = New Point(8, 91)
        Me.lblMaxZipSize.Text = "Max. Archivgröße in MB (0 = unbegrenzt):"
        Me.numMaxZipSize.Location = New Point(330, 89)
        Me.numMaxZipSize.Maximum = New Decimal(100000)
        Me.numMaxZipSize.Size = New Size(80, 20)
        Me.lblTransactionCount.AutoSize = True
        Me.lblTransactionCount.Location = New Point(8, 117)
        Me.lblTransactionCount.Text = "Dateien je Transaktion:"
        Me.numTransactionCount.Location = New Point(330, 115)
        Me.numTransactionCount.Maximum = New Decimal(1000)
        Me.numTransactionCount.Minimum = New Decimal(10)
        Me.numTransactionCount.Size = New Size(80, 20)
        Me.numTransactionCount.Value = New Decimal(500)
        Me.lblLanguage.AutoSize = True
        Me.lblLanguage.Location = New Point(8, 144)
        Me.lblLanguage.Text = "Sprache:"
        Me.cboLanguage.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboLanguage.Location = New Point(330, 141)
        Me.cboLanguage.Size = New Size(150, 21)
        Me.cboLanguage.Sorted = True
        Me.chkCaseSensitive.AutoSize = True
        Me.chkCaseSensitive.Location = New Point(8, 176)
        Me.chkCaseSensitive.Text = "Dateiprüfung mit Groß-/Kleinschreibung"
        Me.chkRefreshExisting.AutoSize = True
        Me.chkRefreshExisting.Location = New Point(8, 198)
        Me.chkRefreshExisting.Text = "Vorhandene Dateien beim Import aktualisieren"
        Me.chkRefreshZip.AutoSize = True
        Me.chkRefreshZip.Location = New Point(8, 220)
        Me.chkRefreshZip.Text = "Auch Archive beim Import aktualisieren"
        Me.chkSevenZip.AutoSize = True
        Me.chkSevenZip.Location = New Point(8, 242)
        Me.chkSevenZip.Text = "7-Zip-Bibliothek (7z.dll) verwenden"
        Me.chkCloseForm.AutoSize = True
        Me.chkCloseForm.Location = New Point(8, 264)
        Me.chkCloseForm.Text = "Fortschrittsfenster nach der Aktion schließen"
        Me.chkDoubleClick.AutoSize = True
        Me.chkDoubleClick.Location = New Point(8, 286)
        Me.chkDoubleClick.Text = "Doppelklick startet die Datei"
        Me.chkHideSidplayer.AutoSize = True
        Me.chkHideSidplayer.Location = New Point(8, 308)
        Me.chkHideSidplayer.Text = "SID-Player ausblenden"
        Me.grpViews.Controls.AddRange(New Control() {Me.chkToolbar, Me.chkSidebar, Me.chkPreview, Me.chkEmulators,
            Me.chkChronic, Me.chkFilter, Me.chkFolder, Me.chkDatabase})
        Me.grpViews.Location = New Point(8, 6)
        Me.grpViews.Size = New Size(150, 222)
        Me.grpViews.Text = "Anzeigen"
        Me.chkToolbar.AutoSize = True
        Me.chkToolbar.Location = New Point(10, 20)
        Me.chkToolbar.Tag = "Toolbar"
        Me.chkToolbar.Text = "Symbolleiste"
        Me.chkSidebar.AutoSize = True
        Me.chkSidebar.Location = New Point(10, 45)
        Me.chkSidebar.Tag = "Sidebar"
        Me.chkSidebar.Text = "Seitenleiste"
        Me.chkPreview.AutoSize = True
        Me.chkPreview.Location = New Point(10, 70)
        Me.chkPreview.Tag = "Preview"
        Me.chkPreview.Text = "Voransicht"
        Me.chkEmulators.AutoSize = True
        Me.chkEmulators.Location = New Point(10, 95)
        Me.chkEmulators.Tag = "Emulators"
        Me.chkEmulators.Text = "Emulatoren"
        Me.chkChronic.AutoSize = True
        Me.chkChronic.Location = New Point(10, 120)
        Me.chkChronic.Tag = "Chronic"
        Me.chkChronic.Text = "Chronik"
        Me.chkFilter.AutoSize = True
        Me.chkFilter.Location = New Point(10, 145)
        Me.chkFilter.Tag = "Filter"
        Me.chkFilter.Text = "Filter"
        Me.chkFolder.AutoSize = True
        Me.chkFolder.Location = New Point(10, 170)
        Me.chkFolder.Tag = "Folder"
        Me.chkFolder.Text = "Ordner"
        Me.chkDatabase.AutoSize = True
        Me.chkDatabase.Location = New Point(10, 195)
        Me.chkDatabase.Tag = "Database"
        Me.chkDatabase.Text = "Datenbanken"
        Me.grpSearch.Controls.AddRange(New Control() {Me.lstSearch, Me.cmdUp, Me.cmdDown})
        Me.grpSearch.Location = New Point(166, 6)
        Me.grpSearch.Size = New Size(180, 222)
        Me.grpSearch.Text = "Suchfelder"
        Me.lstSearch.Location = New Point(8, 18)
        Me.lstSearch.Size = New Size(164, 154)
        Me.cmdUp.Location = New Point(8, 184)
        Me.cmdUp.Size = New Size(80, 23)
        Me.cmdUp.Text = "Nach oben"
        Me.cmdDown.Location = New Point(92, 184)
        Me.cmdDown.Size = New Size(80, 23)
        Me.cmdDown.Text = "Nach unten"
        Me.grpPreview.Controls.AddRange(New Control() {Me.lblFont, Me.cboFont, Me.lblFontSize, Me.numFontSize,
            Me.lblSample, Me.cmdForeColor, Me.cmdBackColor, Me.lblFontMode, Me.cboFontMode, Me.chkFontButton,
            Me.chkC64FontInList})
        Me.grpPreview.Location = New Point(354, 6)
        Me.grpPreview.Size = New Size(178, 318)
        Me.grpPreview.Text = "Voransicht"
        Me.lblFont.AutoSize = True
        Me.lblFont.Location = New Point(8, 20)
        Me.lblFont.Text = "Schriftart:"
        Me.cboFont.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboFont.Location = New Point(8, 36)
        Me.cboFont.Size = New Size(160, 21)
        Me.lblFontSize.AutoSize = True
        Me.lblFontSize.Location = New Point(8, 66)
        Me.lblFontSize.Text = "Schriftgröße:"
        Me.numFontSize.Location = New Point(108, 64)
        Me.numFontSize.Maximum = New Decimal(20)
        Me.numFontSize.Minimum = New Decimal(6)
        Me.numFontSize.Size = New Size(60, 20)
        Me.numFontSize.Value = New Decimal(8)
        Me.lblSample.Location = New Point(8, 92)
        Me.lblSample.Size = New Size(160, 28)
        Me.lblSample.Text = "READY."
        Me.lblSample.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdForeColor.Location = New Point(8, 126)
        Me.cmdForeColor.Size = New Size(160, 23)
        Me.cmdForeColor.Text = "Schriftfarbe"
        Me.cmdBackColor.Location = New Point(8, 154)
        Me.cmdBackColor.Size = New Size(160, 23)
        Me.cmdBackColor.Text = "Hintergrundfarbe"
        Me.lblFontMode.AutoSize = True
        Me.lblFontMode.Location = New Point(8, 186)
        Me.lblFontMode.Text = "Schreibweise:"
        Me.cboFontMode.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboFontMode.Location = New Point(8, 202)
        Me.cboFontMode.Size = New Size(160, 21)
        Me.chkFontButton.AutoSize = True
        Me.chkFontButton.Location = New Point(8, 236)
        Me.chkFontButton.Text = "Umschalter anzeigen"
        Me.chkC64FontInList.AutoSize = True
        Me.chkC64FontInList.Location = New Point(8, 260)
        Me.chkC64FontInList.Text = "C64-Schrift in Listen"
        Me.lvFileTypes.Columns.AddRange(New ColumnHeader() {Me.colType, Me.colStart})
        Me.lvFileTypes.CheckBoxes = True
        Me.lvFileTypes.FullRowSelect = True
        Me.lvFileTypes.HideSelection = False
        Me.lvFileTypes.Location = New Point(8, 8)
        Me.lvFileTypes.Size = New Size(524, 280)
        Me.lvFileTypes.View = System.Windows.Forms.View.Details
        Me.colType.Text = "Dateityp (Import)"
        Me.colType.Width = 120
        Me.colStart.Text = "Startprogramm"
        Me.colStart.Width = 380
        Me.lblStartProgram.AutoSize = True
        Me.lblStartProgram.Location = New Point(8, 300)
        Me.lblStartProgram.Text = "Startprogramm:"
        Me.cboStartProgram.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cboStartProgram.Enabled = False
        Me.cboStartProgram.Location = New Point(130, 296)
        Me.cboStartProgram.Size = New Size(300, 21)
        Me.tvEmul.CheckBoxes = True
        Me.tvEmul.HideSelection = False
        Me.tvEmul.Location = New Point(8, 8)
        Me.tvEmul.Size = New Size(400, 316)
        Me.tvEmul.Tag = "0"
        Me.cmdNewEmu.Location = New Point(416, 8)
        Me.cmdNewEmu.Size = New Size(116, 23)
        Me.cmdNewEmu.Text = "Neuer Emulator"
        Me.cmdNew.Location = New Point(416, 36)
        Me.cmdNew.Size = New Size(116, 23)
        Me.cmdNew.Text = "Neues Profil"
        Me.cmdEdit.Location = New Point(416, 64)
        Me.cmdEdit.Size = New Size(116, 23)
        Me.cmdEdit.Text = "Bearbeiten"
        Me.cmdCopy.Location = New Point(416, 92)
        Me.cmdCopy.Size = New Size(116, 23)
        Me.cmdCopy.Text = "Kopieren"
        Me.cmdDelete.Location = New Point(416, 120)
        Me.cmdDelete.Size = New Size(116, 23)
        Me.cmdDelete.Text = "Löschen"
        '
        'frmOptions
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(560, 398)
        Me.Controls.AddRange(New Control() {Me.tabOptions, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Optionen"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabOptions As TabControl
    Friend WithEvents tabGeneral As TabPage
    Friend WithEvents tabView As TabPage
    Friend WithEvents tabFileTypes As TabPage
    Friend WithEvents tabEmul As TabPage
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button
    Friend WithEvents lblTempPath As Label
    Friend WithEvents txtTempPath As TextBox
    Friend WithEvents cmdTempPath As Button
    Friend WithEvents chkCacheLimit As CheckBox
    Friend WithEvents numCacheLimit As NumericUpDown
    Friend WithEvents chkDaysToRemember As CheckBox
    Friend WithEvents numDaysToRemember As NumericUpDown
    Friend WithEvents lblMaxZipSize As Label
    Friend WithEvents numMaxZipSize As NumericUpDown
    Friend WithEvents lblTransactionCount As Label
    Friend WithEvents numTransactionCount As NumericUpDown
    Friend WithEvents lblLanguage As Label
    Friend WithEvents cboLanguage As ComboBox
    Friend WithEvents chkCaseSensitive As CheckBox
    Friend WithEvents chkRefreshExisting As CheckBox
    Friend WithEvents chkRefreshZip As CheckBox
    Friend WithEvents chkSevenZip As CheckBox
    Friend WithEvents chkCloseForm As CheckBox
    Friend WithEvents chkDoubleClick As CheckBox
    Friend WithEvents chkHideSidplayer As CheckBox
    Friend WithEvents grpViews As GroupBox
    Friend WithEvents chkToolbar As CheckBox
    Friend WithEvents chkSidebar As CheckBox
    Friend WithEvents chkPreview As CheckBox
    Friend WithEvents chkEmulators As CheckBox
    Friend WithEvents chkChronic As CheckBox
    Friend WithEvents chkFilter As CheckBox
    Friend WithEvents chkFolder As CheckBox
    Friend WithEvents chkDatabase As CheckBox
    Friend WithEvents grpSearch As GroupBox
    Friend WithEvents lstSearch As CheckedListBox
    Friend WithEvents cmdUp As Button
    Friend WithEvents cmdDown As Button
    Friend WithEvents grpPreview As GroupBox
    Friend WithEvents lblFont As Label
    Friend WithEvents cboFont As ComboBox
    Friend WithEvents lblFontSize As Label
    Friend WithEvents numFontSize As NumericUpDown
    Friend WithEvents lblSample As Label
    Friend WithEvents cmdForeColor As Button
    Friend WithEvents cmdBackColor As Button
    Friend WithEvents lblFontMode As Label
    Friend WithEvents cboFontMode As ComboBox
    Friend WithEvents chkFontButton As CheckBox
    Friend WithEvents chkC64FontInList As CheckBox
    Friend WithEvents lvFileTypes As ListView
    Friend WithEvents lblStartProgram As Label
    Friend WithEvents cboStartProgram As ComboBox
    Friend WithEvents tvEmul As TreeView
    Friend WithEvents cmdNewEmu As Button
    Friend WithEvents cmdNew As Button
    Friend WithEvents cmdEdit As Button
    Friend WithEvents cmdCopy As Button
    Friend WithEvents cmdDelete As Button
    Friend WithEvents colType As ColumnHeader
    Friend WithEvents colStart As ColumnHeader
End Class
