<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmError
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmError))
        Me.lvErrors = New System.Windows.Forms.ListView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdClipboard = New System.Windows.Forms.Button()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvErrors
        '
        Me.lvErrors.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvErrors.FullRowSelect = True
        Me.lvErrors.HideSelection = False
        Me.lvErrors.Location = New System.Drawing.Point(2, 2)
        Me.lvErrors.MultiSelect = False
        Me.lvErrors.Name = "lvErrors"
        Me.lvErrors.Size = New System.Drawing.Size(592, 274)
        Me.lvErrors.TabIndex = 26
        Me.lvErrors.UseCompatibleStateImageBehavior = False
        Me.lvErrors.View = System.Windows.Forms.View.Details
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.Location = New System.Drawing.Point(509, 281)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 25)
        Me.cmdOK.TabIndex = 27
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdClipboard
        '
        Me.cmdClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClipboard.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClipboard.Image = CType(resources.GetObject("cmdClipboard.Image"), System.Drawing.Image)
        Me.cmdClipboard.Location = New System.Drawing.Point(390, 281)
        Me.cmdClipboard.Name = "cmdClipboard"
        Me.cmdClipboard.Size = New System.Drawing.Size(113, 25)
        Me.cmdClipboard.TabIndex = 28
        Me.cmdClipboard.Text = "Clipboard"
        Me.cmdClipboard.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdClipboard.UseVisualStyleBackColor = True
        '
        'cmdPath
        '
        Me.cmdPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdPath.Enabled = False
        Me.cmdPath.Image = CType(resources.GetObject("cmdPath.Image"), System.Drawing.Image)
        Me.cmdPath.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPath.Location = New System.Drawing.Point(2, 281)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(131, 25)
        Me.cmdPath.TabIndex = 29
        Me.cmdPath.Text = "Dateipfad"
        Me.cmdPath.UseVisualStyleBackColor = True
        '
        'frmError
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(598, 307)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.cmdClipboard)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lvErrors)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(613, 294)
        Me.Name = "frmError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fehler"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvErrors As System.Windows.Forms.ListView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdClipboard As System.Windows.Forms.Button
    Friend WithEvents cmdPath As System.Windows.Forms.Button
End Class
