<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmC64File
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmC64File))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txtFile = New System.Windows.Forms.TextBox()
        Me.lblC64 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblPath = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMemo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblEx = New System.Windows.Forms.Label()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.lblEmu = New System.Windows.Forms.Label()
        Me.cboProfils = New System.Windows.Forms.ComboBox()
        Me.lblExt = New System.Windows.Forms.Label()
        Me.cmdDelPos = New System.Windows.Forms.Button()
        Me.cmdNewPos = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.dvParams = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fActiv = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tParam = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dvParams, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtFile
        '
        Me.txtFile.Enabled = False
        Me.txtFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFile.Location = New System.Drawing.Point(99, 12)
        Me.txtFile.MaxLength = 150
        Me.txtFile.Name = "txtFile"
        Me.txtFile.Size = New System.Drawing.Size(274, 20)
        Me.txtFile.TabIndex = 11
        '
        'lblC64
        '
        Me.lblC64.Location = New System.Drawing.Point(13, 14)
        Me.lblC64.Name = "lblC64"
        Me.lblC64.Size = New System.Drawing.Size(80, 17)
        Me.lblC64.TabIndex = 10
        Me.lblC64.Text = "C64-Datei:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(289, 349)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(84, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(198, 349)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(84, 25)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Dateipfad:"
        '
        'lblPath
        '
        Me.lblPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblPath.Location = New System.Drawing.Point(99, 60)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Size = New System.Drawing.Size(274, 56)
        Me.lblPath.TabIndex = 16
        Me.lblPath.Text = "Path"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Bemerkung:"
        '
        'txtMemo
        '
        Me.txtMemo.Location = New System.Drawing.Point(99, 115)
        Me.txtMemo.MaxLength = 500
        Me.txtMemo.Multiline = True
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMemo.Size = New System.Drawing.Size(274, 80)
        Me.txtMemo.TabIndex = 20
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Größe:"
        '
        'lblEx
        '
        Me.lblEx.AutoSize = True
        Me.lblEx.Location = New System.Drawing.Point(209, 39)
        Me.lblEx.Name = "lblEx"
        Me.lblEx.Size = New System.Drawing.Size(71, 13)
        Me.lblEx.TabIndex = 22
        Me.lblEx.Text = "Dateiendung:"
        '
        'lblSize
        '
        Me.lblSize.Location = New System.Drawing.Point(99, 39)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(103, 13)
        Me.lblSize.TabIndex = 23
        Me.lblSize.Text = "Size"
        '
        'lblEmu
        '
        Me.lblEmu.Location = New System.Drawing.Point(13, 205)
        Me.lblEmu.Name = "lblEmu"
        Me.lblEmu.Size = New System.Drawing.Size(83, 42)
        Me.lblEmu.TabIndex = 25
        Me.lblEmu.Text = "Standardprofil:"
        Me.lblEmu.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cboProfils
        '
        Me.cboProfils.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboProfils.FormattingEnabled = True
        Me.cboProfils.Location = New System.Drawing.Point(99, 205)
        Me.cboProfils.Name = "cboProfils"
        Me.cboProfils.Size = New System.Drawing.Size(274, 21)
        Me.cboProfils.Sorted = True
        Me.cboProfils.TabIndex = 26
        '
        'lblExt
        '
        Me.lblExt.AutoSize = True
        Me.lblExt.Location = New System.Drawing.Point(342, 39)
        Me.lblExt.Name = "lblExt"
        Me.lblExt.Size = New System.Drawing.Size(22, 13)
        Me.lblExt.TabIndex = 27
        Me.lblExt.Text = "Ext"
        '
        'cmdDelPos
        '
        Me.cmdDelPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelPos.Enabled = False
        Me.cmdDelPos.Image = CType(resources.GetObject("cmdDelPos.Image"), System.Drawing.Image)
        Me.cmdDelPos.Location = New System.Drawing.Point(30, 306)
        Me.cmdDelPos.Name = "cmdDelPos"
        Me.cmdDelPos.Size = New System.Drawing.Size(25, 24)
        Me.cmdDelPos.TabIndex = 29
        Me.cmdDelPos.Tag = "4"
        Me.cmdDelPos.UseVisualStyleBackColor = True
        '
        'cmdNewPos
        '
        Me.cmdNewPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewPos.Enabled = False
        Me.cmdNewPos.Image = CType(resources.GetObject("cmdNewPos.Image"), System.Drawing.Image)
        Me.cmdNewPos.Location = New System.Drawing.Point(30, 249)
        Me.cmdNewPos.Name = "cmdNewPos"
        Me.cmdNewPos.Size = New System.Drawing.Size(25, 22)
        Me.cmdNewPos.TabIndex = 28
        Me.cmdNewPos.Tag = "0"
        Me.cmdNewPos.UseVisualStyleBackColor = True
        '
        'cmdStart
        '
        Me.cmdStart.Image = My.Resources.Resources.Start16
        Me.cmdStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdStart.Location = New System.Drawing.Point(102, 349)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(84, 25)
        Me.cmdStart.TabIndex = 30
        Me.cmdStart.Text = "Start"
        Me.cmdStart.UseVisualStyleBackColor = True
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Enabled = False
        Me.cmdEdit.Image = CType(resources.GetObject("cmdEdit.Image"), System.Drawing.Image)
        Me.cmdEdit.Location = New System.Drawing.Point(30, 278)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(25, 22)
        Me.cmdEdit.TabIndex = 31
        Me.cmdEdit.Tag = "1"
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'dvParams
        '
        Me.dvParams.AllowUserToAddRows = False
        Me.dvParams.AllowUserToDeleteRows = False
        Me.dvParams.AllowUserToResizeColumns = False
        Me.dvParams.AllowUserToResizeRows = False
        Me.dvParams.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dvParams.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dvParams.BackgroundColor = System.Drawing.Color.White
        Me.dvParams.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dvParams.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.fActiv, Me.tParam})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dvParams.DefaultCellStyle = DataGridViewCellStyle1
        Me.dvParams.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dvParams.Location = New System.Drawing.Point(99, 231)
        Me.dvParams.Name = "dvParams"
        Me.dvParams.RowHeadersVisible = False
        Me.dvParams.RowTemplate.Height = 20
        Me.dvParams.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dvParams.Size = New System.Drawing.Size(274, 107)
        Me.dvParams.TabIndex = 32
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        Me.ID.Width = 43
        '
        'fActiv
        '
        Me.fActiv.HeaderText = "Aktiv"
        Me.fActiv.Name = "fActiv"
        Me.fActiv.Width = 37
        '
        'tParam
        '
        Me.tParam.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.tParam.HeaderText = "Parameter"
        Me.tParam.Name = "tParam"
        Me.tParam.ReadOnly = True
        Me.tParam.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tParam.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'frmC64File
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(378, 385)
        Me.Controls.Add(Me.dvParams)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdStart)
        Me.Controls.Add(Me.cmdDelPos)
        Me.Controls.Add(Me.cmdNewPos)
        Me.Controls.Add(Me.lblExt)
        Me.Controls.Add(Me.cboProfils)
        Me.Controls.Add(Me.lblEmu)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.lblEx)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtMemo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFile)
        Me.Controls.Add(Me.lblC64)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmC64File"
        Me.Text = "Eigenschaften"
        CType(Me.dvParams, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents lblC64 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMemo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblEx As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblEmu As System.Windows.Forms.Label
    Friend WithEvents cboProfils As System.Windows.Forms.ComboBox
    Friend WithEvents lblExt As System.Windows.Forms.Label
    Friend WithEvents cmdDelPos As System.Windows.Forms.Button
    Friend WithEvents cmdNewPos As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents dvParams As System.Windows.Forms.DataGridView
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents fActiv As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents tParam As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
