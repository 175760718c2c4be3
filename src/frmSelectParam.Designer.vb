<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectParam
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboParams = New System.Windows.Forms.ComboBox()
        Me.lvParams = New System.Windows.Forms.ListView()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.SearchTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(500, 353)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(105, 31)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = true
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(387, 353)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 31)
        Me.cmdOK.TabIndex = 21
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = true
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(16, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 17)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Datei:"
        '
        'cboParams
        '
        Me.cboParams.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboParams.FormattingEnabled = true
        Me.cboParams.Location = New System.Drawing.Point(71, 7)
        Me.cboParams.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboParams.Name = "cboParams"
        Me.cboParams.Size = New System.Drawing.Size(255, 24)
        Me.cboParams.Sorted = true
        Me.cboParams.TabIndex = 24
        '
        'lvParams
        '
        Me.lvParams.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.lvParams.FullRowSelect = true
        Me.lvParams.HideSelection = false
        Me.lvParams.Location = New System.Drawing.Point(16, 41)
        Me.lvParams.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lvParams.MultiSelect = false
        Me.lvParams.Name = "lvParams"
        Me.lvParams.Size = New System.Drawing.Size(588, 304)
        Me.lvParams.TabIndex = 25
        Me.lvParams.UseCompatibleStateImageBehavior = false
        Me.lvParams.View = System.Windows.Forms.View.Details
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(341, 11)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 17)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Beschreibung:"
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(464, 7)
        Me.txtSearch.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSearch.MaxLength = 20
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(140, 22)
        Me.txtSearch.TabIndex = 27
        '
        'SearchTimer
        '
        Me.SearchTimer.Interval = 800
        '
        'frmSelectParam
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120!, 120!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(621, 388)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lvParams)
        Me.Controls.Add(Me.cboParams)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MinimizeBox = false
        Me.MinimumSize = New System.Drawing.Size(637, 424)
        Me.Name = "frmSelectParam"
        Me.ShowIcon = false
        Me.ShowInTaskbar = false
        Me.Text = "Parameter auswählen"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboParams As System.Windows.Forms.ComboBox
    Friend WithEvents lvParams As System.Windows.Forms.ListView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents SearchTimer As System.Windows.Forms.Timer
End Class
