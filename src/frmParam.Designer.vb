<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParam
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmParam))
        Me.lblProfil = New System.Windows.Forms.Label
        Me.Profil = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cboParam = New System.Windows.Forms.ComboBox
        Me.cmdParam = New System.Windows.Forms.Button
        Me.lstParam = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblProfil
        '
        Me.lblProfil.Location = New System.Drawing.Point(80, 9)
        Me.lblProfil.Name = "lblProfil"
        Me.lblProfil.Size = New System.Drawing.Size(276, 13)
        Me.lblProfil.TabIndex = 36
        '
        'Profil
        '
        Me.Profil.Location = New System.Drawing.Point(10, 9)
        Me.Profil.Name = "Profil"
        Me.Profil.Size = New System.Drawing.Size(70, 13)
        Me.Profil.TabIndex = 35
        Me.Profil.Text = "Emulator:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(79, 18)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "Parameter:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(286, 172)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 25)
        Me.cmdCancel.TabIndex = 33
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(193, 172)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 25)
        Me.cmdOK.TabIndex = 32
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cboParam
        '
        Me.cboParam.FormattingEnabled = True
        Me.cboParam.Location = New System.Drawing.Point(83, 30)
        Me.cboParam.Name = "cboParam"
        Me.cboParam.Size = New System.Drawing.Size(257, 21)
        Me.cboParam.TabIndex = 38
        '
        'cmdParam
        '
        Me.cmdParam.Image = CType(resources.GetObject("cmdParam.Image"), System.Drawing.Image)
        Me.cmdParam.Location = New System.Drawing.Point(346, 30)
        Me.cmdParam.Name = "cmdParam"
        Me.cmdParam.Size = New System.Drawing.Size(23, 21)
        Me.cmdParam.TabIndex = 39
        Me.cmdParam.UseVisualStyleBackColor = True
        '
        'lstParam
        '
        Me.lstParam.FormattingEnabled = True
        Me.lstParam.Location = New System.Drawing.Point(13, 73)
        Me.lstParam.Name = "lstParam"
        Me.lstParam.Size = New System.Drawing.Size(355, 82)
        Me.lstParam.Sorted = True
        Me.lstParam.TabIndex = 40
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(327, 13)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Folgende Parameter stehen zur Verfügung:"
        '
        'frmParam
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(381, 206)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstParam)
        Me.Controls.Add(Me.cmdParam)
        Me.Controls.Add(Me.cboParam)
        Me.Controls.Add(Me.lblProfil)
        Me.Controls.Add(Me.Profil)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParam"
        Me.ShowInTaskbar = False
        Me.Text = "Parameter"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblProfil As System.Windows.Forms.Label
    Friend WithEvents Profil As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cboParam As System.Windows.Forms.ComboBox
    Friend WithEvents cmdParam As System.Windows.Forms.Button
    Friend WithEvents lstParam As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
