<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDBUpdate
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
        Me.components = New System.ComponentModel.Container()
        Me.lblUpdate = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdPath = New System.Windows.Forms.Button()
        Me.grpBox = New System.Windows.Forms.GroupBox()
        Me.progTest = New C64Archiv.myCustomProgressBar()
        Me.lblWork = New System.Windows.Forms.Label()
        Me.lblDBUpdate = New System.Windows.Forms.Label()
        Me.pic = New System.Windows.Forms.PictureBox()
        Me.grpBox.SuspendLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblUpdate
        '
        Me.lblUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdate.Location = New System.Drawing.Point(13, 77)
        Me.lblUpdate.Name = "lblUpdate"
        Me.lblUpdate.Size = New System.Drawing.Size(368, 114)
        Me.lblUpdate.TabIndex = 0
        Me.lblUpdate.Text = "M"
        Me.lblUpdate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.None
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(290, 256)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(83, 20)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(199, 256)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(83, 20)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdPath
        '
        Me.cmdPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPath.Location = New System.Drawing.Point(13, 256)
        Me.cmdPath.Name = "cmdPath"
        Me.cmdPath.Size = New System.Drawing.Size(166, 20)
        Me.cmdPath.TabIndex = 6
        Me.cmdPath.Text = "Dateipfad ändern"
        Me.cmdPath.UseVisualStyleBackColor = True
        '
        'grpBox
        '
        Me.grpBox.Controls.Add(Me.progTest)
        Me.grpBox.Controls.Add(Me.lblWork)
        Me.grpBox.Controls.Add(Me.lblDBUpdate)
        Me.grpBox.Controls.Add(Me.pic)
        Me.grpBox.Controls.Add(Me.lblUpdate)
        Me.grpBox.Controls.Add(Me.cmdPath)
        Me.grpBox.Controls.Add(Me.cmdOK)
        Me.grpBox.Controls.Add(Me.cmdCancel)
        Me.grpBox.Location = New System.Drawing.Point(4, 4)
        Me.grpBox.Name = "grpBox"
        Me.grpBox.Size = New System.Drawing.Size(391, 282)
        Me.grpBox.TabIndex = 7
        Me.grpBox.TabStop = False
        '
        'progTest
        '
        Me.progTest.Location = New System.Drawing.Point(13, 229)
        Me.progTest.Name = "progTest"
        Me.progTest.Size = New System.Drawing.Size(360, 21)
        Me.progTest.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.progTest.TabIndex = 10
        Me.progTest.Text = Nothing
        '
        'lblWork
        '
        Me.lblWork.AutoSize = True
        Me.lblWork.Location = New System.Drawing.Point(13, 200)
        Me.lblWork.Name = "lblWork"
        Me.lblWork.Size = New System.Drawing.Size(39, 13)
        Me.lblWork.TabIndex = 9
        Me.lblWork.Text = "Dauer:"
        '
        'lblDBUpdate
        '
        Me.lblDBUpdate.AutoSize = True
        Me.lblDBUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDBUpdate.Location = New System.Drawing.Point(112, 39)
        Me.lblDBUpdate.Name = "lblDBUpdate"
        Me.lblDBUpdate.Size = New System.Drawing.Size(188, 17)
        Me.lblDBUpdate.TabIndex = 8
        Me.lblDBUpdate.Text = "Datenbankaktualisierung"
        '
        'pic
        '
        Me.pic.Image = My.Resources.Resources.Main48
        Me.pic.Location = New System.Drawing.Point(13, 18)
        Me.pic.Name = "pic"
        Me.pic.Size = New System.Drawing.Size(54, 55)
        Me.pic.TabIndex = 7
        Me.pic.TabStop = False
        '
        'frmDBUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(401, 294)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Location = New System.Drawing.Point(1, 1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDBUpdate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "C64-Archiv"
        Me.grpBox.ResumeLayout(False)
        Me.grpBox.PerformLayout()
        CType(Me.pic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblUpdate As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdPath As System.Windows.Forms.Button
    Friend WithEvents grpBox As System.Windows.Forms.GroupBox
    Friend WithEvents pic As System.Windows.Forms.PictureBox
    Friend WithEvents lblDBUpdate As System.Windows.Forms.Label
    Friend WithEvents lblWork As System.Windows.Forms.Label
    Friend WithEvents progTest As myCustomProgressBar
End Class
