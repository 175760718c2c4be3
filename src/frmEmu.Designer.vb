<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmu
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboEmus = New System.Windows.Forms.ComboBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.chkDefault = New System.Windows.Forms.CheckBox()
        Me.cboPath = New System.Windows.Forms.ComboBox()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(464, 117)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(105, 31)
        Me.cmdCancel.TabIndex = 9
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(355, 117)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 31)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Emulator:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 44)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Name:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 76)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 17)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Dateipfad:"
        '
        'cboEmus
        '
        Me.cboEmus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmus.FormattingEnabled = True
        Me.cboEmus.Location = New System.Drawing.Point(104, 11)
        Me.cboEmus.Margin = New System.Windows.Forms.Padding(4)
        Me.cboEmus.Name = "cboEmus"
        Me.cboEmus.Size = New System.Drawing.Size(160, 24)
        Me.cboEmus.TabIndex = 1
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(104, 44)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(464, 22)
        Me.txtName.TabIndex = 3
        '
        'chkDefault
        '
        Me.chkDefault.AutoSize = True
        Me.chkDefault.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDefault.Location = New System.Drawing.Point(16, 117)
        Me.chkDefault.Margin = New System.Windows.Forms.Padding(4)
        Me.chkDefault.Name = "chkDefault"
        Me.chkDefault.Size = New System.Drawing.Size(191, 21)
        Me.chkDefault.TabIndex = 7
        Me.chkDefault.Text = "Standard-Profile erstellen"
        Me.chkDefault.UseVisualStyleBackColor = True
        Me.chkDefault.Visible = False
        '
        'cboPath
        '
        Me.cboPath.FormattingEnabled = True
        Me.cboPath.Location = New System.Drawing.Point(104, 73)
        Me.cboPath.Margin = New System.Windows.Forms.Padding(4)
        Me.cboPath.Name = "cboPath"
        Me.cboPath.Size = New System.Drawing.Size(419, 24)
        Me.cboPath.TabIndex = 5
        '
        'cmdPath
        '
        Me.cmdPath.Image = My.Resources.Resources.Explorer
        Me.cmdPath.Location = New System.Drawing.Point(532, 71)
        Me.cmdPath.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(40, 33)
        Me.cmdPath.TabIndex = 6
        Me.cmdPath.UseVisualStyleBackColor = True
        '
        'frmEmu
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(577, 154)
        Me.Controls.Add(Me.cboPath)
        Me.Controls.Add(Me.chkDefault)
        Me.Controls.Add(Me.cmdPath)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cboEmus)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEmu"
        Me.ShowInTaskbar = False
        Me.Text = "frmEmu"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboEmus As System.Windows.Forms.ComboBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents cmdPath As System.Windows.Forms.Button
    Friend WithEvents chkDefault As System.Windows.Forms.CheckBox
    Friend WithEvents cboPath As System.Windows.Forms.ComboBox
End Class
