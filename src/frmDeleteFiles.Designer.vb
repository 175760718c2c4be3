<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeleteFiles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDeleteFiles))
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.optDBandPC = New System.Windows.Forms.RadioButton()
        Me.optDB = New System.Windows.Forms.RadioButton()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(361, 108)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(105, 31)
        Me.cmdCancel.TabIndex = 15
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(241, 108)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 31)
        Me.cmdOK.TabIndex = 14
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.Location = New System.Drawing.Point(16, 11)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(451, 34)
        Me.lblMsg.TabIndex = 16
        Me.lblMsg.Text = "Label1"
        '
        'optDBandPC
        '
        Me.optDBandPC.AutoSize = True
        Me.optDBandPC.Location = New System.Drawing.Point(20, 76)
        Me.optDBandPC.Margin = New System.Windows.Forms.Padding(4)
        Me.optDBandPC.Name = "optDBandPC"
        Me.optDBandPC.Size = New System.Drawing.Size(327, 21)
        Me.optDBandPC.TabIndex = 22
        Me.optDBandPC.Text = "Aus der Datenbank und vom Computer löschen"
        Me.optDBandPC.UseVisualStyleBackColor = True
        '
        'optDB
        '
        Me.optDB.AutoSize = True
        Me.optDB.Checked = True
        Me.optDB.Location = New System.Drawing.Point(20, 49)
        Me.optDB.Margin = New System.Windows.Forms.Padding(4)
        Me.optDB.Name = "optDB"
        Me.optDB.Size = New System.Drawing.Size(204, 21)
        Me.optDB.TabIndex = 21
        Me.optDB.TabStop = True
        Me.optDB.Text = "Aus der Datenbank löschen"
        Me.optDB.UseVisualStyleBackColor = True
        '
        'frmDeleteFiles
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(472, 146)
        Me.Controls.Add(Me.optDBandPC)
        Me.Controls.Add(Me.optDB)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDeleteFiles"
        Me.Text = "Löschen"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents optDBandPC As System.Windows.Forms.RadioButton
    Friend WithEvents optDB As System.Windows.Forms.RadioButton
End Class
