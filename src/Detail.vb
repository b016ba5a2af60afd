''' <summary>
''' Edits one device's settings in a working SortedList: Load copies fixed keys from
''' dev.detail_list, adding host-only or receiver-only keys depending on whether Mode equals
''' MODE_HOST, and shows them in the controls. The multicast group code is kept as a four-character
''' string (hostname_id, hostname_mul, or the digits after the comma in hostname_user) and is split
''' across two fields in a layout chosen by comparing the Version string. The two combo-change
''' handlers keep the enabled fields consistent with the casting mode and connection method. Save
''' writes the controls back into detail_list and closes with DialogResult.OK. Factory also closes
''' with OK but sets bFactory instead, and Cancel closes with DialogResult.Cancel.
''' </summary>
Public Class Detail
    ''' <summary>
    ''' Device whose settings are shown. Every use of it in this class is a read; edits go only into
    ''' detail_list.
    ''' </summary>
    Private dev As device

    ''' <summary>
    ''' Set True only when the user confirms the factory-default prompt. Because Save also returns
    ''' OK, the caller must check this flag to tell the two outcomes apart.
    ''' </summary>
    Public bFactory As Boolean
    ''' <summary>
    ''' Working copy of the settings, keyed by setting name, holding string values such as "y"/"n"
    ''' flags. It is rebuilt on each Load and updated by Save, so the caller reads the edited values
    ''' from here after the dialog closes.
    ''' </summary>
    Public detail_list As New SortedList
    Dim Mode As Integer
    Dim Version As String
    ''' <summary>
    ''' Four-character group code of a host device; the first character goes to the digit combo or
    ''' the first two characters to txtMulticastIP2, depending on version.
    ''' </summary>
    Dim hostname_id As String
    ''' <summary>
    ''' Older receiver form of the code, "flag,dddd": six characters, where a flag of "1" means the
    ''' Multicast IP method was chosen.
    ''' </summary>
    Dim hostname_user As String
    ''' <summary>
    ''' Four-character multicast code of a receiver, taken either from hostname_user or from the
    ''' hostname_mul key.
    ''' </summary>
    Dim hostname_mul As String
    Dim conn_txip As String
    ''' <summary>
    ''' Serial rate with the "-8n1" suffix removed so it can be matched against the baud-rate combo
    ''' items.
    ''' </summary>
    Dim baudrate As String

    Public Sub New(ByRef dev As device)
        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Me.dev = dev
        bFactory = False
    End Sub

    ''' <summary>
    ''' Reads the device's mode and version once, fills detail_list, then sets every control. It
    ''' also picks the layout and enabled state of the multicast and connection fields from Mode and
    ''' Version.
    ''' </summary>
    Private Sub Detail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Mode = dev.Mode
        Version = dev.Version
        bFactory = False

        ' SortedList.Add throws on an existing key, so the list is emptied first to let Load
        ' rebuild it. A key missing from dev.detail_list reads back as Nothing and is stored as
        ' Nothing.
        detail_list.Clear()
        detail_list.Add("custom_name", dev.detail_list("custom_name"))
        detail_list.Add("ip_mode", dev.detail_list("ip_mode"))
        detail_list.Add("ipaddr", dev.detail_list("ipaddr"))
        detail_list.Add("netmask", dev.detail_list("netmask"))
        detail_list.Add("gatewayip", dev.detail_list("gatewayip"))
        detail_list.Add("multicast_ip_prefix", dev.detail_list("multicast_ip_prefix"))
        detail_list.Add("multicast_on", dev.detail_list("multicast_on"))
        detail_list.Add("en_video_wall", dev.detail_list("en_video_wall"))
        detail_list.Add("no_usb", dev.detail_list("no_usb"))
        detail_list.Add("no_soip", dev.detail_list("no_soip"))
        detail_list.Add("soip_type2", dev.detail_list("soip_type2"))
        detail_list.Add("s0_baudrate", dev.detail_list("s0_baudrate"))
        If Mode = MODE_HOST Then
            detail_list.Add("hostname_id", dev.detail_list("hostname_id"))
            Me.Text = "TX: " + dev.Ip
        Else
            detail_list.Add("conn_method", dev.detail_list("conn_method"))
            detail_list.Add("hostname_user", dev.detail_list("hostname_user"))
            detail_list.Add("hostname_mul", dev.detail_list("hostname_mul"))
            detail_list.Add("conn_txip", dev.detail_list("conn_txip"))
            detail_list.Add("ch_select", dev.detail_list("ch_select"))
            Me.Text = "RX: " + dev.Ip
        End If

        ' All three name prefixes give the same label; any other name leaves the label's designer
        ' text.
        If dev.Real_name.Contains("ast-") Then
            Me.lblShowModel.Text = "KVM over IP"
        ElseIf dev.Real_name.Contains("ast2-") Then
            Me.lblShowModel.Text = "KVM over IP"
        ElseIf dev.Real_name.Contains("ast3-") Then
            Me.lblShowModel.Text = "KVM over IP"
        End If

        Me.txtDeviceName.Text = detail_list("custom_name")
        ' The address fields start disabled and are enabled only when ip_mode is "static". An
        ' unrecognised ip_mode leaves the combo's selection unchanged.
        Me.txtIPAddress.Enabled = False
        Me.txtSubnet.Enabled = False
        Me.txtGateway.Enabled = False
        Select Case detail_list("ip_mode")
            Case "autoip"
                Me.cmbIPMode.SelectedIndex = 0
            Case "dhcp"
                Me.cmbIPMode.SelectedIndex = 1
            Case "static"
                Me.cmbIPMode.SelectedIndex = 2
                Me.txtIPAddress.Enabled = True
                Me.txtSubnet.Enabled = True
                Me.txtGateway.Enabled = True
        End Select
        Me.txtIPAddress.Text = detail_list("ipaddr")
        Me.txtSubnet.Text = detail_list("netmask")
        Me.txtGateway.Text = detail_list("gatewayip")
        ' Any value other than "y", including a missing one, selects index 1, the unicast choice
        ' used by Save.
        If detail_list("multicast_on") = "y" Then
            Me.cmbCastingMode.SelectedIndex = 0
        Else
            Me.cmbCastingMode.SelectedIndex = 1
        End If

        ' Cleared because the digits 0 to 9 are re-added below in whichever branch uses the combo.
        cmbMulticastIP2.Items.Clear()
        If Mode = MODE_HOST Then ' txd detail
            Me.cmbConnMethod.Enabled = False
            Me.txtTXIP.Enabled = False
            Me.txtCh_Select.Enabled = False
            hostname_id = detail_list("hostname_id")
            ' Anything that is not four characters long, or not numeric, is replaced by "0000".
            ' For example, "12" and "12a4" both become "0000".
            If hostname_id.Length <> 4 Then
                hostname_id = "0000"
            End If
            If Not IsNumeric(hostname_id) Then
                hostname_id = "0000"
            End If

            ' The working list now holds the normalised code even if the user cancels.
            detail_list("hostname_id") = hostname_id

            Me.txtMulticastIPPrefix.Text = detail_list("multicast_ip_prefix")
            Me.lblMulticastIP1.Text = detail_list("multicast_ip_prefix")
            ' Version is compared as a string, character by character, not as a number. With the
            ' default binary comparison, "A6.2" and any value starting "A " (space sorts before
            ' digits) fall below "A7". In the older layout, "3125" shows as combo digit 3 and text
            ' "125". In the newer layout, it shows as "31" and "25", and the label gets ".x."
            ' appended.
            If Version < "A7" Then
                txtMulticastIP2.Visible = False
                cmbMulticastIP2.Visible = True
                cmbMulticastIP2.Enabled = True
                txtMulticastIP3.Enabled = True
                cmbMulticastIP2.Items.Add("0") : cmbMulticastIP2.Items.Add("1") : cmbMulticastIP2.Items.Add("2")
                cmbMulticastIP2.Items.Add("3") : cmbMulticastIP2.Items.Add("4") : cmbMulticastIP2.Items.Add("5")
                cmbMulticastIP2.Items.Add("6") : cmbMulticastIP2.Items.Add("7") : cmbMulticastIP2.Items.Add("8")
                cmbMulticastIP2.Items.Add("9")

                ' Items were added as "0" to "9" in order, so the digit value is also its index.
                cmbMulticastIP2.SelectedIndex = Convert.ToInt32(Mid(hostname_id, 1, 1))
                txtMulticastIP3.Text = Mid(hostname_id, 2, 3)
            Else
                lblMulticastIP1.Text += ".x."
                cmbMulticastIP2.Visible = False
                txtMulticastIP2.Visible = True

                txtMulticastIP2.Enabled = True
                txtMulticastIP3.Enabled = True

                txtMulticastIP2.Text = Mid(hostname_id, 1, 2)
                txtMulticastIP3.Text = Mid(hostname_id, 3, 2)
            End If

            ' Versions starting "A 1." cannot change the multicast prefix.
            If Version.StartsWith("A 1.") Then
                txtMulticastIPPrefix.Enabled = False
            End If
        Else ' rxd detail
            Me.txtMulticastIPPrefix.Text = detail_list("multicast_ip_prefix")
            Me.lblMulticastIP1.Text = detail_list("multicast_ip_prefix")

            cmbConnMethod.Items.Clear()
            ' There are three tiers. "A 1." locks the prefix, the method and the TX IP. Below
            ' "A5", the method and TX IP are locked and cmbConnMethod gets no items. Otherwise the
            ' method list is filled and the multicast fields start disabled until a method enables
            ' them.
            If Version.StartsWith("A 1.") Then
                Me.txtMulticastIPPrefix.Enabled = False
                Me.cmbConnMethod.Enabled = False
                Me.txtTXIP.Enabled = False
            ElseIf Version < "A5" Then
                Me.cmbConnMethod.Enabled = False
                Me.txtTXIP.Enabled = False
            Else
                Me.cmbConnMethod.Enabled = True
                Me.cmbMulticastIP2.Visible = True
                Me.cmbMulticastIP2.Enabled = False
                Me.txtMulticastIP2.Visible = False
                Me.txtMulticastIP2.Enabled = False
                Me.txtMulticastIP3.Enabled = False
                Me.txtTXIP.Enabled = False

                cmbMulticastIP2.Items.Add("0") : cmbMulticastIP2.Items.Add("1") : cmbMulticastIP2.Items.Add("2")
                cmbMulticastIP2.Items.Add("3") : cmbMulticastIP2.Items.Add("4") : cmbMulticastIP2.Items.Add("5")
                cmbMulticastIP2.Items.Add("6") : cmbMulticastIP2.Items.Add("7") : cmbMulticastIP2.Items.Add("8")
                cmbMulticastIP2.Items.Add("9")

                ' Older method list, where conn_method "1" is the OSD list and "2" is TX IP. Any
                ' other value means DIP, unless the hostname_user flag is "1", which means
                ' Multicast IP. For example, conn_method "" with hostname_user "1,0425" selects
                ' Multicast IP and gives hostname_mul "0425".
                If Version < "A6" Then
                    cmbConnMethod.Items.Add("DIP") : cmbConnMethod.Items.Add("Multicast IP")
                    cmbConnMethod.Items.Add("OSD Transmitter List") : cmbConnMethod.Items.Add("TX IP")

                    hostname_user = detail_list("hostname_user")
                    ' Checked before Length so a missing or empty value falls back to the default
                    ' instead of throwing.
                    If String.IsNullOrEmpty(hostname_user) Then
                        hostname_user = "0,0000"
                    End If
                    If hostname_user.Length <> 6 Then
                        hostname_user = "0,0000"
                    End If
                    Select Case detail_list("conn_method")
                        Case "1" ' OSD Transmitter
                            cmbConnMethod.SelectedIndex = 2
                        Case "2" ' TX IP
                            cmbConnMethod.SelectedIndex = 3
                            txtTXIP.Enabled = True
                        Case Else
                            cmbConnMethod.SelectedIndex = 0
                            If Mid(hostname_user, 1, 1) = "1" Then ' multicast IP
                                cmbConnMethod.SelectedIndex = 1
                                cmbMulticastIP2.Enabled = True
                                txtMulticastIP3.Enabled = True
                            End If
                    End Select
                    ' Characters 3 to 6 are the code after the comma.
                    hostname_mul = Mid(hostname_user, 3, 4)
                Else
                    ' Newer method list adds Direct Connection. The codes here are "1", "2", "M"
                    ' and "direct", and any other value selects First Available.
                    cmbConnMethod.Items.Add("First Available") : cmbConnMethod.Items.Add("Multicast IP")
                    cmbConnMethod.Items.Add("OSD Transmitter List") : cmbConnMethod.Items.Add("TX IP")
                    cmbConnMethod.Items.Add("Direct Connection")

                    Select Case detail_list("conn_method")
                        Case "1" ' OSD Transmitter
                            cmbConnMethod.SelectedIndex = 2
                        Case "2" ' TX IP
                            cmbConnMethod.SelectedIndex = 3
                            txtTXIP.Enabled = True
                        Case "M" ' Multicast IP
                            cmbConnMethod.SelectedIndex = 1
                            cmbMulticastIP2.Enabled = True
                            txtMulticastIP2.Enabled = True
                            txtMulticastIP3.Enabled = True
                        Case "direct" ' Direct Connection
                            cmbConnMethod.SelectedIndex = 4
                        Case Else
                            cmbConnMethod.SelectedIndex = 0
                    End Select
                    hostname_mul = detail_list("hostname_mul")
                    ' Only the length is checked here; unlike hostname_id, the digits are not
                    ' validated.
                    If hostname_mul.Length <> 4 Then
                        hostname_mul = "0000"
                    End If
                End If

                ' Same split as for a host. In the older layout the first character must be a
                ' digit, or Convert.ToInt32 throws FormatException.
                If Version < "A7" Then
                    cmbMulticastIP2.SelectedIndex = Convert.ToInt32(Mid(hostname_mul, 1, 1))
                    txtMulticastIP3.Text = Mid(hostname_mul, 2, 3)
                Else
                    lblMulticastIP1.Text += ".x."
                    cmbMulticastIP2.Visible = False
                    txtMulticastIP2.Visible = True

                    txtMulticastIP2.Text = Mid(hostname_mul, 1, 2)
                    txtMulticastIP3.Text = Mid(hostname_mul, 3, 2)
                End If

                txtTXIP.Text = detail_list("conn_txip")
            End If

            ' The channel field is editable for every receiver version, including those where the
            ' method is locked.
            Me.txtCh_Select.Enabled = True
            Me.txtCh_Select.Text = detail_list("ch_select")
        End If

        ' Devices whose name contains "ast2-" are forced to index 1 and cannot change it. Other
        ' devices use index 0 only when en_video_wall is "y".
        If dev.Real_name.Contains("ast2-") Then
            Me.cmbVideoWall.Enabled = False
            Me.cmbVideoWall.SelectedIndex = 1
        Else
            Me.cmbVideoWall.Enabled = True

            If detail_list("en_video_wall") = "y" Then
                Me.cmbVideoWall.SelectedIndex = 0
            Else
                Me.cmbVideoWall.SelectedIndex = 1
            End If
        End If

        ' The stored flags are negative ("no_usb", "no_soip"), so "n" maps to index 0. Any other
        ' value, including a missing one, maps to 1; Save reverses the same mapping.
        If detail_list("no_usb") = "n" Then
            Me.cmbUSBoIP.SelectedIndex = 0
        Else
            Me.cmbUSBoIP.SelectedIndex = 1
        End If

        If detail_list("no_soip") = "n" Then
            Me.cmbSoIP.SelectedIndex = 0
        Else
            Me.cmbSoIP.SelectedIndex = 1
        End If

        If detail_list("soip_type2") = "n" Then
            Me.cmbSoIPType.SelectedIndex = 0
        Else
            Me.cmbSoIPType.SelectedIndex = 1
        End If

        ' For example, "115200-8n1" becomes "115200". If that text is not a combo item, IndexOf
        ' returns -1 and nothing is selected, so Save keeps the loaded value.
        baudrate = detail_list("s0_baudrate").Replace("-8n1", "")
        Me.cmbBaudrate.SelectedIndex = Me.cmbBaudrate.Items.IndexOf(baudrate)

        Me.lblShowVersion.Text = Version
        Me.lblShowMAC.Text = dev.detail_list("ethaddr").Replace(":", "")
        ' String comparison again: exactly "A6" and lower values show the channel, while longer
        ' strings starting "A6", such as "A6.1", sort above "A6" and hide it.
        If (Version > "A6") Then
            Me.lblShowDIP.Text = "----"
            Me.lblDIP.Enabled = False
            Me.lblShowDIP.Enabled = False
        Else
            Me.lblShowDIP.Text = dev.Channel
            Me.lblDIP.Enabled = True
            Me.lblShowDIP.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shared with the casting-mode combo; index 0 of cmbCastingMode is multicast. In multicast, TX
    ''' IP is unusable, so a receiver choosing TX IP is reset to index 0. In unicast, Multicast IP
    ''' is unusable and is reset the same way. Setting SelectedIndex here raises this handler again,
    ''' but index 0 takes the final else branch, so it goes only one level deep. It also fires
    ''' during Load whenever Load changes either combo's index, so it can replace the enabled states
    ''' Load set just before.
    ''' </summary>
    Private Sub cmbConnMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbConnMethod.SelectedIndexChanged
        If Me.cmbCastingMode.SelectedIndex = 0 Then
            Me.txtTXIP.Enabled = False

            ' A host keeps its group fields editable in multicast whatever the method combo shows.
            If Mode = MODE_HOST Then ' txd detail
                Me.cmbMulticastIP2.Enabled = True
                Me.txtMulticastIP2.Enabled = True
                Me.txtMulticastIP3.Enabled = True
            Else ' rxd detail
                If Me.cmbConnMethod.SelectedIndex = 3 Then
                    Me.cmbConnMethod.SelectedIndex = 0
                    Me.cmbMulticastIP2.Enabled = False
                    Me.txtMulticastIP2.Enabled = False
                    Me.txtMulticastIP3.Enabled = False
                    Me.txtTXIP.Enabled = False
                ElseIf Me.cmbConnMethod.SelectedIndex = 1 Then
                    Me.cmbMulticastIP2.Enabled = True
                    Me.txtMulticastIP2.Enabled = True
                    Me.txtMulticastIP3.Enabled = True
                Else
                    ' Covers DIP/First Available, the OSD list, Direct Connection and no selection
                    ' (-1).
                    Me.cmbMulticastIP2.Enabled = False
                    Me.txtMulticastIP2.Enabled = False
                    Me.txtMulticastIP3.Enabled = False
                End If
            End If
        Else
            Me.cmbMulticastIP2.Enabled = False
            Me.txtMulticastIP2.Enabled = False
            Me.txtMulticastIP3.Enabled = False

            If Mode <> MODE_HOST Then ' rxd detail
                If Me.cmbConnMethod.SelectedIndex = 1 Then
                    Me.cmbConnMethod.SelectedIndex = 0
                    Me.txtTXIP.Enabled = False
                ElseIf Me.cmbConnMethod.SelectedIndex = 3 Then
                    Me.txtTXIP.Enabled = True
                Else
                    Me.txtTXIP.Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The allowed methods depend on the casting mode, so a casting change re-runs the method
    ''' rules.
    ''' </summary>
    Private Sub cmbCastingMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCastingMode.SelectedIndexChanged
        cmbConnMethod_SelectedIndexChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Index 2 is static addressing, the only mode where the address fields can be edited.
    ''' </summary>
    Private Sub cmbIPMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbIPMode.SelectedIndexChanged
        If Me.cmbIPMode.SelectedIndex = 2 Then
            ' enable IP, SubnetMask, Gateway
            Me.txtIPAddress.Enabled = True
            Me.txtSubnet.Enabled = True
            Me.txtGateway.Enabled = True
        Else
            Me.txtIPAddress.Enabled = False
            Me.txtSubnet.Enabled = False
            Me.txtGateway.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Closes without copying the controls into detail_list; the caller sees OK with bFactory set.
    ''' </summary>
    Private Sub btnFactory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFactory.Click
        If MessageBox.Show("Do you want to factory default this device?", "Factory Default", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            bFactory = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the shown prefix in step with the trimmed text as the user types.
    ''' </summary>
    Private Sub txtMulticastIPPrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMulticastIPPrefix.TextChanged
        lblMulticastIP1.Text = txtMulticastIPPrefix.Text.Trim
    End Sub

    Private Sub btnChrome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChrome.Click
        Try
            ' Passes the form's Tag as Chrome's command-line argument. Any failure to start the
            ' process is swallowed, so the dialog stays open.
            System.Diagnostics.Process.Start("Chrome.exe", Tag)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies each control back into detail_list. The address fields are written only for static
    ''' mode, and the prefix only for multicast; otherwise the loaded values stay.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        detail_list("custom_name") = txtDeviceName.Text.Trim
        If cmbIPMode.SelectedIndex = 0 Then
            detail_list("ip_mode") = "autoip"
        ElseIf cmbIPMode.SelectedIndex = 1 Then
            detail_list("ip_mode") = "dhcp"
        ElseIf cmbIPMode.SelectedIndex = 2 Then
            detail_list("ip_mode") = "static"
            detail_list("ipaddr") = txtIPAddress.Text.Trim
            detail_list("netmask") = txtSubnet.Text.Trim
            detail_list("gatewayip") = txtGateway.Text.Trim
        End If
        If cmbCastingMode.SelectedIndex = 0 Then
            detail_list("multicast_on") = "y"
            detail_list("multicast_ip_prefix") = txtMulticastIPPrefix.Text.Trim
        Else
            detail_list("multicast_on") = "n"
        End If

        If Mode = MODE_HOST Then ' txd detail
            ' Each part is zero-padded on the left and then cut to a fixed width. In the older
            ' layout, digit 3 and text "25" give "00025", whose last three characters "025" make
            ' "3025". In the newer layout, "7" and "5" give "07" + "05" = "0705", and text "123"
            ' keeps only "23".
            If Version < "A7" Then
                hostname_id = cmbMulticastIP2.SelectedIndex.ToString
                Dim m3x As String = "000" + txtMulticastIP3.Text.Trim
                hostname_id += Mid(m3x, m3x.Length - 3 + 1, 3)
            Else
                Dim m2x As String = "00" + txtMulticastIP2.Text.Trim
                hostname_id = Mid(m2x, m2x.Length - 2 + 1, 2)

                Dim m3x As String = "00" + txtMulticastIP3.Text.Trim
                hostname_id += Mid(m3x, m3x.Length - 2 + 1, 2)
            End If

            ' Left-pads any result shorter than four characters to exactly four.
            If hostname_id.Length < 4 Then
                hostname_id = "0000" + hostname_id
                hostname_id = Mid(hostname_id, hostname_id.Length - 4 + 1, 4)
            End If

            ' Only the first four characters are stored.
            detail_list("hostname_id") = Mid(hostname_id, 1, 4)
        Else
            If Version < "A7" Then
                hostname_mul = cmbMulticastIP2.SelectedIndex.ToString
                Dim m3x As String = "000" + txtMulticastIP3.Text.Trim
                hostname_mul += Mid(m3x, m3x.Length - 3 + 1, 3)

                If hostname_mul.Length < 4 Then
                    hostname_mul = "0000" + hostname_mul
                    hostname_mul = Mid(hostname_mul, hostname_mul.Length - 4 + 1, 4)
                End If
            Else
                Dim m2x As String = "00" + txtMulticastIP2.Text.Trim
                hostname_mul = Mid(m2x, m2x.Length - 2 + 1, 2)

                Dim m3x As String = "00" + txtMulticastIP3.Text.Trim
                hostname_mul += Mid(m3x, m3x.Length - 2 + 1, 2)
            End If

            ' Older encoding, chosen for versions strictly between "A5" and "A6" as strings. In
            ' multicast, DIP and Multicast IP clear conn_method and write hostname_user with flag
            ' "0" or "1": Multicast IP with code "0425" gives "1,0425". In unicast they store "1",
            ' as does the OSD list. TX IP stores "2" with the address only in unicast, and "1" in
            ' multicast.
            If Version > "A5" And Version < "A6" Then ' original conn method: DIP, 1. multicast IP, 2. OSD Tx, 3. Tx IP
                Select Case cmbConnMethod.SelectedIndex
                    Case Is = 0
                        If cmbCastingMode.SelectedIndex = 0 Then 'DIP, multicast
                            detail_list("conn_method") = ""
                            hostname_user = "0," + hostname_mul
                            detail_list("hostname_user") = hostname_user
                        Else ' DIP, unicast
                            detail_list("conn_method") = "1"
                        End If
                    Case Is = 1
                        If cmbCastingMode.SelectedIndex = 0 Then 'Multicast IP, multicast
                            detail_list("conn_method") = ""
                            hostname_user = "1," + hostname_mul
                            detail_list("hostname_user") = hostname_user
                        Else '  Multicast IP, unicast
                            detail_list("conn_method") = "1"
                        End If
                    Case Is = 2
                        detail_list("conn_method") = "1"
                    Case Is = 3
                        If cmbCastingMode.SelectedIndex = 0 Then '  multicast
                            detail_list("conn_method") = "1"
                        Else ' unicast
                            detail_list("conn_method") = "2"
                            detail_list("conn_txip") = txtTXIP.Text.Trim
                        End If
                End Select
            Else
                ' Newer encoding: 0 gives "0", 2 gives "1" and 4 gives "direct". Multicast IP
                ' stores "M" with hostname_mul only in multicast, and TX IP stores "2" with the
                ' address only in unicast; in the other casting mode both store "0". With no
                ' selection, conn_method keeps its loaded value.
                Select Case cmbConnMethod.SelectedIndex
                    Case 0
                        detail_list("conn_method") = "0"
                    Case 1 ' Multicast IP
                        If cmbCastingMode.SelectedIndex = 0 Then ' multicast
                            detail_list("conn_method") = "M"
                            detail_list("hostname_mul") = hostname_mul
                        Else ' unicast
                            detail_list("conn_method") = "0"
                        End If
                    Case 2
                        detail_list("conn_method") = "1"
                    Case 3
                        If cmbCastingMode.SelectedIndex = 0 Then ' multicast
                            detail_list("conn_method") = "0"
                        Else ' unicast
                            detail_list("conn_method") = "2"
                            detail_list("conn_txip") = txtTXIP.Text.Trim
                        End If
                    Case 4 ' direct connection
                        detail_list("conn_method") = "direct"
                End Select
            End If

            ' Channel selection is saved for receivers only.
            detail_list("ch_select") = txtCh_Select.Text.Trim
        End If

        ' Index 0 is enabled; the "no_" flags below are stored inverted.
        If cmbVideoWall.SelectedIndex = 0 Then
            detail_list("en_video_wall") = "y"
        Else
            detail_list("en_video_wall") = "n"
        End If

        If cmbUSBoIP.SelectedIndex = 0 Then
            detail_list("no_usb") = "n"
        Else
            detail_list("no_usb") = "y"
        End If

        If cmbSoIP.SelectedIndex = 0 Then
            detail_list("no_soip") = "n"
        Else
            detail_list("no_soip") = "y"
        End If

        If cmbSoIPType.SelectedIndex = 0 Then
            detail_list("soip_type2") = "n"
        Else
            detail_list("soip_type2") = "y"
        End If

        ' Puts back the "-8n1" suffix that Load stripped. When no rate is selected, the loaded
        ' value stays.
        If cmbBaudrate.SelectedIndex >= 0 Then
            detail_list("s0_baudrate") = cmbBaudrate.Text + "-8n1"
        End If

        ' bFactory stays False here, so the caller treats this OK as a save.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves detail_list as Load built it; the caller should ignore it on Cancel.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
