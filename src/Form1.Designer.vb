<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.txt1 = New System.Windows.Forms.TextBox()
        Me.cmbCom = New System.Windows.Forms.ComboBox()
        Me.btRead = New System.Windows.Forms.Button()
        Me.btWrite = New System.Windows.Forms.Button()
        Me.pbar = New System.Windows.Forms.ProgressBar()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WriteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WriteALLDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabCH = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.bt00 = New System.Windows.Forms.Button()
        Me.txt2 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.freq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.mname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.shift = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.mode = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.offsetStep = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.fStep = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.MenuStrip1.SuspendLayout()
        Me.TabCH.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txt1
        '
        Me.txt1.Location = New System.Drawing.Point(16, 23)
        Me.txt1.Name = "txt1"
        Me.txt1.Size = New System.Drawing.Size(46, 19)
        Me.txt1.TabIndex = 1
        Me.txt1.Text = "0"
        Me.txt1.Visible = False
        '
        'cmbCom
        '
        Me.cmbCom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCom.FormattingEnabled = True
        Me.cmbCom.Location = New System.Drawing.Point(1107, 153)
        Me.cmbCom.Name = "cmbCom"
        Me.cmbCom.Size = New System.Drawing.Size(75, 20)
        Me.cmbCom.Sorted = True
        Me.cmbCom.TabIndex = 3
        '
        'btRead
        '
        Me.btRead.Location = New System.Drawing.Point(1107, 179)
        Me.btRead.Name = "btRead"
        Me.btRead.Size = New System.Drawing.Size(75, 52)
        Me.btRead.TabIndex = 4
        Me.btRead.Text = "無線機から設定を読み出す"
        Me.btRead.UseVisualStyleBackColor = True
        '
        'btWrite
        '
        Me.btWrite.Location = New System.Drawing.Point(1103, 500)
        Me.btWrite.Name = "btWrite"
        Me.btWrite.Size = New System.Drawing.Size(75, 23)
        Me.btWrite.TabIndex = 5
        Me.btWrite.Text = "Write ALL"
        Me.btWrite.UseVisualStyleBackColor = True
        Me.btWrite.Visible = False
        '
        'pbar
        '
        Me.pbar.Location = New System.Drawing.Point(640, 41)
        Me.pbar.Name = "pbar"
        Me.pbar.Size = New System.Drawing.Size(357, 23)
        Me.pbar.Step = 1
        Me.pbar.TabIndex = 12
        Me.pbar.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.WriteToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1564, 24)
        Me.MenuStrip1.TabIndex = 54
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(53, 20)
        Me.FileToolStripMenuItem.Text = "ファイル"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.OpenToolStripMenuItem.Text = "開く..."
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.SaveToolStripMenuItem.Text = "保存..."
        '
        'WriteToolStripMenuItem
        '
        Me.WriteToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WriteALLDataToolStripMenuItem})
        Me.WriteToolStripMenuItem.Name = "WriteToolStripMenuItem"
        Me.WriteToolStripMenuItem.Size = New System.Drawing.Size(98, 20)
        Me.WriteToolStripMenuItem.Text = "無線機との通信"
        '
        'WriteALLDataToolStripMenuItem
        '
        Me.WriteALLDataToolStripMenuItem.Name = "WriteALLDataToolStripMenuItem"
        Me.WriteALLDataToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.WriteALLDataToolStripMenuItem.Text = "無線機に設定を書き込む"
        '
        'TabCH
        '
        Me.TabCH.Controls.Add(Me.Label1)
        Me.TabCH.Controls.Add(Me.dgv)
        Me.TabCH.Location = New System.Drawing.Point(4, 22)
        Me.TabCH.Name = "TabCH"
        Me.TabCH.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCH.Size = New System.Drawing.Size(1077, 692)
        Me.TabCH.TabIndex = 0
        Me.TabCH.Text = "メモリーチャンネル"
        Me.TabCH.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabCH)
        Me.TabControl1.ItemSize = New System.Drawing.Size(58, 18)
        Me.TabControl1.Location = New System.Drawing.Point(12, 45)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1085, 718)
        Me.TabControl1.TabIndex = 11
        '
        'bt00
        '
        Me.bt00.Location = New System.Drawing.Point(111, 20)
        Me.bt00.Name = "bt00"
        Me.bt00.Size = New System.Drawing.Size(47, 24)
        Me.bt00.TabIndex = 56
        Me.bt00.Text = "debug"
        Me.bt00.UseVisualStyleBackColor = True
        Me.bt00.Visible = False
        '
        'txt2
        '
        Me.txt2.Location = New System.Drawing.Point(70, 23)
        Me.txt2.Name = "txt2"
        Me.txt2.Size = New System.Drawing.Size(35, 19)
        Me.txt2.TabIndex = 57
        Me.txt2.Text = "0"
        Me.txt2.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(80, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(589, 12)
        Me.Label1.TabIndex = 58
        Me.Label1.Text = "入力例       439.123456              bralera                          -5.000000            N34.690313          E135.499216"
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.freq, Me.mname, Me.shift, Me.lat, Me.lon, Me.mode, Me.offsetStep, Me.fStep})
        Me.dgv.Location = New System.Drawing.Point(32, 65)
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersWidth = 100
        Me.dgv.RowTemplate.Height = 21
        Me.dgv.Size = New System.Drawing.Size(905, 451)
        Me.dgv.TabIndex = 0
        '
        'freq
        '
        Me.freq.HeaderText = "周波数"
        Me.freq.MaxInputLength = 10
        Me.freq.Name = "freq"
        '
        'mname
        '
        Me.mname.HeaderText = "名前"
        Me.mname.MaxInputLength = 30
        Me.mname.Name = "mname"
        Me.mname.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.mname.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.mname.Width = 150
        '
        'shift
        '
        Me.shift.HeaderText = "シフト周波数"
        Me.shift.MaxInputLength = 10
        Me.shift.Name = "shift"
        Me.shift.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.shift.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'lat
        '
        Me.lat.HeaderText = "緯度"
        Me.lat.MaxInputLength = 10
        Me.lat.Name = "lat"
        Me.lat.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.lat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'lon
        '
        Me.lon.HeaderText = "経度"
        Me.lon.MaxInputLength = 11
        Me.lon.Name = "lon"
        Me.lon.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.lon.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'mode
        '
        Me.mode.HeaderText = "モード"
        Me.mode.Name = "mode"
        Me.mode.Width = 80
        '
        'offsetStep
        '
        Me.offsetStep.HeaderText = "オフステ"
        Me.offsetStep.Name = "offsetStep"
        Me.offsetStep.Width = 70
        '
        'fStep
        '
        Me.fStep.HeaderText = "ステップ"
        Me.fStep.Name = "fStep"
        Me.fStep.Width = 80
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1564, 775)
        Me.Controls.Add(Me.txt2)
        Me.Controls.Add(Me.bt00)
        Me.Controls.Add(Me.btWrite)
        Me.Controls.Add(Me.pbar)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btRead)
        Me.Controls.Add(Me.cmbCom)
        Me.Controls.Add(Me.txt1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "DJ-DPS70"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabCH.ResumeLayout(False)
        Me.TabCH.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txt1 As System.Windows.Forms.TextBox
    Friend WithEvents cmbCom As System.Windows.Forms.ComboBox
    Friend WithEvents btRead As System.Windows.Forms.Button
    Friend WithEvents btWrite As System.Windows.Forms.Button
    Friend WithEvents pbar As System.Windows.Forms.ProgressBar
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WriteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WriteALLDataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabCH As System.Windows.Forms.TabPage
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents bt00 As System.Windows.Forms.Button
    Friend WithEvents txt2 As System.Windows.Forms.TextBox
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents freq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents mname As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents shift As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lat As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lon As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents mode As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents offsetStep As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents fStep As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label


End Class
