<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AV950Setting
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AV950Setting))
        Me.status_txt = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.read_timer = New System.Windows.Forms.Timer(Me.components)
        Me.saverw_btn = New System.Windows.Forms.Button()
        Me.savero_btn = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.lbl_total = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.dgvRx = New System.Windows.Forms.DataGridView()
        Me.colRxName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxCastMode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxVW = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxUSBoIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxSoIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRxMAC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvTx = New System.Windows.Forms.DataGridView()
        Me.colTxName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxCastMode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxVW = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxUSBoIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxSoIP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxVersion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTxMAC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTransmitter = New System.Windows.Forms.Label()
        Me.lblReceiver = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.mnuCell = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuItemTitle = New System.Windows.Forms.ToolStripLabel()
        Me.mnuItemPreivew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuItemDetail = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPreview = New System.Windows.Forms.Button()
        CType(Me.dgvRx, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvTx, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuCell.SuspendLayout()
        Me.SuspendLayout()
        '
        'status_txt
        '
        Me.status_txt.Cursor = System.Windows.Forms.Cursors.Default
        Me.status_txt.Location = New System.Drawing.Point(58, 15)
        Me.status_txt.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.status_txt.Name = "status_txt"
        Me.status_txt.ReadOnly = True
        Me.status_txt.Size = New System.Drawing.Size(125, 21)
        Me.status_txt.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 15)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Status"
        '
        'read_timer
        '
        Me.read_timer.Enabled = True
        Me.read_timer.Interval = 1000
        '
        'saverw_btn
        '
        Me.saverw_btn.Enabled = False
        Me.saverw_btn.Location = New System.Drawing.Point(203, 14)
        Me.saverw_btn.Name = "saverw_btn"
        Me.saverw_btn.Size = New System.Drawing.Size(80, 23)
        Me.saverw_btn.TabIndex = 32
        Me.saverw_btn.Text = "Save"
        Me.saverw_btn.UseVisualStyleBackColor = True
        Me.saverw_btn.Visible = False
        '
        'savero_btn
        '
        Me.savero_btn.Enabled = False
        Me.savero_btn.Location = New System.Drawing.Point(601, 16)
        Me.savero_btn.Name = "savero_btn"
        Me.savero_btn.Size = New System.Drawing.Size(80, 23)
        Me.savero_btn.TabIndex = 33
        Me.savero_btn.Text = "Save(RO)"
        Me.savero_btn.UseVisualStyleBackColor = True
        Me.savero_btn.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(710, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(191, 69)
        Me.TextBox1.TabIndex = 34
        Me.TextBox1.Visible = False
        '
        'lbl_total
        '
        Me.lbl_total.AutoSize = True
        Me.lbl_total.Location = New System.Drawing.Point(298, 18)
        Me.lbl_total.Name = "lbl_total"
        Me.lbl_total.Size = New System.Drawing.Size(0, 15)
        Me.lbl_total.TabIndex = 35
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(419, 15)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(176, 23)
        Me.Button1.TabIndex = 36
        Me.Button1.Text = "Set IP and Mode(static)"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'dgvRx
        '
        Me.dgvRx.AllowUserToAddRows = False
        Me.dgvRx.AllowUserToDeleteRows = False
        Me.dgvRx.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRx.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colRxName, Me.colRxIP, Me.colRxCastMode, Me.colRxVW, Me.colRxUSBoIP, Me.colRxSoIP, Me.colRxVersion, Me.colRxMAC})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvRx.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvRx.Location = New System.Drawing.Point(760, 150)
        Me.dgvRx.MultiSelect = False
        Me.dgvRx.Name = "dgvRx"
        Me.dgvRx.ReadOnly = True
        Me.dgvRx.RowHeadersVisible = False
        Me.dgvRx.RowTemplate.Height = 24
        Me.dgvRx.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRx.Size = New System.Drawing.Size(723, 273)
        Me.dgvRx.TabIndex = 39
        '
        'colRxName
        '
        Me.colRxName.HeaderText = "Name"
        Me.colRxName.Name = "colRxName"
        Me.colRxName.ReadOnly = True
        Me.colRxName.Width = 120
        '
        'colRxIP
        '
        Me.colRxIP.HeaderText = "IP"
        Me.colRxIP.Name = "colRxIP"
        Me.colRxIP.ReadOnly = True
        Me.colRxIP.Width = 105
        '
        'colRxCastMode
        '
        Me.colRxCastMode.HeaderText = "Casting Mode"
        Me.colRxCastMode.Name = "colRxCastMode"
        Me.colRxCastMode.ReadOnly = True
        Me.colRxCastMode.Width = 95
        '
        'colRxVW
        '
        Me.colRxVW.HeaderText = "VW"
        Me.colRxVW.Name = "colRxVW"
        Me.colRxVW.ReadOnly = True
        Me.colRxVW.Width = 50
        '
        'colRxUSBoIP
        '
        Me.colRxUSBoIP.HeaderText = "USB oIP"
        Me.colRxUSBoIP.Name = "colRxUSBoIP"
        Me.colRxUSBoIP.ReadOnly = True
        Me.colRxUSBoIP.Width = 50
        '
        'colRxSoIP
        '
        Me.colRxSoIP.HeaderText = "SoIP"
        Me.colRxSoIP.Name = "colRxSoIP"
        Me.colRxSoIP.ReadOnly = True
        Me.colRxSoIP.Width = 110
        '
        'colRxVersion
        '
        Me.colRxVersion.HeaderText = "Ver"
        Me.colRxVersion.Name = "colRxVersion"
        Me.colRxVersion.ReadOnly = True
        Me.colRxVersion.Width = 60
        '
        'colRxMAC
        '
        Me.colRxMAC.HeaderText = "MAC"
        Me.colRxMAC.Name = "colRxMAC"
        Me.colRxMAC.ReadOnly = True
        '
        'dgvTx
        '
        Me.dgvTx.AllowUserToAddRows = False
        Me.dgvTx.AllowUserToDeleteRows = False
        Me.dgvTx.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTx.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTxName, Me.colTxIP, Me.colTxCastMode, Me.colTxVW, Me.colTxUSBoIP, Me.colTxSoIP, Me.colTxVersion, Me.colTxMAC})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvTx.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvTx.Location = New System.Drawing.Point(15, 150)
        Me.dgvTx.MultiSelect = False
        Me.dgvTx.Name = "dgvTx"
        Me.dgvTx.ReadOnly = True
        Me.dgvTx.RowHeadersVisible = False
        Me.dgvTx.RowTemplate.Height = 24
        Me.dgvTx.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvTx.Size = New System.Drawing.Size(723, 273)
        Me.dgvTx.TabIndex = 38
        '
        'colTxName
        '
        Me.colTxName.HeaderText = "Name"
        Me.colTxName.Name = "colTxName"
        Me.colTxName.ReadOnly = True
        Me.colTxName.Width = 120
        '
        'colTxIP
        '
        Me.colTxIP.HeaderText = "IP"
        Me.colTxIP.Name = "colTxIP"
        Me.colTxIP.ReadOnly = True
        Me.colTxIP.Width = 105
        '
        'colTxCastMode
        '
        Me.colTxCastMode.HeaderText = "Casting Mode"
        Me.colTxCastMode.Name = "colTxCastMode"
        Me.colTxCastMode.ReadOnly = True
        Me.colTxCastMode.Width = 95
        '
        'colTxVW
        '
        Me.colTxVW.HeaderText = "VW"
        Me.colTxVW.Name = "colTxVW"
        Me.colTxVW.ReadOnly = True
        Me.colTxVW.Width = 50
        '
        'colTxUSBoIP
        '
        Me.colTxUSBoIP.HeaderText = "USB oIP"
        Me.colTxUSBoIP.Name = "colTxUSBoIP"
        Me.colTxUSBoIP.ReadOnly = True
        Me.colTxUSBoIP.Width = 50
        '
        'colTxSoIP
        '
        Me.colTxSoIP.HeaderText = "SoIP"
        Me.colTxSoIP.Name = "colTxSoIP"
        Me.colTxSoIP.ReadOnly = True
        Me.colTxSoIP.Width = 110
        '
        'colTxVersion
        '
        Me.colTxVersion.HeaderText = "Ver"
        Me.colTxVersion.Name = "colTxVersion"
        Me.colTxVersion.ReadOnly = True
        Me.colTxVersion.Width = 60
        '
        'colTxMAC
        '
        Me.colTxMAC.HeaderText = "MAC"
        Me.colTxMAC.Name = "colTxMAC"
        Me.colTxMAC.ReadOnly = True
        '
        'lblTransmitter
        '
        Me.lblTransmitter.AutoSize = True
        Me.lblTransmitter.Location = New System.Drawing.Point(17, 132)
        Me.lblTransmitter.Name = "lblTransmitter"
        Me.lblTransmitter.Size = New System.Drawing.Size(82, 15)
        Me.lblTransmitter.TabIndex = 40
        Me.lblTransmitter.Text = "Transmitter: 0"
        '
        'lblReceiver
        '
        Me.lblReceiver.AutoSize = True
        Me.lblReceiver.Location = New System.Drawing.Point(757, 132)
        Me.lblReceiver.Name = "lblReceiver"
        Me.lblReceiver.Size = New System.Drawing.Size(68, 15)
        Me.lblReceiver.TabIndex = 41
        Me.lblReceiver.Text = "Receiver: 0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(943, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 15)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Label2"
        Me.Label2.Visible = False
        '
        'mnuCell
        '
        Me.mnuCell.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuCell.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuItemTitle, Me.mnuItemPreivew, Me.mnuItemDetail})
        Me.mnuCell.Name = "mnuCell"
        Me.mnuCell.Size = New System.Drawing.Size(177, 66)
        '
        'mnuItemTitle
        '
        Me.mnuItemTitle.ForeColor = System.Drawing.SystemColors.Highlight
        Me.mnuItemTitle.Name = "mnuItemTitle"
        Me.mnuItemTitle.Size = New System.Drawing.Size(116, 15)
        Me.mnuItemTitle.Text = "Tx 192.168.168.168"
        '
        'mnuItemPreivew
        '
        Me.mnuItemPreivew.Name = "mnuItemPreivew"
        Me.mnuItemPreivew.Size = New System.Drawing.Size(176, 22)
        Me.mnuItemPreivew.Text = "Preview"
        '
        'mnuItemDetail
        '
        Me.mnuItemDetail.Name = "mnuItemDetail"
        Me.mnuItemDetail.Size = New System.Drawing.Size(176, 22)
        Me.mnuItemDetail.Text = "Detail"
        '
        'btnPreview
        '
        Me.btnPreview.Location = New System.Drawing.Point(153, 124)
        Me.btnPreview.Name = "btnPreview"
        Me.btnPreview.Size = New System.Drawing.Size(80, 23)
        Me.btnPreview.TabIndex = 43
        Me.btnPreview.Text = "Preview"
        Me.btnPreview.UseVisualStyleBackColor = True
        '
        'AV950Setting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1354, 607)
        Me.Controls.Add(Me.btnPreview)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblReceiver)
        Me.Controls.Add(Me.lblTransmitter)
        Me.Controls.Add(Me.dgvRx)
        Me.Controls.Add(Me.dgvTx)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lbl_total)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.savero_btn)
        Me.Controls.Add(Me.saverw_btn)
        Me.Controls.Add(Me.status_txt)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "AV950Setting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "KVM over IP Setting Ver 5.7 (20200915)"
        CType(Me.dgvRx, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvTx, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuCell.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents status_txt As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents read_timer As System.Windows.Forms.Timer
    Friend WithEvents saverw_btn As System.Windows.Forms.Button
    Friend WithEvents savero_btn As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lbl_total As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents dgvRx As System.Windows.Forms.DataGridView
    Friend WithEvents dgvTx As System.Windows.Forms.DataGridView
    Friend WithEvents lblTransmitter As System.Windows.Forms.Label
    Friend WithEvents lblReceiver As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents colRxName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxCastMode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxVW As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxUSBoIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxSoIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRxMAC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxCastMode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxVW As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxUSBoIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxSoIP As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxVersion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTxMAC As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents mnuCell As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuItemPreivew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuItemDetail As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuItemTitle As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnPreview As System.Windows.Forms.Button

End Class
