<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFilter))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboFilter = New System.Windows.Forms.ComboBox()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdApply = New System.Windows.Forms.Button()
        Me.dvFilter = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tJoin = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tField = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.iCompare = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.tValue = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cmdNewPos = New System.Windows.Forms.Button()
        Me.cmdDelPos = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dvFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 11)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Filter:"
        '
        'cboFilter
        '
        Me.cboFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFilter.FormattingEnabled = True
        Me.cboFilter.Location = New System.Drawing.Point(16, 33)
        Me.cboFilter.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cboFilter.Name = "cboFilter"
        Me.cboFilter.Size = New System.Drawing.Size(235, 24)
        Me.cboFilter.TabIndex = 2
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Enabled = False
        Me.cmdEdit.Image = CType(resources.GetObject("cmdEdit.Image"), System.Drawing.Image)
        Me.cmdEdit.Location = New System.Drawing.Point(299, 33)
        Me.cmdEdit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(31, 28)
        Me.cmdEdit.TabIndex = 14
        Me.cmdEdit.Tag = "1"
        Me.cmdEdit.UseVisualStyleBackColor = True
        '
        'cmdNew
        '
        Me.cmdNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNew.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.cmdNew.Location = New System.Drawing.Point(260, 33)
        Me.cmdNew.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(31, 28)
        Me.cmdNew.TabIndex = 13
        Me.cmdNew.Tag = "0"
        Me.cmdNew.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDel.Enabled = False
        Me.cmdDel.Image = CType(resources.GetObject("cmdDel.Image"), System.Drawing.Image)
        Me.cmdDel.Location = New System.Drawing.Point(337, 33)
        Me.cmdDel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(31, 30)
        Me.cmdDel.TabIndex = 16
        Me.cmdDel.Tag = "4"
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(65, 290)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(105, 31)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(175, 290)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(105, 31)
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdApply
        '
        Me.cmdApply.Enabled = False
        Me.cmdApply.Location = New System.Drawing.Point(284, 290)
        Me.cmdApply.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(105, 31)
        Me.cmdApply.TabIndex = 21
        Me.cmdApply.Text = "Übernehmen"
        Me.cmdApply.UseVisualStyleBackColor = True
        '
        'dvFilter
        '
        Me.dvFilter.AllowUserToAddRows = False
        Me.dvFilter.AllowUserToDeleteRows = False
        Me.dvFilter.AllowUserToResizeColumns = False
        Me.dvFilter.AllowUserToResizeRows = False
        Me.dvFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dvFilter.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dvFilter.BackgroundColor = System.Drawing.Color.White
        Me.dvFilter.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dvFilter.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dvFilter.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dvFilter.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.tJoin, Me.tField, Me.iCompare, Me.tValue})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dvFilter.DefaultCellStyle = DataGridViewCellStyle1
        Me.dvFilter.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dvFilter.Location = New System.Drawing.Point(16, 87)
        Me.dvFilter.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dvFilter.Name = "dvFilter"
        Me.dvFilter.RowHeadersVisible = False
        Me.dvFilter.RowTemplate.Height = 20
        Me.dvFilter.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dvFilter.Size = New System.Drawing.Size(416, 193)
        Me.dvFilter.TabIndex = 23
        '
        'ID
        '
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        Me.ID.Width = 43
        '
        'tJoin
        '
        Me.tJoin.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.tJoin.DropDownWidth = 50
        Me.tJoin.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.tJoin.HeaderText = "Verknüpfung"
        Me.tJoin.MinimumWidth = 60
        Me.tJoin.Name = "tJoin"
        Me.tJoin.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tJoin.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.tJoin.Width = 60
        '
        'tField
        '
        Me.tField.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.tField.DropDownWidth = 50
        Me.tField.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.tField.HeaderText = "Feld"
        Me.tField.MinimumWidth = 60
        Me.tField.Name = "tField"
        Me.tField.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tField.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.tField.Width = 64
        '
        'iCompare
        '
        Me.iCompare.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader
        Me.iCompare.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox
        Me.iCompare.DropDownWidth = 100
        Me.iCompare.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.iCompare.HeaderText = "Bedingung"
        Me.iCompare.MaxDropDownItems = 12
        Me.iCompare.MinimumWidth = 60
        Me.iCompare.Name = "iCompare"
        Me.iCompare.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.iCompare.Width = 60
        '
        'tValue
        '
        Me.tValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.tValue.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.tValue.HeaderText = "Wert"
        Me.tValue.MinimumWidth = 60
        Me.tValue.Name = "tValue"
        Me.tValue.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.tValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'cmdNewPos
        '
        Me.cmdNewPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewPos.Enabled = False
        Me.cmdNewPos.Image = CType(resources.GetObject("cmdNewPos.Image"), System.Drawing.Image)
        Me.cmdNewPos.Location = New System.Drawing.Point(440, 87)
        Me.cmdNewPos.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdNewPos.Name = "cmdNewPos"
        Me.cmdNewPos.Size = New System.Drawing.Size(31, 28)
        Me.cmdNewPos.TabIndex = 24
        Me.cmdNewPos.Tag = "0"
        Me.cmdNewPos.UseVisualStyleBackColor = True
        '
        'cmdDelPos
        '
        Me.cmdDelPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelPos.Enabled = False
        Me.cmdDelPos.Image = CType(resources.GetObject("cmdDelPos.Image"), System.Drawing.Image)
        Me.cmdDelPos.Location = New System.Drawing.Point(440, 123)
        Me.cmdDelPos.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmdDelPos.Name = "cmdDelPos"
        Me.cmdDelPos.Size = New System.Drawing.Size(31, 30)
        Me.cmdDelPos.TabIndex = 25
        Me.cmdDelPos.Tag = "4"
        Me.cmdDelPos.UseVisualStyleBackColor = True
        '
        'frmFilter
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(475, 336)
        Me.Controls.Add(Me.cmdDelPos)
        Me.Controls.Add(Me.cmdNewPos)
        Me.Controls.Add(Me.dvFilter)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdNew)
        Me.Controls.Add(Me.cboFilter)
        Me.Controls.Add(Me.Label1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFilter"
        Me.ShowInTaskbar = False
        Me.Text = "Filter"
        CType(Me.dvFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboFilter As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents dvFilter As System.Windows.Forms.DataGridView
    Friend WithEvents cmdNewPos As System.Windows.Forms.Button
    Friend WithEvents cmdDelPos As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tJoin As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents tField As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents iCompare As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents tValue As System.Windows.Forms.DataGridViewComboBoxColumn
End Class
