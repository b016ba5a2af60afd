<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Detail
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
        Me.lblDeviceName = New System.Windows.Forms.Label
        Me.lblIPAddress = New System.Windows.Forms.Label
        Me.txtIPAddress = New System.Windows.Forms.TextBox
        Me.txtSubnet = New System.Windows.Forms.TextBox
        Me.lblSubnet = New System.Windows.Forms.Label
        Me.txtGateway = New System.Windows.Forms.TextBox
        Me.lblGateway = New System.Windows.Forms.Label
        Me.lblIPMode = New System.Windows.Forms.Label
        Me.cmbIPMode = New System.Windows.Forms.ComboBox
        Me.txtDeviceName = New System.Windows.Forms.TextBox
        Me.lblCastingMode = New System.Windows.Forms.Label
        Me.cmbCastingMode = New System.Windows.Forms.ComboBox
        Me.cmbVideoWall = New System.Windows.Forms.ComboBox
        Me.lblVideoWall = New System.Windows.Forms.Label
        Me.cmbUSBoIP = New System.Windows.Forms.ComboBox
        Me.lblUSBoIP = New System.Windows.Forms.Label
        Me.cmbConnMethod = New System.Windows.Forms.ComboBox
        Me.lblConnMethod = New System.Windows.Forms.Label
        Me.cmbSoIP = New System.Windows.Forms.ComboBox
        Me.lblSoIP = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblMAC = New System.Windows.Forms.Label
        Me.lblShowVersion = New System.Windows.Forms.Label
        Me.lblShowMAC = New System.Windows.Forms.Label
        Me.btnChrome = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cmbBaudrate = New System.Windows.Forms.ComboBox
        Me.lblBaudrate = New System.Windows.Forms.Label
        Me.txtCh_Select = New System.Windows.Forms.TextBox
        Me.lblCh_Select = New System.Windows.Forms.Label
        Me.lblShowModel = New System.Windows.Forms.Label
        Me.lblModel = New System.Windows.Forms.Label
        Me.cmbSoIPType = New System.Windows.Forms.ComboBox
        Me.lblSoIPType = New System.Windows.Forms.Label
        Me.txtMulticastIP3 = New System.Windows.Forms.TextBox
        Me.lblMulticastDot = New System.Windows.Forms.Label
        Me.lblMulticastIP1 = New System.Windows.Forms.Label
        Me.cmbMulticastIP2 = New System.Windows.Forms.ComboBox
        Me.lblMulticastIP = New System.Windows.Forms.Label
        Me.txtTXIP = New System.Windows.Forms.TextBox
        Me.lblTXIP = New System.Windows.Forms.Label
        Me.lblDIP = New System.Windows.Forms.Label
        Me.lblShowDIP = New System.Windows.Forms.Label
        Me.btnFactory = New System.Windows.Forms.Button
        Me.txtMulticastIPPrefix = New System.Windows.Forms.TextBox
        Me.lblMulticastIPPrefix = New System.Windows.Forms.Label
        Me.txtMulticastIP2 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblDeviceName
        '
        Me.lblDeviceName.AutoSize = True
        Me.lblDeviceName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeviceName.Location = New System.Drawing.Point(22, 41)
        Me.lblDeviceName.Name = "lblDeviceName"
        Me.lblDeviceName.Size = New System.Drawing.Size(81, 15)
        Me.lblDeviceName.TabIndex = 2
        Me.lblDeviceName.Text = "Device Name"
        '
        'lblIPAddress
        '
        Me.lblIPAddress.AutoSize = True
        Me.lblIPAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPAddress.Location = New System.Drawing.Point(22, 105)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(65, 15)
        Me.lblIPAddress.TabIndex = 6
        Me.lblIPAddress.Text = "IP Address"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(119, 102)
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(108, 21)
        Me.txtIPAddress.TabIndex = 7
        Me.txtIPAddress.Text = "192.168.168.168"
        '
        'txtSubnet
        '
        Me.txtSubnet.Location = New System.Drawing.Point(119, 134)
        Me.txtSubnet.Name = "txtSubnet"
        Me.txtSubnet.Size = New System.Drawing.Size(108, 21)
        Me.txtSubnet.TabIndex = 9
        '
        'lblSubnet
        '
        Me.lblSubnet.AutoSize = True
        Me.lblSubnet.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSubnet.Location = New System.Drawing.Point(22, 137)
        Me.lblSubnet.Name = "lblSubnet"
        Me.lblSubnet.Size = New System.Drawing.Size(79, 15)
        Me.lblSubnet.TabIndex = 8
        Me.lblSubnet.Text = "Subnet Mask"
        '
        'txtGateway
        '
        Me.txtGateway.Location = New System.Drawing.Point(119, 166)
        Me.txtGateway.Name = "txtGateway"
        Me.txtGateway.Size = New System.Drawing.Size(108, 21)
        Me.txtGateway.TabIndex = 11
        '
        'lblGateway
        '
        Me.lblGateway.AutoSize = True
        Me.lblGateway.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGateway.Location = New System.Drawing.Point(22, 169)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Size = New System.Drawing.Size(54, 15)
        Me.lblGateway.TabIndex = 10
        Me.lblGateway.Text = "Gateway"
        '
        'lblIPMode
        '
        Me.lblIPMode.AutoSize = True
        Me.lblIPMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIPMode.Location = New System.Drawing.Point(22, 73)
        Me.lblIPMode.Name = "lblIPMode"
        Me.lblIPMode.Size = New System.Drawing.Size(53, 15)
        Me.lblIPMode.TabIndex = 4
        Me.lblIPMode.Text = "IP Mode"
        '
        'cmbIPMode
        '
        Me.cmbIPMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIPMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbIPMode.FormattingEnabled = True
        Me.cmbIPMode.Items.AddRange(New Object() {"Auto IP", "DHCP", "Static"})
        Me.cmbIPMode.Location = New System.Drawing.Point(119, 69)
        Me.cmbIPMode.Name = "cmbIPMode"
        Me.cmbIPMode.Size = New System.Drawing.Size(89, 23)
        Me.cmbIPMode.TabIndex = 5
        '
        'txtDeviceName
        '
        Me.txtDeviceName.Location = New System.Drawing.Point(119, 38)
        Me.txtDeviceName.Name = "txtDeviceName"
        Me.txtDeviceName.Size = New System.Drawing.Size(150, 21)
        Me.txtDeviceName.TabIndex = 3
        Me.txtDeviceName.Text = "12345678901234567890"
        '
        'lblCastingMode
        '
        Me.lblCastingMode.AutoSize = True
        Me.lblCastingMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCastingMode.Location = New System.Drawing.Point(22, 201)
        Me.lblCastingMode.Name = "lblCastingMode"
        Me.lblCastingMode.Size = New System.Drawing.Size(83, 15)
        Me.lblCastingMode.TabIndex = 14
        Me.lblCastingMode.Text = "Casting Mode"
        '
        'cmbCastingMode
        '
        Me.cmbCastingMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCastingMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbCastingMode.FormattingEnabled = True
        Me.cmbCastingMode.Items.AddRange(New Object() {"Multicast", "Unicast"})
        Me.cmbCastingMode.Location = New System.Drawing.Point(119, 197)
        Me.cmbCastingMode.Name = "cmbCastingMode"
        Me.cmbCastingMode.Size = New System.Drawing.Size(89, 23)
        Me.cmbCastingMode.TabIndex = 15
        '
        'cmbVideoWall
        '
        Me.cmbVideoWall.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbVideoWall.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbVideoWall.FormattingEnabled = True
        Me.cmbVideoWall.Items.AddRange(New Object() {"Y", "N"})
        Me.cmbVideoWall.Location = New System.Drawing.Point(119, 293)
        Me.cmbVideoWall.Name = "cmbVideoWall"
        Me.cmbVideoWall.Size = New System.Drawing.Size(45, 23)
        Me.cmbVideoWall.TabIndex = 29
        '
        'lblVideoWall
        '
        Me.lblVideoWall.AutoSize = True
        Me.lblVideoWall.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVideoWall.Location = New System.Drawing.Point(22, 297)
        Me.lblVideoWall.Name = "lblVideoWall"
        Me.lblVideoWall.Size = New System.Drawing.Size(65, 15)
        Me.lblVideoWall.TabIndex = 28
        Me.lblVideoWall.Text = "Video Wall"
        '
        'cmbUSBoIP
        '
        Me.cmbUSBoIP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUSBoIP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbUSBoIP.FormattingEnabled = True
        Me.cmbUSBoIP.Items.AddRange(New Object() {"Y", "N"})
        Me.cmbUSBoIP.Location = New System.Drawing.Point(119, 325)
        Me.cmbUSBoIP.Name = "cmbUSBoIP"
        Me.cmbUSBoIP.Size = New System.Drawing.Size(45, 23)
        Me.cmbUSBoIP.TabIndex = 31
        '
        'lblUSBoIP
        '
        Me.lblUSBoIP.AutoSize = True
        Me.lblUSBoIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUSBoIP.Location = New System.Drawing.Point(22, 329)
        Me.lblUSBoIP.Name = "lblUSBoIP"
        Me.lblUSBoIP.Size = New System.Drawing.Size(72, 15)
        Me.lblUSBoIP.TabIndex = 30
        Me.lblUSBoIP.Text = "USB over IP"
        '
        'cmbConnMethod
        '
        Me.cmbConnMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConnMethod.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbConnMethod.FormattingEnabled = True
        Me.cmbConnMethod.Items.AddRange(New Object() {"First Available", "Multicast IP", "OSD Transmitter List", "TX IP", "Direct Connection"})
        Me.cmbConnMethod.Location = New System.Drawing.Point(119, 229)
        Me.cmbConnMethod.Name = "cmbConnMethod"
        Me.cmbConnMethod.Size = New System.Drawing.Size(139, 23)
        Me.cmbConnMethod.TabIndex = 23
        '
        'lblConnMethod
        '
        Me.lblConnMethod.AutoSize = True
        Me.lblConnMethod.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnMethod.Location = New System.Drawing.Point(22, 233)
        Me.lblConnMethod.Name = "lblConnMethod"
        Me.lblConnMethod.Size = New System.Drawing.Size(84, 15)
        Me.lblConnMethod.TabIndex = 22
        Me.lblConnMethod.Text = "Conn. Method"
        '
        'cmbSoIP
        '
        Me.cmbSoIP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSoIP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSoIP.FormattingEnabled = True
        Me.cmbSoIP.Items.AddRange(New Object() {"Y", "N"})
        Me.cmbSoIP.Location = New System.Drawing.Point(119, 357)
        Me.cmbSoIP.Name = "cmbSoIP"
        Me.cmbSoIP.Size = New System.Drawing.Size(45, 23)
        Me.cmbSoIP.TabIndex = 33
        '
        'lblSoIP
        '
        Me.lblSoIP.AutoSize = True
        Me.lblSoIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSoIP.Location = New System.Drawing.Point(22, 361)
        Me.lblSoIP.Name = "lblSoIP"
        Me.lblSoIP.Size = New System.Drawing.Size(79, 15)
        Me.lblSoIP.TabIndex = 32
        Me.lblSoIP.Text = "Serial over IP"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(22, 393)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(48, 15)
        Me.lblVersion.TabIndex = 38
        Me.lblVersion.Text = "Version"
        '
        'lblMAC
        '
        Me.lblMAC.AutoSize = True
        Me.lblMAC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMAC.Location = New System.Drawing.Point(22, 425)
        Me.lblMAC.Name = "lblMAC"
        Me.lblMAC.Size = New System.Drawing.Size(33, 15)
        Me.lblMAC.TabIndex = 40
        Me.lblMAC.Text = "MAC"
        '
        'lblShowVersion
        '
        Me.lblShowVersion.AutoSize = True
        Me.lblShowVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowVersion.Location = New System.Drawing.Point(116, 393)
        Me.lblShowVersion.Name = "lblShowVersion"
        Me.lblShowVersion.Size = New System.Drawing.Size(55, 15)
        Me.lblShowVersion.TabIndex = 39
        Me.lblShowVersion.Text = "A6.4.12"
        '
        'lblShowMAC
        '
        Me.lblShowMAC.AutoSize = True
        Me.lblShowMAC.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowMAC.Location = New System.Drawing.Point(116, 425)
        Me.lblShowMAC.Name = "lblShowMAC"
        Me.lblShowMAC.Size = New System.Drawing.Size(104, 15)
        Me.lblShowMAC.TabIndex = 41
        Me.lblShowMAC.Text = "0020FE000001"
        '
        'btnChrome
        '
        Me.btnChrome.Location = New System.Drawing.Point(25, 476)
        Me.btnChrome.Name = "btnChrome"
        Me.btnChrome.Size = New System.Drawing.Size(86, 30)
        Me.btnChrome.TabIndex = 44
        Me.btnChrome.Text = "Chrome"
        Me.btnChrome.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(232, 476)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(86, 30)
        Me.btnSave.TabIndex = 45
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(439, 476)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(86, 30)
        Me.btnCancel.TabIndex = 46
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'cmbBaudrate
        '
        Me.cmbBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudrate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbBaudrate.FormattingEnabled = True
        Me.cmbBaudrate.Items.AddRange(New Object() {"300", "600", "1200", "2400", "4800", "9600", "19200", "38400", "57600", "115200"})
        Me.cmbBaudrate.Location = New System.Drawing.Point(449, 357)
        Me.cmbBaudrate.Name = "cmbBaudrate"
        Me.cmbBaudrate.Size = New System.Drawing.Size(82, 23)
        Me.cmbBaudrate.TabIndex = 37
        '
        'lblBaudrate
        '
        Me.lblBaudrate.AutoSize = True
        Me.lblBaudrate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBaudrate.Location = New System.Drawing.Point(377, 360)
        Me.lblBaudrate.Name = "lblBaudrate"
        Me.lblBaudrate.Size = New System.Drawing.Size(57, 15)
        Me.lblBaudrate.TabIndex = 36
        Me.lblBaudrate.Text = "Baudrate"
        '
        'txtCh_Select
        '
        Me.txtCh_Select.Location = New System.Drawing.Point(119, 262)
        Me.txtCh_Select.Name = "txtCh_Select"
        Me.txtCh_Select.Size = New System.Drawing.Size(108, 21)
        Me.txtCh_Select.TabIndex = 27
        '
        'lblCh_Select
        '
        Me.lblCh_Select.AutoSize = True
        Me.lblCh_Select.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCh_Select.Location = New System.Drawing.Point(22, 265)
        Me.lblCh_Select.Name = "lblCh_Select"
        Me.lblCh_Select.Size = New System.Drawing.Size(63, 15)
        Me.lblCh_Select.TabIndex = 26
        Me.lblCh_Select.Text = "Ch_Select"
        '
        'lblShowModel
        '
        Me.lblShowModel.AutoSize = True
        Me.lblShowModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowModel.Location = New System.Drawing.Point(116, 9)
        Me.lblShowModel.Name = "lblShowModel"
        Me.lblShowModel.Size = New System.Drawing.Size(84, 15)
        Me.lblShowModel.TabIndex = 1
        Me.lblShowModel.Text = "KVM over IP"
        '
        'lblModel
        '
        Me.lblModel.AutoSize = True
        Me.lblModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModel.Location = New System.Drawing.Point(22, 9)
        Me.lblModel.Name = "lblModel"
        Me.lblModel.Size = New System.Drawing.Size(42, 15)
        Me.lblModel.TabIndex = 0
        Me.lblModel.Text = "Model"
        '
        'cmbSoIPType
        '
        Me.cmbSoIPType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSoIPType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSoIPType.FormattingEnabled = True
        Me.cmbSoIPType.Items.AddRange(New Object() {"Type1", "Type2"})
        Me.cmbSoIPType.Location = New System.Drawing.Point(293, 357)
        Me.cmbSoIPType.Name = "cmbSoIPType"
        Me.cmbSoIPType.Size = New System.Drawing.Size(63, 23)
        Me.cmbSoIPType.TabIndex = 35
        '
        'lblSoIPType
        '
        Me.lblSoIPType.AutoSize = True
        Me.lblSoIPType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSoIPType.Location = New System.Drawing.Point(188, 360)
        Me.lblSoIPType.Name = "lblSoIPType"
        Me.lblSoIPType.Size = New System.Drawing.Size(96, 15)
        Me.lblSoIPType.TabIndex = 34
        Me.lblSoIPType.Text = "Operation Mode"
        '
        'txtMulticastIP3
        '
        Me.txtMulticastIP3.Location = New System.Drawing.Point(489, 198)
        Me.txtMulticastIP3.Name = "txtMulticastIP3"
        Me.txtMulticastIP3.Size = New System.Drawing.Size(29, 21)
        Me.txtMulticastIP3.TabIndex = 20
        '
        'lblMulticastDot
        '
        Me.lblMulticastDot.AutoSize = True
        Me.lblMulticastDot.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMulticastDot.Location = New System.Drawing.Point(475, 201)
        Me.lblMulticastDot.Name = "lblMulticastDot"
        Me.lblMulticastDot.Size = New System.Drawing.Size(11, 15)
        Me.lblMulticastDot.TabIndex = 19
        Me.lblMulticastDot.Text = "."
        '
        'lblMulticastIP1
        '
        Me.lblMulticastIP1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMulticastIP1.Location = New System.Drawing.Point(352, 201)
        Me.lblMulticastIP1.Name = "lblMulticastIP1"
        Me.lblMulticastIP1.Size = New System.Drawing.Size(87, 15)
        Me.lblMulticastIP1.TabIndex = 17
        Me.lblMulticastIP1.Text = "225.0.10"
        Me.lblMulticastIP1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbMulticastIP2
        '
        Me.cmbMulticastIP2.FormattingEnabled = True
        Me.cmbMulticastIP2.Location = New System.Drawing.Point(439, 197)
        Me.cmbMulticastIP2.Name = "cmbMulticastIP2"
        Me.cmbMulticastIP2.Size = New System.Drawing.Size(35, 23)
        Me.cmbMulticastIP2.TabIndex = 21
        '
        'lblMulticastIP
        '
        Me.lblMulticastIP.AutoSize = True
        Me.lblMulticastIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMulticastIP.Location = New System.Drawing.Point(276, 201)
        Me.lblMulticastIP.Name = "lblMulticastIP"
        Me.lblMulticastIP.Size = New System.Drawing.Size(70, 15)
        Me.lblMulticastIP.TabIndex = 16
        Me.lblMulticastIP.Text = "Multicast IP"
        '
        'txtTXIP
        '
        Me.txtTXIP.Location = New System.Drawing.Point(382, 230)
        Me.txtTXIP.Name = "txtTXIP"
        Me.txtTXIP.Size = New System.Drawing.Size(108, 21)
        Me.txtTXIP.TabIndex = 25
        '
        'lblTXIP
        '
        Me.lblTXIP.AutoSize = True
        Me.lblTXIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTXIP.Location = New System.Drawing.Point(276, 233)
        Me.lblTXIP.Name = "lblTXIP"
        Me.lblTXIP.Size = New System.Drawing.Size(36, 15)
        Me.lblTXIP.TabIndex = 24
        Me.lblTXIP.Text = "TX IP"
        '
        'lblDIP
        '
        Me.lblDIP.AutoSize = True
        Me.lblDIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDIP.Location = New System.Drawing.Point(276, 425)
        Me.lblDIP.Name = "lblDIP"
        Me.lblDIP.Size = New System.Drawing.Size(27, 15)
        Me.lblDIP.TabIndex = 42
        Me.lblDIP.Text = "DIP"
        '
        'lblShowDIP
        '
        Me.lblShowDIP.AutoSize = True
        Me.lblShowDIP.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShowDIP.Location = New System.Drawing.Point(372, 425)
        Me.lblShowDIP.Name = "lblShowDIP"
        Me.lblShowDIP.Size = New System.Drawing.Size(39, 15)
        Me.lblShowDIP.TabIndex = 43
        Me.lblShowDIP.Text = "0000"
        '
        'btnFactory
        '
        Me.btnFactory.Location = New System.Drawing.Point(421, 9)
        Me.btnFactory.Name = "btnFactory"
        Me.btnFactory.Size = New System.Drawing.Size(104, 30)
        Me.btnFactory.TabIndex = 47
        Me.btnFactory.Text = "Factory Default"
        Me.btnFactory.UseVisualStyleBackColor = True
        '
        'txtMulticastIPPrefix
        '
        Me.txtMulticastIPPrefix.Location = New System.Drawing.Point(382, 163)
        Me.txtMulticastIPPrefix.Name = "txtMulticastIPPrefix"
        Me.txtMulticastIPPrefix.Size = New System.Drawing.Size(108, 21)
        Me.txtMulticastIPPrefix.TabIndex = 13
        '
        'lblMulticastIPPrefix
        '
        Me.lblMulticastIPPrefix.AutoSize = True
        Me.lblMulticastIPPrefix.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMulticastIPPrefix.Location = New System.Drawing.Point(276, 166)
        Me.lblMulticastIPPrefix.Name = "lblMulticastIPPrefix"
        Me.lblMulticastIPPrefix.Size = New System.Drawing.Size(103, 15)
        Me.lblMulticastIPPrefix.TabIndex = 12
        Me.lblMulticastIPPrefix.Text = "Multicast IP prefix"
        '
        'txtMulticastIP2
        '
        Me.txtMulticastIP2.Location = New System.Drawing.Point(445, 198)
        Me.txtMulticastIP2.Name = "txtMulticastIP2"
        Me.txtMulticastIP2.Size = New System.Drawing.Size(29, 21)
        Me.txtMulticastIP2.TabIndex = 18
        Me.txtMulticastIP2.Visible = False
        '
        'Detail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(555, 530)
        Me.Controls.Add(Me.txtMulticastIP2)
        Me.Controls.Add(Me.txtMulticastIPPrefix)
        Me.Controls.Add(Me.lblMulticastIPPrefix)
        Me.Controls.Add(Me.btnFactory)
        Me.Controls.Add(Me.lblShowDIP)
        Me.Controls.Add(Me.lblDIP)
        Me.Controls.Add(Me.txtTXIP)
        Me.Controls.Add(Me.lblTXIP)
        Me.Controls.Add(Me.txtMulticastIP3)
        Me.Controls.Add(Me.lblMulticastDot)
        Me.Controls.Add(Me.lblMulticastIP1)
        Me.Controls.Add(Me.cmbMulticastIP2)
        Me.Controls.Add(Me.lblMulticastIP)
        Me.Controls.Add(Me.cmbSoIPType)
        Me.Controls.Add(Me.lblSoIPType)
        Me.Controls.Add(Me.lblShowModel)
        Me.Controls.Add(Me.lblModel)
        Me.Controls.Add(Me.txtCh_Select)
        Me.Controls.Add(Me.lblCh_Select)
        Me.Controls.Add(Me.cmbBaudrate)
        Me.Controls.Add(Me.lblBaudrate)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnChrome)
        Me.Controls.Add(Me.lblShowMAC)
        Me.Controls.Add(Me.lblShowVersion)
        Me.Controls.Add(Me.lblMAC)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.cmbSoIP)
        Me.Controls.Add(Me.lblSoIP)
        Me.Controls.Add(Me.cmbConnMethod)
        Me.Controls.Add(Me.lblConnMethod)
        Me.Controls.Add(Me.cmbUSBoIP)
        Me.Controls.Add(Me.lblUSBoIP)
        Me.Controls.Add(Me.cmbVideoWall)
        Me.Controls.Add(Me.lblVideoWall)
        Me.Controls.Add(Me.cmbCastingMode)
        Me.Controls.Add(Me.lblCastingMode)
        Me.Controls.Add(Me.txtDeviceName)
        Me.Controls.Add(Me.cmbIPMode)
        Me.Controls.Add(Me.lblIPMode)
        Me.Controls.Add(Me.txtGateway)
        Me.Controls.Add(Me.lblGateway)
        Me.Controls.Add(Me.txtSubnet)
        Me.Controls.Add(Me.lblSubnet)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me.lblDeviceName)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "Detail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Detail"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDeviceName As System.Windows.Forms.Label
    Friend WithEvents lblIPAddress As System.Windows.Forms.Label
    Friend WithEvents txtIPAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtSubnet As System.Windows.Forms.TextBox
    Friend WithEvents lblSubnet As System.Windows.Forms.Label
    Friend WithEvents txtGateway As System.Windows.Forms.TextBox
    Friend WithEvents lblGateway As System.Windows.Forms.Label
    Friend WithEvents lblIPMode As System.Windows.Forms.Label
    Friend WithEvents cmbIPMode As System.Windows.Forms.ComboBox
    Friend WithEvents txtDeviceName As System.Windows.Forms.TextBox
    Friend WithEvents lblCastingMode As System.Windows.Forms.Label
    Friend WithEvents cmbCastingMode As System.Windows.Forms.ComboBox
    Friend WithEvents cmbVideoWall As System.Windows.Forms.ComboBox
    Friend WithEvents lblVideoWall As System.Windows.Forms.Label
    Friend WithEvents cmbUSBoIP As System.Windows.Forms.ComboBox
    Friend WithEvents lblUSBoIP As System.Windows.Forms.Label
    Friend WithEvents cmbConnMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnMethod As System.Windows.Forms.Label
    Friend WithEvents cmbSoIP As System.Windows.Forms.ComboBox
    Friend WithEvents lblSoIP As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblMAC As System.Windows.Forms.Label
    Friend WithEvents lblShowVersion As System.Windows.Forms.Label
    Friend WithEvents lblShowMAC As System.Windows.Forms.Label
    Friend WithEvents btnChrome As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbBaudrate As System.Windows.Forms.ComboBox
    Friend WithEvents lblBaudrate As System.Windows.Forms.Label
    Friend WithEvents txtCh_Select As System.Windows.Forms.TextBox
    Friend WithEvents lblCh_Select As System.Windows.Forms.Label
    Friend WithEvents lblShowModel As System.Windows.Forms.Label
    Friend WithEvents lblModel As System.Windows.Forms.Label
    Friend WithEvents cmbSoIPType As System.Windows.Forms.ComboBox
    Friend WithEvents lblSoIPType As System.Windows.Forms.Label
    Friend WithEvents txtMulticastIP3 As System.Windows.Forms.TextBox
    Friend WithEvents lblMulticastDot As System.Windows.Forms.Label
    Friend WithEvents lblMulticastIP1 As System.Windows.Forms.Label
    Friend WithEvents cmbMulticastIP2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblMulticastIP As System.Windows.Forms.Label
    Friend WithEvents txtTXIP As System.Windows.Forms.TextBox
    Friend WithEvents lblTXIP As System.Windows.Forms.Label
    Friend WithEvents lblDIP As System.Windows.Forms.Label
    Friend WithEvents lblShowDIP As System.Windows.Forms.Label
    Friend WithEvents btnFactory As System.Windows.Forms.Button
    Friend WithEvents txtMulticastIPPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblMulticastIPPrefix As System.Windows.Forms.Label
    Friend WithEvents txtMulticastIP2 As System.Windows.Forms.TextBox
End Class
