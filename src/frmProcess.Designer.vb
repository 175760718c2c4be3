<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProcess
  Inherits System.Windows.Forms.Form

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
      RemoveHandler ImportProcess.ImportMessage, AddressOf ImportMessages
    End Try
  End Sub

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Required method for Designer support - do not modify
  ''' the contents of this method with the code editor.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProcess))
    Me.cmdCancel = New System.Windows.Forms.Button()
    Me.lblPath = New System.Windows.Forms.Label()
    Me.lblWork = New System.Windows.Forms.Label()
    Me.dvResult = New System.Windows.Forms.DataGridView()
    Me.img = New System.Windows.Forms.DataGridViewImageColumn()
    Me.msg = New System.Windows.Forms.DataGridViewTextBoxColumn()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.cmdRecoverPath = New System.Windows.Forms.Button()
    Me.btnError = New System.Windows.Forms.Button()
    Me.cmdDelete = New System.Windows.Forms.Button()
    Me.grpSearch = New System.Windows.Forms.GroupBox()
    Me.cmdStartSearch = New System.Windows.Forms.Button()
    Me.lblC64File = New System.Windows.Forms.Label()
    Me.txtSearch = New System.Windows.Forms.TextBox()
    Me.progZip = New myCustomProgressBar()
    Me.ProgBar = New myCustomProgressBar()
    CType(Me.dvResult, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.grpSearch.SuspendLayout()
    Me.SuspendLayout()
    '
    'cmdCancel
    '
    Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdCancel.Location = New System.Drawing.Point(532, 335)
    Me.cmdCancel.Name = "cmdCancel"
    Me.cmdCancel.Size = New System.Drawing.Size(141, 25)
    Me.cmdCancel.TabIndex = 3
    Me.cmdCancel.Text = "Abbrechen"
    Me.cmdCancel.UseVisualStyleBackColor = True
    '
    'lblPath
    '
    Me.lblPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblPath.Location = New System.Drawing.Point(6, 28)
    Me.lblPath.Name = "lblPath"
    Me.lblPath.Size = New System.Drawing.Size(669, 18)
    Me.lblPath.TabIndex = 4
    Me.lblPath.Text = "..."
    '
    'lblWork
    '
    Me.lblWork.AutoSize = True
    Me.lblWork.Location = New System.Drawing.Point(4, 6)
    Me.lblWork.Name = "lblWork"
    Me.lblWork.Size = New System.Drawing.Size(39, 13)
    Me.lblWork.TabIndex = 5
    Me.lblWork.Text = "Dauer:"
    '
    'dvResult
    '
    Me.dvResult.AllowUserToAddRows = False
    Me.dvResult.AllowUserToDeleteRows = False
    Me.dvResult.AllowUserToResizeColumns = False
    Me.dvResult.AllowUserToResizeRows = False
    Me.dvResult.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.dvResult.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
    Me.dvResult.BackgroundColor = System.Drawing.Color.White
    Me.dvResult.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
    Me.dvResult.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
    Me.dvResult.ColumnHeadersVisible = False
    Me.dvResult.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.img, Me.msg})
    DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
    DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
    DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
    DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
    Me.dvResult.DefaultCellStyle = DataGridViewCellStyle1
    Me.dvResult.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
    Me.dvResult.Location = New System.Drawing.Point(6, 50)
    Me.dvResult.Name = "dvResult"
    Me.dvResult.RowHeadersVisible = False
    Me.dvResult.RowTemplate.Height = 20
    Me.dvResult.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
    Me.dvResult.ShowEditingIcon = False
    Me.dvResult.Size = New System.Drawing.Size(670, 279)
    Me.dvResult.TabIndex = 6
    '
    'img
    '
    Me.img.HeaderText = "img"
    Me.img.Name = "img"
    Me.img.Width = 5
    '
    'msg
    '
    Me.msg.HeaderText = "text"
    Me.msg.Name = "msg"
    Me.msg.Width = 5
    '
    'Timer1
    '
    Me.Timer1.Interval = 1000
    '
    'cmdRecoverPath
    '
    Me.cmdRecoverPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.cmdRecoverPath.Image = CType(resources.GetObject("cmdRecoverPath.Image"), System.Drawing.Image)
    Me.cmdRecoverPath.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdRecoverPath.Location = New System.Drawing.Point(140, 335)
    Me.cmdRecoverPath.Name = "cmdRecoverPath"
    Me.cmdRecoverPath.Size = New System.Drawing.Size(190, 25)
    Me.cmdRecoverPath.TabIndex = 10
    Me.cmdRecoverPath.Text = "Dateipfad wiederherstellen"
    Me.cmdRecoverPath.UseVisualStyleBackColor = True
    Me.cmdRecoverPath.Visible = False
    '
    'btnError
    '
    Me.btnError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnError.Enabled = False
    Me.btnError.Image = CType(resources.GetObject("btnError.Image"), System.Drawing.Image)
    Me.btnError.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.btnError.Location = New System.Drawing.Point(385, 335)
    Me.btnError.Name = "btnError"
    Me.btnError.Size = New System.Drawing.Size(141, 25)
    Me.btnError.TabIndex = 9
    Me.btnError.Text = "Fehler"
    Me.btnError.UseVisualStyleBackColor = True
    Me.btnError.Visible = False
    '
    'cmdDelete
    '
    Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.cmdDelete.Image = CType(resources.GetObject("cmdDelete.Image"), System.Drawing.Image)
    Me.cmdDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.cmdDelete.Location = New System.Drawing.Point(6, 335)
    Me.cmdDelete.Name = "cmdDelete"
    Me.cmdDelete.Size = New System.Drawing.Size(128, 25)
    Me.cmdDelete.TabIndex = 8
    Me.cmdDelete.Text = "Löschen"
    Me.cmdDelete.UseVisualStyleBackColor = True
    Me.cmdDelete.Visible = False
    '
    'grpSearch
    '
    Me.grpSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.grpSearch.Controls.Add(Me.cmdStartSearch)
    Me.grpSearch.Controls.Add(Me.lblC64File)
    Me.grpSearch.Controls.Add(Me.txtSearch)
    Me.grpSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.grpSearch.Location = New System.Drawing.Point(241, 328)
    Me.grpSearch.Name = "grpSearch"
    Me.grpSearch.Size = New System.Drawing.Size(285, 34)
    Me.grpSearch.TabIndex = 15
    Me.grpSearch.TabStop = False
    Me.grpSearch.Visible = False
    '
    'cmdStartSearch
    '
    Me.cmdStartSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cmdStartSearch.BackColor = System.Drawing.SystemColors.Control
    Me.cmdStartSearch.ImageAlign = System.Drawing.ContentAlignment.TopLeft
    Me.cmdStartSearch.Location = New System.Drawing.Point(188, 7)
    Me.cmdStartSearch.Name = "cmdStartSearch"
    Me.cmdStartSearch.Size = New System.Drawing.Size(95, 25)
    Me.cmdStartSearch.TabIndex = 18
    Me.cmdStartSearch.Text = "Suchen"
    Me.cmdStartSearch.UseVisualStyleBackColor = True
    '
    'lblC64File
    '
    Me.lblC64File.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblC64File.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.lblC64File.Location = New System.Drawing.Point(6, 11)
    Me.lblC64File.Name = "lblC64File"
    Me.lblC64File.Size = New System.Drawing.Size(86, 18)
    Me.lblC64File.TabIndex = 16
    Me.lblC64File.Text = "C64-Datei:"
    Me.lblC64File.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'txtSearch
    '
    Me.txtSearch.BackColor = System.Drawing.Color.White
    Me.txtSearch.Location = New System.Drawing.Point(98, 10)
    Me.txtSearch.MaxLength = 15
    Me.txtSearch.Name = "txtSearch"
    Me.txtSearch.Size = New System.Drawing.Size(84, 20)
    Me.txtSearch.TabIndex = 17
    '
    'progZip
    '
    Me.progZip.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.progZip.Location = New System.Drawing.Point(534, 28)
    Me.progZip.Name = "progZip"
    Me.progZip.Size = New System.Drawing.Size(141, 18)
    Me.progZip.TabIndex = 13
    Me.progZip.Text = Nothing
    Me.progZip.Visible = False
    '
    'ProgBar
    '
    Me.ProgBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ProgBar.Location = New System.Drawing.Point(152, 4)
    Me.ProgBar.Name = "ProgBar"
    Me.ProgBar.Size = New System.Drawing.Size(523, 19)
    Me.ProgBar.TabIndex = 11
    Me.ProgBar.Text = Nothing
    Me.ProgBar.Visible = False
    '
    'frmProcess
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ClientSize = New System.Drawing.Size(681, 364)
    Me.Controls.Add(Me.dvResult)
    Me.Controls.Add(Me.grpSearch)
    Me.Controls.Add(Me.progZip)
    Me.Controls.Add(Me.ProgBar)
    Me.Controls.Add(Me.cmdRecoverPath)
    Me.Controls.Add(Me.btnError)
    Me.Controls.Add(Me.cmdDelete)
    Me.Controls.Add(Me.lblWork)
    Me.Controls.Add(Me.lblPath)
    Me.Controls.Add(Me.cmdCancel)
    Me.DoubleBuffered = True
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(697, 373)
    Me.Name = "frmProcess"
    Me.Text = "Import"
    CType(Me.dvResult, System.ComponentModel.ISupportInitialize).EndInit()
    Me.grpSearch.ResumeLayout(False)
    Me.grpSearch.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents cmdCancel As System.Windows.Forms.Button
  Friend WithEvents lblPath As System.Windows.Forms.Label
  Friend WithEvents lblWork As System.Windows.Forms.Label
  Friend WithEvents dvResult As System.Windows.Forms.DataGridView
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents cmdDelete As System.Windows.Forms.Button
  Friend WithEvents btnError As System.Windows.Forms.Button
  Friend WithEvents cmdRecoverPath As System.Windows.Forms.Button
  Friend WithEvents ProgBar As myCustomProgressBar
  Friend WithEvents img As System.Windows.Forms.DataGridViewImageColumn
  Friend WithEvents msg As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents progZip As myCustomProgressBar
  Friend WithEvents grpSearch As System.Windows.Forms.GroupBox
  Friend WithEvents lblC64File As System.Windows.Forms.Label
  Friend WithEvents txtSearch As System.Windows.Forms.TextBox
  Friend WithEvents cmdStartSearch As System.Windows.Forms.Button

End Class
