<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchPath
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSearchPath))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cboLostPath = New System.Windows.Forms.ComboBox()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.lblNewPath = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(262, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Welcher Dateipfad soll gesucht werden?"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Enabled = False
        Me.cmdOK.Location = New System.Drawing.Point(519, 144)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 31)
        Me.cmdOK.TabIndex = 23
        Me.cmdOK.Text = "Start"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 17)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Neuer Dateipfad:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(406, 144)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(105, 31)
        Me.cmdCancel.TabIndex = 34
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cboLostPath
        '
        Me.cboLostPath.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLostPath.FormattingEnabled = True
        Me.cboLostPath.Location = New System.Drawing.Point(12, 29)
        Me.cboLostPath.Name = "cboLostPath"
        Me.cboLostPath.Size = New System.Drawing.Size(609, 24)
        Me.cboLostPath.TabIndex = 35
        '
        'cmdPath
        '
        Me.cmdPath.Image = My.Resources.Resources.Explorer
        Me.cmdPath.Location = New System.Drawing.Point(574, 91)
        Me.cmdPath.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(47, 34)
        Me.cmdPath.TabIndex = 37
        Me.cmdPath.UseVisualStyleBackColor = True
        '
        'lblNewPath
        '
        Me.lblNewPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNewPath.Location = New System.Drawing.Point(12, 93)
        Me.lblNewPath.Name = "lblNewPath"
        Me.lblNewPath.Size = New System.Drawing.Size(555, 24)
        Me.lblNewPath.TabIndex = 38
        '
        'frmSearchPath
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(637, 188)
        Me.Controls.Add(Me.lblNewPath)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.cboLostPath)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchPath"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Dateipfad wiederherstellen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cboLostPath As System.Windows.Forms.ComboBox
    Friend WithEvents cmdPath As System.Windows.Forms.Button
    Friend WithEvents lblNewPath As System.Windows.Forms.Label
End Class
