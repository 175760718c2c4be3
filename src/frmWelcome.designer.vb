<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWelcome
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWelcome))
        Me.cmdForward = New System.Windows.Forms.Button()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.pnl1 = New System.Windows.Forms.Panel()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblStep = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnl3 = New System.Windows.Forms.Panel()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.cboEmus = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnl2 = New System.Windows.Forms.Panel()
        Me.cmdFolder = New System.Windows.Forms.Button()
        Me.cmdFile = New System.Windows.Forms.Button()
        Me.pnl1.SuspendLayout()
        Me.pnl3.SuspendLayout()
        Me.pnl2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdForward
        '
        Me.cmdForward.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdForward.Location = New System.Drawing.Point(168, 228)
        Me.cmdForward.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdForward.Name = "cmdForward"
        Me.cmdForward.Size = New System.Drawing.Size(105, 31)
        Me.cmdForward.TabIndex = 21
        Me.cmdForward.Text = "Weiter"
        Me.cmdForward.UseVisualStyleBackColor = True
        '
        'cmdBack
        '
        Me.cmdBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdBack.Enabled = False
        Me.cmdBack.Location = New System.Drawing.Point(31, 228)
        Me.cmdBack.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(105, 31)
        Me.cmdBack.TabIndex = 19
        Me.cmdBack.Text = "Zurück"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Location = New System.Drawing.Point(303, 228)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 31)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "Beenden"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'pnl1
        '
        Me.pnl1.Controls.Add(Me.lblMsg)
        Me.pnl1.Location = New System.Drawing.Point(-5, 76)
        Me.pnl1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnl1.Name = "pnl1"
        Me.pnl1.Size = New System.Drawing.Size(475, 122)
        Me.pnl1.TabIndex = 22
        '
        'lblMsg
        '
        Me.lblMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(21, 50)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(435, 31)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.Text = "Neue Datenbank erstellen"
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStep
        '
        Me.lblStep.BackColor = System.Drawing.Color.White
        Me.lblStep.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep.Location = New System.Drawing.Point(-1, 36)
        Me.lblStep.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(471, 37)
        Me.lblStep.TabIndex = 24
        Me.lblStep.Text = "Schritt"
        Me.lblStep.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(-1, -1)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(471, 37)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Willkommen beim C64-Archiv!"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnl3
        '
        Me.pnl3.Controls.Add(Me.txtPath)
        Me.pnl3.Controls.Add(Me.cmdPath)
        Me.pnl3.Controls.Add(Me.cboEmus)
        Me.pnl3.Controls.Add(Me.Label4)
        Me.pnl3.Controls.Add(Me.Label3)
        Me.pnl3.Location = New System.Drawing.Point(-4, 193)
        Me.pnl3.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnl3.Name = "pnl3"
        Me.pnl3.Size = New System.Drawing.Size(473, 151)
        Me.pnl3.TabIndex = 25
        Me.pnl3.Visible = False
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(15, 118)
        Me.txtPath.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtPath.MaxLength = 150
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(396, 22)
        Me.txtPath.TabIndex = 8
        '
        'cmdPath
        '
        Me.cmdPath.Image = My.Resources.Resources.Explorer
        Me.cmdPath.Location = New System.Drawing.Point(413, 113)
        Me.cmdPath.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(41, 33)
        Me.cmdPath.TabIndex = 7
        Me.cmdPath.UseVisualStyleBackColor = True
        '
        'cboEmus
        '
        Me.cboEmus.FormattingEnabled = True
        Me.cboEmus.Location = New System.Drawing.Point(145, 49)
        Me.cboEmus.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboEmus.Name = "cboEmus"
        Me.cboEmus.Size = New System.Drawing.Size(160, 24)
        Me.cboEmus.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(20, 79)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(435, 31)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Emulatorpfad festlegen"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(20, 15)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(435, 31)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Standard-Emulator auswählen:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnl2
        '
        Me.pnl2.Controls.Add(Me.cmdFolder)
        Me.pnl2.Controls.Add(Me.cmdFile)
        Me.pnl2.Location = New System.Drawing.Point(4, 352)
        Me.pnl2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnl2.Name = "pnl2"
        Me.pnl2.Size = New System.Drawing.Size(465, 151)
        Me.pnl2.TabIndex = 27
        Me.pnl2.Visible = False
        '
        'cmdFolder
        '
        Me.cmdFolder.Image = CType(resources.GetObject("cmdFolder.Image"), System.Drawing.Image)
        Me.cmdFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdFolder.Location = New System.Drawing.Point(107, 74)
        Me.cmdFolder.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdFolder.Name = "cmdFolder"
        Me.cmdFolder.Size = New System.Drawing.Size(257, 38)
        Me.cmdFolder.TabIndex = 2
        Me.cmdFolder.Text = "Ordner importieren"
        Me.cmdFolder.UseVisualStyleBackColor = True
        '
        'cmdFile
        '
        Me.cmdFile.Image = My.Resources.Resources.Import
        Me.cmdFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdFile.Location = New System.Drawing.Point(107, 17)
        Me.cmdFile.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdFile.Name = "cmdFile"
        Me.cmdFile.Size = New System.Drawing.Size(257, 38)
        Me.cmdFile.TabIndex = 1
        Me.cmdFile.Text = "Datei importieren"
        Me.cmdFile.UseVisualStyleBackColor = True
        '
        'frmWelcome
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(467, 262)
        Me.Controls.Add(Me.pnl2)
        Me.Controls.Add(Me.pnl3)
        Me.Controls.Add(Me.lblStep)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnl1)
        Me.Controls.Add(Me.cmdForward)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdOK)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWelcome"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "C64-Archiv"
        Me.pnl1.ResumeLayout(False)
        Me.pnl3.ResumeLayout(False)
        Me.pnl3.PerformLayout()
        Me.pnl2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdForward As System.Windows.Forms.Button
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents pnl1 As System.Windows.Forms.Panel
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnl3 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboEmus As System.Windows.Forms.ComboBox
    Friend WithEvents cmdPath As System.Windows.Forms.Button
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents pnl2 As System.Windows.Forms.Panel
    Friend WithEvents cmdFile As System.Windows.Forms.Button
    Friend WithEvents cmdFolder As System.Windows.Forms.Button
End Class
