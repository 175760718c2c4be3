<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewer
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewer))
        Me.dView = New System.Windows.Forms.DataGridView()
        Me.Adress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.C16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ASCII = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblSize = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.txtBasic = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblAdress = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.optHex = New System.Windows.Forms.RadioButton()
        Me.optSeq = New System.Windows.Forms.RadioButton()
        Me.optBas = New System.Windows.Forms.RadioButton()
        CType(Me.dView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'dView
        '
        Me.dView.AllowUserToAddRows = False
        Me.dView.AllowUserToDeleteRows = False
        Me.dView.AllowUserToResizeColumns = False
        Me.dView.AllowUserToResizeRows = False
        Me.dView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dView.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dView.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Sunken
        Me.dView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dView.ColumnHeadersVisible = False
        Me.dView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Adress, Me.C1, Me.C2, Me.C3, Me.C4, Me.C5, Me.C6, Me.C7, Me.C8, Me.C9, Me.C10, Me.C11, Me.C12, Me.C13, Me.C14, Me.C15, Me.C16, Me.ASCII})
        Me.dView.Location = New System.Drawing.Point(12, 95)
        Me.dView.Margin = New System.Windows.Forms.Padding(2)
        Me.dView.Name = "dView"
        Me.dView.RowHeadersVisible = False
        Me.dView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dView.RowTemplate.Height = 20
        Me.dView.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dView.Size = New System.Drawing.Size(802, 469)
        Me.dView.TabIndex = 0
        Me.dView.VirtualMode = True
        '
        'Adress
        '
        Me.Adress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.Adress.DefaultCellStyle = DataGridViewCellStyle1
        Me.Adress.FillWeight = 90.0!
        Me.Adress.HeaderText = "Adress"
        Me.Adress.Name = "Adress"
        Me.Adress.Width = 70
        '
        'C1
        '
        Me.C1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.C1.HeaderText = ""
        Me.C1.Name = "C1"
        Me.C1.Width = 25
        '
        'C2
        '
        Me.C2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.C2.HeaderText = ""
        Me.C2.Name = "C2"
        Me.C2.Width = 25
        '
        'C3
        '
        Me.C3.HeaderText = ""
        Me.C3.Name = "C3"
        Me.C3.Width = 25
        '
        'C4
        '
        Me.C4.HeaderText = ""
        Me.C4.Name = "C4"
        Me.C4.Width = 25
        '
        'C5
        '
        Me.C5.HeaderText = ""
        Me.C5.Name = "C5"
        Me.C5.Width = 25
        '
        'C6
        '
        Me.C6.HeaderText = ""
        Me.C6.Name = "C6"
        Me.C6.Width = 25
        '
        'C7
        '
        Me.C7.HeaderText = ""
        Me.C7.Name = "C7"
        Me.C7.Width = 25
        '
        'C8
        '
        Me.C8.HeaderText = ""
        Me.C8.Name = "C8"
        Me.C8.Width = 25
        '
        'C9
        '
        Me.C9.HeaderText = ""
        Me.C9.Name = "C9"
        Me.C9.Width = 25
        '
        'C10
        '
        Me.C10.HeaderText = ""
        Me.C10.Name = "C10"
        Me.C10.Width = 25
        '
        'C11
        '
        Me.C11.HeaderText = ""
        Me.C11.Name = "C11"
        Me.C11.Width = 25
        '
        'C12
        '
        Me.C12.HeaderText = ""
        Me.C12.Name = "C12"
        Me.C12.Width = 25
        '
        'C13
        '
        Me.C13.HeaderText = ""
        Me.C13.Name = "C13"
        Me.C13.Width = 25
        '
        'C14
        '
        Me.C14.HeaderText = ""
        Me.C14.Name = "C14"
        Me.C14.Width = 25
        '
        'C15
        '
        Me.C15.HeaderText = ""
        Me.C15.Name = "C15"
        Me.C15.Width = 25
        '
        'C16
        '
        Me.C16.HeaderText = ""
        Me.C16.Name = "C16"
        Me.C16.Width = 25
        '
        'ASCII
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ASCII.DefaultCellStyle = DataGridViewCellStyle2
        Me.ASCII.FillWeight = 90.0!
        Me.ASCII.HeaderText = "Text"
        Me.ASCII.Name = "ASCII"
        Me.ASCII.ReadOnly = True
        Me.ASCII.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ASCII.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ASCII.Width = 130
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(194, 39)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 17)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Größe:"
        '
        'lblSize
        '
        Me.lblSize.AutoSize = True
        Me.lblSize.BackColor = System.Drawing.Color.White
        Me.lblSize.Location = New System.Drawing.Point(285, 37)
        Me.lblSize.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(51, 17)
        Me.lblSize.TabIndex = 2
        Me.lblSize.Text = "Label2"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(194, 15)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 17)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Datei:"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.BackColor = System.Drawing.Color.White
        Me.lblFile.Location = New System.Drawing.Point(285, 11)
        Me.lblFile.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(51, 17)
        Me.lblFile.TabIndex = 4
        Me.lblFile.Text = "Label2"
        '
        'txtBasic
        '
        Me.txtBasic.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBasic.BackColor = System.Drawing.SystemColors.Window
        Me.txtBasic.Location = New System.Drawing.Point(12, 95)
        Me.txtBasic.Margin = New System.Windows.Forms.Padding(2)
        Me.txtBasic.Multiline = True
        Me.txtBasic.Name = "txtBasic"
        Me.txtBasic.ReadOnly = True
        Me.txtBasic.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtBasic.Size = New System.Drawing.Size(802, 468)
        Me.txtBasic.TabIndex = 6
        Me.txtBasic.Visible = False
        Me.txtBasic.WordWrap = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(194, 64)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Startadresse:"
        '
        'lblAdress
        '
        Me.lblAdress.AutoSize = True
        Me.lblAdress.BackColor = System.Drawing.Color.White
        Me.lblAdress.Location = New System.Drawing.Point(285, 64)
        Me.lblAdress.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAdress.Name = "lblAdress"
        Me.lblAdress.Size = New System.Drawing.Size(51, 17)
        Me.lblAdress.TabIndex = 8
        Me.lblAdress.Text = "Label2"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.optHex)
        Me.GroupBox4.Controls.Add(Me.optSeq)
        Me.GroupBox4.Controls.Add(Me.optBas)
        Me.GroupBox4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox4.Location = New System.Drawing.Point(14, 0)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox4.Size = New System.Drawing.Size(142, 90)
        Me.GroupBox4.TabIndex = 18
        Me.GroupBox4.TabStop = False
        '
        'optHex
        '
        Me.optHex.Location = New System.Drawing.Point(8, 10)
        Me.optHex.Margin = New System.Windows.Forms.Padding(2)
        Me.optHex.Name = "optHex"
        Me.optHex.Size = New System.Drawing.Size(108, 30)
        Me.optHex.TabIndex = 3
        Me.optHex.TabStop = True
        Me.optHex.Text = "Hex"
        Me.optHex.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.optHex.UseVisualStyleBackColor = True
        '
        'optSeq
        '
        Me.optSeq.Location = New System.Drawing.Point(8, 58)
        Me.optSeq.Margin = New System.Windows.Forms.Padding(2)
        Me.optSeq.Name = "optSeq"
        Me.optSeq.Size = New System.Drawing.Size(132, 30)
        Me.optSeq.TabIndex = 2
        Me.optSeq.TabStop = True
        Me.optSeq.Text = "Seq"
        Me.optSeq.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.optSeq.UseVisualStyleBackColor = True
        Me.optSeq.Visible = False
        '
        'optBas
        '
        Me.optBas.Location = New System.Drawing.Point(8, 34)
        Me.optBas.Margin = New System.Windows.Forms.Padding(2)
        Me.optBas.Name = "optBas"
        Me.optBas.Size = New System.Drawing.Size(132, 30)
        Me.optBas.TabIndex = 1
        Me.optBas.TabStop = True
        Me.optBas.Text = "Basic"
        Me.optBas.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.optBas.UseVisualStyleBackColor = True
        '
        'frmViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(826, 578)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.lblAdress)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtBasic)
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dView)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(758, 596)
        Me.Name = "frmViewer"
        Me.Text = "frmViewer"
        CType(Me.dView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dView As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents txtBasic As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblAdress As System.Windows.Forms.Label
    Friend WithEvents Adress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C9 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents C16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ASCII As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents optHex As System.Windows.Forms.RadioButton
    Friend WithEvents optSeq As System.Windows.Forms.RadioButton
    Friend WithEvents optBas As System.Windows.Forms.RadioButton
End Class
