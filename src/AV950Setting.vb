' Finds networked units, shows them in two grids and lets the user change and save their settings.
' Three background threads share dev_list, which maps an IP string to a device object. udp_server
' reads multicast announcements and udp_bonjour sends mDNS queries and multicast probes, and both
' add unseen IPs at Status 1. pooling_timer runs once a second and moves each device through its
' Status codes: it queues t_load_device on the pool, shows loaded rows, and drops units that stop
' announcing. A save or a detail edit queues work that writes settings and reboots the unit, which
' then announces again and is reloaded.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class AV950Setting
    ''' <summary>
    ''' When False, put_setting_list never collects a changed gateway address.
    ''' </summary>
    Const show_gatewayip As Boolean = True
    ''' <summary>
    ''' Set by FormClosing and checked by every loop and by show_device, so background threads
    ''' finish their current pass and stop.
    ''' </summary>
    Dim b_stop As Boolean = False
    Dim t_udp_server As Thread
    Dim t_udp_bonjour As Thread
    Dim t_pooling As Thread
    ''' <summary>
    ''' Maps an IP string to its device and is sorted by that string, so index order is text order,
    ''' not numeric order. Threads change it only while holding its lock, but UI handlers read it
    ''' without the lock.
    ''' </summary>
    Dim dev_list As New SortedList
    ''' <summary>
    ''' Filled by put_setting_list with one SortedList of changed keys per IP. save_btn_Click drains
    ''' it and clears it, which matters because Add throws on a duplicate IP.
    ''' </summary>
    Dim setting_list As New SortedList
    ''' <summary>
    ''' Set by t_save_device when ip_mode was written. pooling_timer then ends the process once
    ''' every device has settled.
    ''' </summary>
    Dim b_end As Boolean = False
    ''' <summary>
    ''' Becomes True only when udp_bonjour's mDNS socket has bound and joined 224.0.0.251. While it
    ''' is False, udp_bonjour sends only probes.
    ''' </summary>
    Dim b_bonjour As Boolean
    ''' <summary>
    ''' Parsed from the constructor's selected_net. Only IsSameSubnet reads it, and it stays Nothing
    ''' when no IP was passed.
    ''' </summary>
    Public SubnetMask As System.Net.IPAddress
    ''' <summary>
    ''' The interface that every socket binds or joins on. When it is Nothing, udp_server and
    ''' udp_bonjour return at once and no device is ever found.
    ''' </summary>
    Public ipLocalEndPoint As System.Net.IPEndPoint
    Dim showed_n As Integer
    Dim tshowed_n As Integer
    Dim rshowed_n As Integer
    Dim t_all_width As Integer
    Dim r_all_width As Integer
    ''' <summary>
    ''' The height in pixels of every cell label made by new_label, and the height against which the
    ''' helpers centre their inner controls.
    ''' </summary>
    Const _table_height As Integer = 35
    Const _table_top_dif As Integer = 55
    Const _table_left_dif As Integer = 30
    Const READ_SEC As Integer = 150
    ''' <summary>
    ''' Given to Thread.Sleep, so the wait between a write or reset and the reboot call is 300 ms.
    ''' </summary>
    Const SAVE_SEC As Integer = 300
    Dim system_color As System.Drawing.Color = System.Drawing.Color.FromArgb(212, 208, 200)
    Dim row_color(2) As System.Drawing.Color
    Dim tcell_name(15, 2) As String
    Dim rcell_name(15, 2) As String
    ''' <summary>
    ''' Reset by each probe send in udp_bonjour and counted up by udp_server. read_timer shows it
    ''' next to bonjourCount.
    ''' </summary>
    Dim udpnodeCount As Integer
    Dim bonjourCount As Integer
    ''' <summary>
    ''' The Tag (IP) of the row last right-clicked. mnuCell_ItemClicked uses it after the menu
    ''' closes.
    ''' </summary>
    Dim MenuSelectedIP As String

    ''' <summary>
    ''' The one-argument signature that set_button, set_status, set_n, show_device and remove_device
    ''' use to re-enter themselves on the UI thread through Invoke.
    ''' </summary>
    Private Delegate Sub UpdateUICallBack(ByVal data As Object)

    ''' <summary>
    ''' Keeps the last five characters and drops their dots. For example, text ending "12.34" gives
    ''' "1234", and text shorter than five characters is returned unchanged.
    ''' </summary>
    Private Function multicastip_to_ch(ByVal multicast_ip As String) As String
        Dim re As String = ""
        If multicast_ip.Length >= 5 Then
            re = Mid(multicast_ip, multicast_ip.Length - 4, 5).Replace(".", "")
        Else
            re = multicast_ip
        End If
        Return re
    End Function
    ''' <summary>
    ''' Both arguments are optional, but selected_net is parsed only when selected_ip is given, so
    ''' the two must be passed together.
    ''' </summary>
    Public Sub New(Optional ByVal selected_ip As String = Nothing, Optional ByVal selected_net As String = Nothing)

        ' 設計工具需要此呼叫。
        InitializeComponent()
        ' CheckBonjour.INIT decides whether the read-only save button and Button1 are shown.
        ' t_save_device also reads it to write both stores.
        If CheckBonjour.INIT Then
            savero_btn.Visible = True
            Button1.Visible = True
        Else
            savero_btn.Visible = False
            Button1.Visible = False
        End If
        ' With an IP, the endpoint uses port 0 because it only names the interface; the title
        ' shows the IP. Without one, discovery stays off.
        If selected_ip IsNot Nothing Then
            SubnetMask = System.Net.IPAddress.Parse(selected_net)
            ipLocalEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Parse(selected_ip), 0)
            Me.Text &= " - " + selected_ip
        Else
            ipLocalEndPoint = Nothing
        End If
        ' This limit applies to the whole process pool, which runs every t_load_device,
        ' t_save_device and t_reset_device.
        ThreadPool.SetMaxThreads(20, 20)

        showed_n = 0
        tshowed_n = 0
        rshowed_n = 0
        ' Column table rows hold name, header text and width, with the width stored as a string.
        ' 15 of the 16 rows are filled.
        Dim j As Integer = 0
        tcell_name(j, 0) = "type"
        tcell_name(j, 1) = "Type"
        tcell_name(j, 2) = 35
        j += 1
        tcell_name(j, 0) = "mac"
        tcell_name(j, 1) = "Mac"
        tcell_name(j, 2) = 100
        j += 1
        tcell_name(j, 0) = "dip"
        tcell_name(j, 1) = "Dip"
        tcell_name(j, 2) = 40
        j += 1
        tcell_name(j, 0) = "ver"
        tcell_name(j, 1) = "Ver"
        tcell_name(j, 2) = 55
        j += 1
        tcell_name(j, 0) = "sendmode"
        tcell_name(j, 1) = "Casting Mode"
        tcell_name(j, 2) = 95
        j += 1
        tcell_name(j, 0) = "ipmode"
        tcell_name(j, 1) = "IP Mode"
        tcell_name(j, 2) = 70
        j += 1
        tcell_name(j, 0) = "ip"
        tcell_name(j, 1) = "IP Addr"
        tcell_name(j, 2) = 115
        j += 1
        tcell_name(j, 0) = "mask"
        tcell_name(j, 1) = "Net Mask"
        tcell_name(j, 2) = 115
        j += 1
        tcell_name(j, 0) = "gatewayip"
        tcell_name(j, 1) = "Gateway IP"
        tcell_name(j, 2) = 115
        j += 1
        tcell_name(j, 0) = "nousb"
        tcell_name(j, 1) = "USB off"
        tcell_name(j, 2) = 60
        j += 1
        tcell_name(j, 0) = "baudrate"
        tcell_name(j, 1) = "Baudrate"
        tcell_name(j, 2) = 70
        j += 1
        tcell_name(j, 0) = "soip_type2"
        tcell_name(j, 1) = "Soip Type2"
        tcell_name(j, 2) = 50
        j += 1
        tcell_name(j, 0) = "ch_select"
        tcell_name(j, 1) = "Connected Tx"
        tcell_name(j, 2) = 115
        j += 1
        tcell_name(j, 0) = "detail"
        tcell_name(j, 1) = "Detail"
        tcell_name(j, 2) = 80
        j += 1
        tcell_name(j, 0) = "reset"
        tcell_name(j, 1) = "Factory Default"
        tcell_name(j, 2) = 50
        t_all_width = 0
        'r
        j = 0
        rcell_name(j, 0) = "type"
        rcell_name(j, 1) = "Type"
        rcell_name(j, 2) = 35
        j += 1
        rcell_name(j, 0) = "mac"
        rcell_name(j, 1) = "Mac"
        rcell_name(j, 2) = 100
        j += 1
        rcell_name(j, 0) = "dip"
        rcell_name(j, 1) = "Dip"
        rcell_name(j, 2) = 40
        j += 1
        rcell_name(j, 0) = "ver"
        rcell_name(j, 1) = "Ver"
        rcell_name(j, 2) = 55
        j += 1
        rcell_name(j, 0) = "sendmode"
        rcell_name(j, 1) = "Casting Mode"
        rcell_name(j, 2) = 95
        j += 1
        rcell_name(j, 0) = "ipmode"
        rcell_name(j, 1) = "IP Mode"
        rcell_name(j, 2) = 70
        j += 1
        rcell_name(j, 0) = "ip"
        rcell_name(j, 1) = "IP Addr"
        rcell_name(j, 2) = 115
        j += 1
        rcell_name(j, 0) = "mask"
        rcell_name(j, 1) = "Net Mask"
        rcell_name(j, 2) = 115
        j += 1
        rcell_name(j, 0) = "gatewayip"
        rcell_name(j, 1) = "Gateway IP"
        rcell_name(j, 2) = 115
        j += 1
        rcell_name(j, 0) = "nousb"
        rcell_name(j, 1) = "USB off"
        rcell_name(j, 2) = 60
        j += 1
        rcell_name(j, 0) = "baudrate"
        rcell_name(j, 1) = "Baudrate"
        rcell_name(j, 2) = 70
        j += 1
        rcell_name(j, 0) = "soip_type2"
        rcell_name(j, 1) = "Soip Type2"
        rcell_name(j, 2) = 50
        j += 1
        rcell_name(j, 0) = "ch_select"
        rcell_name(j, 1) = "Connected Tx"
        rcell_name(j, 2) = 115
        j += 1
        rcell_name(j, 0) = "detail"
        rcell_name(j, 1) = "Detail"
        rcell_name(j, 2) = 80
        j += 1
        rcell_name(j, 0) = "reset"
        rcell_name(j, 1) = "Factory Default"
        rcell_name(j, 2) = 50
        r_all_width = 0

        dgvTx.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        dgvRx.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        ' The grids sit 3 px under their captions, and the form is sized to hold the grid plus a
        ' 55 px margin. The width comes from the Rx grid's right edge plus 31 px.
        lblTransmitter.Top = _table_top_dif
        lblReceiver.Top = _table_top_dif
        dgvTx.Top = lblTransmitter.Top + lblTransmitter.Height + 3
        dgvRx.Top = lblTransmitter.Top + lblTransmitter.Height + 3
        btnPreview.Top = lblTransmitter.Top - 8
        Me.Height = dgvTx.Top + dgvTx.Height + _table_top_dif
        Me.Width = dgvRx.Left + dgvRx.Width + 31
        ' The width is clamped to the primary screen first, so the centring check below never
        ' gives a negative Left.
        If Me.Width > Screen.PrimaryScreen.Bounds.Width Then
            Me.Width = Screen.PrimaryScreen.Bounds.Width
        End If
        ' Centring divides as a Double, and the result is rounded when stored in the Integer Left.
        If Me.Left + Me.Width > Screen.PrimaryScreen.Bounds.Width Then
            Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        End If
        Me.BackColor = system_color
    End Sub

    ''' <summary>
    ''' Runs before the form goes away. Closing previews here keeps them from outliving the grids
    ''' they were filled from.
    ''' </summary>
    Private Sub AV950Setting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Set first, so loops that are still running see the stop flag before their thread is
        ' aborted.
        b_stop = True
        Try
            If frmPreview IsNot Nothing Then
                frmPreview.Close()
                frmPreview = Nothing
            End If
        Catch ex As Exception
        End Try
        ' The previews of one unit that ShowPreview opened.
        For Each f As Form In Me.OwnedForms
            f.Close()
        Next
        ' Each of the three threads is aborted only if it was created and is still running.
        ' udp_server and udp_bonjour end early when there is no endpoint.
        If t_udp_server IsNot Nothing Then
            If t_udp_server.IsAlive Then
                t_udp_server.Abort()
            End If
        End If
        If t_udp_bonjour IsNot Nothing Then
            If t_udp_bonjour.IsAlive Then
                t_udp_bonjour.Abort()
            End If
        End If
        If t_pooling IsNot Nothing Then
            If t_pooling.IsAlive Then
                t_pooling.Abort()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts the three worker threads once the form exists, so their Invoke calls have a window
    ''' handle to marshal onto.
    ''' </summary>
    Private Sub AV950Setting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Cleared before udp_bonjour starts, so that thread alone decides whether mDNS querying is
        ' used.
        b_bonjour = False
        t_udp_server = New Thread(AddressOf udp_server)
        t_udp_server.Start()
        t_udp_bonjour = New Thread(AddressOf udp_bonjour)
        t_udp_bonjour.Start()
        t_pooling = New Thread(AddressOf pooling_timer)
        t_pooling.Start()
    End Sub
    ''' <summary>
    ''' The state machine for every device. Status 1 is waiting, 2 is loading, 3 is loaded, 4 is
    ''' shown, 5 is being written, and 8, 9 and 10 mean the entry is dropped. The loop sleeps 1 s
    ''' between passes.
    ''' </summary>
    Private Sub pooling_timer()
        Dim i, j As Integer
        Dim del_c As Integer
        Do While Not b_stop
            i = 0
            del_c = 0
            ' The whole pass holds dev_list, so the receivers cannot insert while the indices are
            ' walked. j is the last index to visit. When an entry is removed, both i and j go back
            ' by one, so the entry that slides into slot i is not skipped. The Count check ends the
            ' pass if the list has become shorter than i.
            SyncLock dev_list
                j = dev_list.Count - 1
                Do While (i <= j)
                    If i >= dev_list.Count Then
                        Exit Do
                    End If
                    Dim d As device = dev_list.GetByIndex(i)
                    ' The row is shown or removed once the device lock is let go: the UI thread may
                    ' be waiting for that lock, and Invoke waits for the UI thread.
                    Dim b_show As Boolean = False
                    Dim b_gone As Boolean = False
                    SyncLock d
                        ' del_c counts entries that are neither waiting, loading, nor being
                        ' written while still online. Removed entries are counted too.
                        If (d.Status <> 1) And (d.Status <> 2) And Not (d.Status = 5 And d.Online = True) Then
                            del_c += 1
                        End If
                        ' Removing here happens on the thread that already holds dev_list, so the
                        ' nested lock is re-entered. The row itself was removed earlier by whoever
                        ' set 9 or 10.
                        If (d.Status = 9 Or d.Status = 8 Or d.Status = 10) Then
                            SyncLock dev_list
                                dev_list.Remove(d.Ip)
                            End SyncLock
                            j -= 1
                            i -= 1
                        ElseIf (d.Status = 1) Then
                            ' A new entry waits at least 0.5 s of DateAndTime.Timer before
                            ' loading. Status goes to 2 first, so the next pass cannot queue it a
                            ' second time.
                            If (DateAndTime.Timer - d.Time) > 0.5 Then
                                d.Status = 2
                                ThreadPool.QueueUserWorkItem(AddressOf t_load_device, d)
                            End If
                        ElseIf (d.Status = 3) Then
                            ' Status 4 is set while the device lock is held, so show_device runs
                            ' once per load even though the row is added after the lock is let go.
                            b_show = True
                            d.Status = 4
                        ElseIf (d.Status = 4 Or d.Status = 5) Then
                            Dim o_stat As Boolean = d.Online
                            If Not (d.Status = 5 And o_stat) Then
                                If (d.Ping_Times = 4) Then
                                    d.Ping_Times = 0
                                    If o_stat Then
                                        If d.Pooling_times = 4 Then
                                            'remove device at UI
                                            b_gone = True
                                            'set device status/online flag
                                            d.Status = 10
                                            d.Online = False
                                        Else
                                            d.Pooling_times += 1
                                        End If
                                    ElseIf d.Pooling_times = 0 Then
                                        'reset udp socket
                                        d.get_socket(True)
                                        ' An offline unit (after a save or reset) is reloaded only
                                        ' at a check where Pooling_times is 0, which holds after
                                        ' an announcement. Status 1 with a fresh Time sends it
                                        ' back through t_load_device.
                                        d.Status = 1
                                        d.Time = DateAndTime.Timer
                                    End If
                                Else
                                    d.Ping_Times += 1
                                End If
                            End If
                        End If
                    End SyncLock
                    If b_show Then
                        show_device(d)
                    ElseIf b_gone Then
                        remove_device(d.Ip)
                    End If
                    i += 1
                Loop
            End SyncLock
            ' For example, three shown devices give j = 2 and del_c = 3, so the status reads Ready
            ' and the buttons are enabled. An empty list gives j = -1 and del_c = 0: the status
            ' reads Ready, but the buttons are left as they are.
            If del_c = j + 1 Then
                set_status("Ready.")
                If (del_c > 0) Then
                    set_button(True)
                End If
                ' The process ends only after a save that changed ip_mode, and only once no device
                ' is still loading or being written.
                If b_end Then
                    Thread.Sleep(1000)
                    MsgBox("This program will end because you have changed the device ip. Please modify the computer's ip and re-run the program.")
                    End
                End If
            End If
            Thread.Sleep(1000)
        Loop
    End Sub
    Private Sub udp_server()
        If ipLocalEndPoint Is Nothing Then
            Exit Sub
        End If

        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

        Dim ip As IPAddress = IPAddress.Parse("225.1.0.0")
        Try
            ' ReuseAddress is set before Bind, as the option requires. A second instance that
            ' still fails to bind or join gets the one-instance message.
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            ' The socket binds to every local address, and the membership below picks the
            ' interface for the group.
            s.Bind(New IPEndPoint(IPAddress.Any, 3334))
            s.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, New MulticastOption(ip, ipLocalEndPoint.Address))
        Catch e As SocketException
            ' Any socket error here ends the whole process through End, so the form never runs
            ' without its listener.
            MsgBox("You can only execute one management program at the same time. This program will end.")
            End
        Catch e As Exception
            MsgBox("Can't open UDP socket. This program will end.")
            End
        End Try


        Do While Not b_stop
            ' New Byte(512) holds 513 bytes. The unused tail stays zero and decodes to NUL
            ' characters in datagram.
            Dim b As Byte() = New Byte(512) {}
            Dim r As New System.Net.IPEndPoint(IPAddress.Any, 0)
            Dim ip1 As String
            Dim sname, now_status, service_name As String
            Dim y As Integer
            Dim tmp_b As Boolean = True
            ' The 500 ms timeout makes ReceiveFrom throw when nothing arrives, so the loop checks
            ' b_stop about twice a second.
            s.ReceiveTimeout = 500
            Try
                s.ReceiveFrom(b, r)
            Catch e As Exception
                tmp_b = False
            End Try
            If tmp_b Then


                ip1 = r.Address.ToString()
                ' The datagram is decoded with code page 950. The text after "s_", up to 20
                ' characters and cut at the first NUL, becomes NowStatus; without "s_" it is empty.
                ' Without "ast" there is no name, and the datagram is skipped.
                Dim datagram As String = System.Text.Encoding.GetEncoding(950).GetString(b)
                y = datagram.IndexOf("s_")
                ' Mid starts at y + 1, the 1-based position of the s, so the kept text begins with
                ' "s_" itself. Mid(datagram, y + 1) in the same way keeps sname from "ast" on.
                now_status = If(y < 0, "", Trim(Mid(datagram, y + 1, 20)))
                y = now_status.IndexOf(vbNullChar)
                If y > -1 Then
                    now_status = Mid(now_status, 1, y)
                End If
                y = datagram.IndexOf("ast")
                sname = If(y < 0, "", Mid(datagram, y + 1))
                y = sname.IndexOf("-")
                ' y is the 0-based index of the first "-". When the next character is "g", the
                ' name is cut to y + 12 characters, and otherwise to y + 19. With "-" at index 3,
                ' that is 15 or 22 characters.
                If (y > 0) And ip1.Length > 0 Then
                    udpnodeCount += 1
                    If Mid(sname, y + 2, 1).Equals("g") Then
                        y += 12
                    Else
                        y += 19
                    End If
                    sname = Mid(sname, 1, y)
                    ' Takes "T" or "R" plus the tail of the trimmed name, as
                    ' get_servicename_by_realname shows.
                    service_name = get_servicename_by_realname(sname)
                    SyncLock dev_list
                        ' Only an unseen IP gets a new device at Status 1. An entry marked Del is
                        ' left alone.
                        If Not dev_list.ContainsKey(ip1) Then
                            Dim d As New device(ip1, Me.ipLocalEndPoint, True)
                            d.Status = 1
                            d.Ip = ip1
                            d.NowStatus = now_status
                            d.Real_name = sname
                            d.Service_name = service_name
                            d.Time = DateAndTime.Timer
                            d.Del = False
                            dev_list.Add(ip1, d)
                        ElseIf dev_list(ip1).Del Then
                        Else
                            ' Any other repeat counts as a heartbeat: clearing Pooling_times keeps
                            ' pooling_timer from dropping the unit, and NowStatus follows the
                            ' latest datagram.
                            dev_list(ip1).Pooling_times = 0

                            If Not dev_list(ip1).NowStatus.Equals(now_status) Then
                                dev_list(ip1).NowStatus = now_status
                            End If
                        End If
                    End SyncLock
                End If
            End If
        Loop
        Try
            s.Close()
        Catch e As Exception
        End Try
    End Sub
    Private Sub udp_bonjour()
        Dim udpclient1 As System.Net.Sockets.UdpClient = Nothing
        If Me.ipLocalEndPoint Is Nothing Then
            Exit Sub
        End If
        Dim mc_ip As System.Net.IPAddress = System.Net.IPAddress.Parse("224.0.0.251")
        Dim mc_ep As System.Net.IPEndPoint = New System.Net.IPEndPoint(mc_ip, 5353)

        Dim b_cnt As Integer
        Dim bc_name(16) As Byte
        Dim mdns_query(33) As Byte
        ' The probe socket binds to the chosen interface, so probes leave through it.
        Dim udpb As System.Net.Sockets.UdpClient = New System.Net.Sockets.UdpClient(Me.ipLocalEndPoint)
        Dim udp_ep As System.Net.IPEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Parse("225.1.0.0"), 3333)
        Dim n, a As Integer
        Dim probe(7) As Byte
        ' If binding to port 5353 or joining the group fails, b_bonjour stays False and the loop
        ' only probes.
        Try
            Dim udp_mcast As System.Net.IPEndPoint = New System.Net.IPEndPoint(Me.ipLocalEndPoint.Address, 5353)
            udpclient1 = New UdpClient
            udpclient1.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            udpclient1.Client.Bind(udp_mcast)
            udpclient1.JoinMulticastGroup(mc_ip, Me.ipLocalEndPoint.Address)
            b_bonjour = True
        Catch e As SocketException
        Catch e As Exception
        End Try
        ' The 17 bytes of " _http _tcp local" become DNS labels when each leading space is
        ' overwritten with a label length: 5 for _http, 4 for _tcp and 5 for local.
        System.Array.Copy(Encoding.Default.GetBytes(" _http _tcp local"), bc_name, 17)
        bc_name(0) = 5
        bc_name(6) = 4
        bc_name(11) = 5

        ' A 12-byte DNS header with ID 0, flags 0 and a question count of 1 in bytes 4 and 5, the
        ' count in big-endian order.
        mdns_query(0) = 0
        mdns_query(1) = 0
        mdns_query(2) = 0
        mdns_query(3) = 0
        mdns_query(4) = 0
        mdns_query(5) = 1
        mdns_query(6) = 0
        mdns_query(7) = 0
        mdns_query(8) = 0
        mdns_query(9) = 0
        mdns_query(10) = 0
        mdns_query(11) = 0


        ' The name goes at offset 12, and byte 29 ends it with the zero-length root label.
        System.Array.Copy(bc_name, 0, mdns_query, 12, 17)
        mdns_query(29) = 0
        mdns_query(30) = 0
        ' Bytes 30 and 31 give type 12 (PTR) and bytes 32 and 33 give class 1. That makes 34
        ' bytes, the length that Send uses.
        mdns_query(31) = 12
        mdns_query(32) = 0
        mdns_query(33) = 1

        System.Array.Clear(probe, 0, probe.Length)

        ' n chooses the step: 0 sends a probe with TTL 64, 1 sends a probe with TTL 1 and byte 6
        ' set to 128, and 2 runs mDNS. b_cnt = -1 means a fresh query is due.
        b_cnt = -1
        n = 2
        Thread.Sleep(1000)
        Do While Not b_stop
            ' Each probe step moves n on by one, clears the UDP count so read_timer shows answers
            ' to this probe, and then waits 3 s for udp_server to collect them.
            If n = 0 Then
                n += 1
                Try
                    probe(6) = 0
                    udpb.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive, 64)
                    udpb.Send(probe, 8, udp_ep)
                    udpnodeCount = 0
                Catch e As Exception
                End Try
                Thread.Sleep(3000)
                b_cnt = -1
            ElseIf n = 1 Then
                n += 1
                Try
                    probe(6) = 128
                    udpb.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive, 1)
                    udpb.Send(probe, 8, udp_ep)
                    udpnodeCount = 0
                Catch e As Exception
                End Try
                Thread.Sleep(3000)
                b_cnt = -1
            Else
                ' Starting a query round resets bonjourCount, so it counts only answers to this
                ' query.
                If b_bonjour Then
                    If (b_cnt = -1) Then
                        b_cnt = 0
                        bonjourCount = 0
                        udpclient1.Send(mdns_query, 34, mc_ep)
                    End If
                    ' Each poll waits 0.5 s. Six silent polls in a row, about 3 s, end the round;
                    ' if the round got no answer at all, n = 0 switches to probing.
                    If (udpclient1.Client.Poll(500000, SelectMode.SelectRead) = False) Then

                        b_cnt += 1
                        If (b_cnt >= 6) Then
                            b_cnt = -1
                            If (bonjourCount = 0) Then
                                n = 0
                            End If

                        End If
                    Else
                        Dim udp_r As New System.Net.IPEndPoint(IPAddress.Any, 0)
                        Dim answer As Byte() = udpclient1.Receive(udp_r)
                        ' An answer is kept only when it comes from another host and is at least
                        ' 120 bytes. The DNS header must read ID 0, flags 0x84 0x00 and an answer
                        ' count of 4, and bytes 13 to 17 must spell _http.
                        If udp_r.Address.Equals(Me.ipLocalEndPoint.Address) Then
                            'skip
                        ElseIf answer.Length < 120 Then
                            'skip
                        ElseIf answer(0) <> 0 Or answer(1) <> 0 Or answer(2) <> &H84 Or answer(3) <> 0 Or answer(6) <> 0 _
                            Or answer(7) <> 4 Then
                            'skip
                        ElseIf System.Text.Encoding.Default().GetString(answer, 13, 5) <> "_http" Then
                            'skip
                        Else
                            ' Byte 40 is read as a length from 23 to 31. The a − 8 bytes that
                            ' start 9 bytes after it become the name; a = 27, for instance, reads
                            ' offsets 49 to 67.
                            a = answer(40)
                            If a < 23 Or a > 31 Then
                                'skip
                            Else
                                Dim bn As String = System.Text.Encoding.Default().GetString(answer, 49, a - 8)
                                If Mid(bn, 1, 3) <> "ast" Then
                                    'skip
                                Else
                                    a = bn.IndexOf("-")
                                    Dim ip1 As String = udp_r.Address.ToString()

                                    If (a > 0) Then
                                        Dim sname As String = get_servicename_by_realname(bn)
                                        ' Each accepted answer resets the silence counter, so a
                                        ' busy network keeps one round open for longer than 3 s.
                                        b_cnt = 0
                                        bonjourCount += 1
                                        SyncLock dev_list
                                            If Not dev_list.ContainsKey(ip1) Then
                                                Dim d As New device(ip1, Me.ipLocalEndPoint, True)
                                                d.Status = 1
                                                d.Ip = ip1
                                                d.NowStatus = ""
                                                d.Real_name = bn
                                                d.Service_name = sname
                                                d.Time = DateAndTime.Timer
                                                d.Del = False
                                                dev_list.Add(ip1, d)
                                            ElseIf dev_list(ip1).Del Then
                                            Else
                                                dev_list(ip1).Pooling_times = 0
                                            End If
                                        End SyncLock
                                    End If
                                End If
                            End If

                        End If
                    End If
                Else
                    ' Without a working mDNS socket the loop keeps cycling 0, 1, 2 and back to 0,
                    ' which is a probe every 3 s with alternating TTL.
                    n = 0
                End If
            End If
        Loop
        ' The sockets are closed only on a normal loop exit. An abort from FormClosing skips this.
        Try
            udpb.Close()
            If udpclient1 IsNot Nothing Then
                udpclient1.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sends the same PTR query every 3 s on idle, polling in 10 ms steps, and registers answers
    ''' with the same filters as udp_bonjour. It returns at once if the mDNS socket cannot be set
    ''' up.
    ''' </summary>
    Private Sub bonjour_server()
        If Me.ipLocalEndPoint Is Nothing Then
            Exit Sub
        End If
        Dim ms As System.Net.Sockets.UdpClient
        Dim mc_ip As System.Net.IPAddress = System.Net.IPAddress.Parse("224.0.0.251")
        Dim mc_ep As System.Net.IPEndPoint = New System.Net.IPEndPoint(mc_ip, 5353)
        Dim timerStart As Double
        Dim ct As Double
        Dim b_buf(33) As Byte

        b_buf(0) = 0
        b_buf(1) = 0
        b_buf(2) = 0
        b_buf(3) = 0
        b_buf(4) = 0
        b_buf(5) = 1
        b_buf(6) = 0
        b_buf(7) = 0
        b_buf(8) = 0
        b_buf(9) = 0
        b_buf(10) = 0
        b_buf(11) = 0
        ' The labels are written with explicit length bytes at offsets 12, 18 and 23, which gives
        ' the same 34-byte query as udp_bonjour's.
        b_buf(12) = 5

        System.Array.Copy(System.Text.Encoding.Default.GetBytes("_http"), 0, b_buf, 13, 5)
        b_buf(18) = 4
        System.Array.Copy(System.Text.Encoding.Default.GetBytes("_tcp"), 0, b_buf, 19, 4)
        b_buf(23) = 5
        System.Array.Copy(System.Text.Encoding.Default.GetBytes("local"), 0, b_buf, 24, 5)
        b_buf(29) = 0
        b_buf(30) = 0
        b_buf(31) = 12
        b_buf(32) = 0
        b_buf(33) = 1

        Try
            Dim udp_mcast As System.Net.IPEndPoint = New System.Net.IPEndPoint(Me.ipLocalEndPoint.Address, 5353)

            ms = New System.Net.Sockets.UdpClient()
            ms.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            ms.Client.Bind(udp_mcast)
            ms.JoinMulticastGroup(mc_ip, Me.ipLocalEndPoint.Address)
        Catch e As SocketException
            Exit Sub
        Catch e As Exception
            Exit Sub
        End Try
        b_bonjour = True
        timerStart = DateAndTime.Timer
        ms.Send(b_buf, 34, mc_ep)
        Do While Not b_stop
            ' An idle poll of 10 ms keeps the resend close to every 3 s by DateAndTime.Timer.
            If (ms.Client.Poll(10000, SelectMode.SelectRead) = False) Then
                ct = DateAndTime.Timer

                If (ct - timerStart >= 3) Then
                    timerStart = ct
                    ms.Send(b_buf, 34, mc_ep)
                End If
            Else


                Dim mcast_ep As System.Net.IPEndPoint = New System.Net.IPEndPoint(IPAddress.Any, 0)
                Dim ms_packet As Byte() = ms.Receive(mcast_ep)
                If mcast_ep.Address.Equals(Me.ipLocalEndPoint.Address) Then
                    'skip
                ElseIf ms_packet.Length < 120 Then
                    'skip
                ElseIf ms_packet(0) <> 0 Or ms_packet(1) <> 0 Or ms_packet(2) <> &H84 Or ms_packet(3) <> 0 Or ms_packet(6) <> 0 _
                    Or ms_packet(7) <> 4 Then
                    'skip
                Else
                    ' The same length check and name cut as udp_bonjour. This variant neither
                    ' checks for _http nor counts answers.
                    Dim a As Integer = ms_packet(40)
                    If a < 23 Or a > 31 Then
                        'skip
                    Else
                        Dim bn As String = System.Text.Encoding.Default().GetString(ms_packet, 49, a - 8)
                        If Mid(bn, 1, 3) <> "ast" Then
                            'skip
                        Else
                            a = bn.IndexOf("-")
                            Dim ip1 As String = mcast_ep.Address.ToString()
                            If (a > 0) Then
                                Dim sname As String = get_servicename_by_realname(bn)
                                SyncLock dev_list
                                    If Not dev_list.ContainsKey(ip1) Then
                                        Dim d As New device(ip1, Me.ipLocalEndPoint, True)
                                        d.Status = 1
                                        d.Ip = ip1
                                        d.NowStatus = ""
                                        d.Real_name = bn
                                        d.Service_name = sname
                                        d.Time = DateAndTime.Timer
                                        d.Del = False
                                        dev_list.Add(ip1, d)
                                    ElseIf dev_list(ip1).Del Then
                                    Else
                                        dev_list(ip1).Pooling_times = 0
                                    End If
                                End SyncLock
                            End If

                        End If
                    End If
                End If
            End If
        Loop
    End Sub
    Private Sub igmp_server()

    End Sub

    Private Sub igmp_client()

    End Sub
    ''' <summary>
    ''' Rewrites the eight cells of an IP's existing row in place. It runs on the caller's thread,
    ''' and ShowDetail calls it on the UI thread.
    ''' </summary>
    Private Sub update_device(ByVal ip As String)
        Dim d As device
        Dim i As Integer = 0
        Dim o As DataGridViewRow = Nothing
        Dim cell_text(9) As String


        ' Contains on a SortedList tests the key, so this is the same as ContainsKey(ip).
        If dev_list.Contains(ip) Then
            d = dev_list(ip)
            ' A device without details shows only its IP and version. The other cells are blanked.
            If Not d.Valid Then
                cell_text(0) = ""
                cell_text(1) = d.Ip
                cell_text(2) = ""
                cell_text(3) = ""
                cell_text(4) = ""
                cell_text(5) = ""
                cell_text(6) = d.Version
                cell_text(7) = ""
            Else
                cell_text(0) = d.detail_list("custom_name")
                cell_text(1) = d.Ip
                cell_text(2) = IIf(d.detail_list("multicast_on") = "y", "Multicast", "Unicast")
                cell_text(3) = IIf(d.detail_list("en_video_wall") = "y", "Y", "N")
                ' The USB column shows Y when no_usb is "n", so Y means USB is on.
                cell_text(4) = IIf(d.detail_list("no_usb") = "n", "Y", "N")
                ' For example, soip_type2 "n" and s0_baudrate "115200-8n1" give "Type1,
                ' 115200bps". With no_soip set to anything but "n", the cell is "N".
                If d.detail_list("no_soip") = "n" Then
                    cell_text(5) = IIf(d.detail_list("soip_type2") = "n", "Type1", "Type2")
                    cell_text(5) &= ", " & d.detail_list("s0_baudrate").Replace("-8n1", "")
                    cell_text(5) &= "bps"
                Else
                    cell_text(5) = "N"
                End If
                cell_text(6) = d.Version
                ' Removing the colons shortens the 17-character MAC to 12 characters.
                cell_text(7) = d.detail_list("ethaddr").Replace(":", "")
            End If
            ' Mode chooses the grid, and the row is matched by its Tag, the IP that show_device
            ' stored.
            If d.Mode = MODE_HOST Then
                Do While i <= (dgvTx.Rows.Count - 1)
                    If ip.Equals(dgvTx.Rows(i).Tag) Then
                        o = dgvTx.Rows(i)
                        Exit Do
                    End If
                    i += 1
                Loop
            Else
                Do While i <= (dgvRx.Rows.Count - 1)
                    If ip.Equals(dgvRx.Rows(i).Tag) Then
                        o = dgvRx.Rows(i)
                        Exit Do
                    End If
                    i += 1
                Loop
            End If

            ' Nothing changes when the row is gone, for example after remove_device during a save.
            If o IsNot Nothing Then
                o.Cells(0).Value = cell_text(0)
                o.Cells(1).Value = cell_text(1)
                o.Cells(2).Value = cell_text(2)
                o.Cells(3).Value = cell_text(3)
                o.Cells(4).Value = cell_text(4)
                o.Cells(5).Value = cell_text(5)
                o.Cells(6).Value = cell_text(6)
                o.Cells(7).Value = cell_text(7)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a row for a freshly loaded device. Invoke blocks, so pooling_timer waits here until the
    ''' UI thread has added the row, before its next pass.
    ''' </summary>
    Private Sub show_device(ByVal d As Object)
        ' Checked before Invoke, so a pooling pass that is still running does not wait on a form
        ' that is closing.
        If b_stop Then
            Exit Sub
        End If
        ' Off the UI thread the method re-enters itself through Invoke with the same argument, and
        ' the else branch then does the work.
        If Me.InvokeRequired Then
            Dim d1 As New UpdateUICallBack(AddressOf show_device)
            Me.Invoke(d1, New Object() {d})
        Else
            Dim dev As device = CType(d, device)
            Dim o As Integer = 0
            Dim cell_text(9) As String

            If Not dev.Valid Then
                cell_text(0) = ""
                cell_text(1) = dev.Ip
                cell_text(2) = ""
                cell_text(3) = ""
                cell_text(4) = ""
                cell_text(5) = ""
                cell_text(6) = dev.Version
                cell_text(7) = ""
            Else
                cell_text(0) = dev.detail_list("custom_name")
                cell_text(1) = dev.Ip
                cell_text(2) = IIf(dev.detail_list("multicast_on") = "y", "Multicast", "Unicast")
                cell_text(3) = IIf(dev.detail_list("en_video_wall") = "y", "Y", "N")
                cell_text(4) = IIf(dev.detail_list("no_usb") = "n", "Y", "N")
                If dev.detail_list("no_soip") = "n" Then
                    cell_text(5) = IIf(dev.detail_list("soip_type2") = "n", "Type1", "Type2")
                    cell_text(5) &= ", " & dev.detail_list("s0_baudrate").Replace("-8n1", "")
                    cell_text(5) &= "bps"
                Else
                    cell_text(5) = "N"
                End If
                cell_text(6) = dev.Version
                cell_text(7) = dev.detail_list("ethaddr").Replace(":", "")
            End If

            ' Transmitters (MODE_HOST) go to dgvTx and every other mode to dgvRx. The IP is also
            ' appended to TextBox1.
            If dev.Mode = MODE_HOST Then
                tshowed_n += 1
                TextBox1.Text &= dev.Ip + vbCrLf
                o = dgvTx.Rows.Add(New Object() {cell_text(0), cell_text(1), cell_text(2), cell_text(3), cell_text(4), cell_text(5), cell_text(6), cell_text(7)})
                ' Tag holds the IP and is the only key that update_device, remove_device, the
                ' menus and the preview use to find this row.
                dgvTx.Rows(o).Tag = dev.Ip
                ' The "Valid" mark on cell 0 is read by CellFormatting to decide whether the row
                ' gets the double-click tooltip.
                If dev.Valid Then
                    dgvTx.Rows(o).Cells(0).Tag = "Valid"
                Else
                    dgvTx.Rows(o).Cells(0).Tag = ""
                End If
                lblTransmitter.Text = "Transmitter: " & dgvTx.Rows.Count.ToString()
                ' The row index is handed to the shared preview so its snapshot order can follow
                ' the Tx grid.
                Me.AddPreview(dev, o)
            Else
                rshowed_n += 1
                TextBox1.Text &= dev.Ip + vbCrLf
                o = dgvRx.Rows.Add(New Object() {cell_text(0), cell_text(1), cell_text(2), cell_text(3), cell_text(4), cell_text(5), cell_text(6), cell_text(7)})
                dgvRx.Rows(o).Tag = dev.Ip
                If dev.Valid Then
                    dgvRx.Rows(o).Cells(0).Tag = "Valid"
                Else
                    dgvRx.Rows(o).Cells(0).Tag = ""
                End If
                lblReceiver.Text = "Receiver: " & dgvRx.Rows.Count.ToString()
            End If
            ' showed_n counts every add here, while remove_device resets it from the row counts.
            showed_n += 1
            set_n(showed_n)
        End If
    End Sub
    ''' <summary>
    ''' Removes the row tagged with the IP from whichever grid holds it, on the UI thread, and
    ''' refreshes the counters. save_btn_Click and ShowDetail call it before a device reboots.
    ''' </summary>
    Private Sub remove_device(ByVal n As Object)
        If Me.InvokeRequired Then
            Dim d1 As New UpdateUICallBack(AddressOf remove_device)
            Me.Invoke(d1, New Object() {n})
        Else
            Dim ip As String = n
            Dim b_found As Boolean = False
            Dim i As Integer = 0
            Do While i <= (dgvTx.Rows.Count - 1)
                If ip.Equals(dgvTx.Rows(i).Tag) Then
                    dgvTx.Rows.RemoveAt(i)
                    ' Only transmitter rows have a snapshot in the shared preview, so only they
                    ' are removed from it.
                    RemovePreview(ip)
                    b_found = True
                    Exit Do
                End If
                i += 1
            Loop
            i = 0
            Do While i <= (dgvRx.Rows.Count - 1)
                If ip.Equals(dgvRx.Rows(i).Tag) Then
                    dgvRx.Rows.RemoveAt(i)
                    b_found = True
                    Exit Do
                End If
                i += 1
            Loop

            If b_found Then
                lblTransmitter.Text = "Transmitter: " & dgvTx.Rows.Count.ToString()
                lblReceiver.Text = "Receiver: " & dgvRx.Rows.Count.ToString()
                ' The total is rebuilt from both grids, so it cannot drift from the rows that are
                ' shown.
                showed_n = (dgvTx.Rows.Count + dgvRx.Rows.Count)
                set_n(showed_n)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Marks a field as changed. Each edit control is named "&lt;base&gt;_&lt;item&gt;", where the
    ''' base is the device IP, and sits inside a label named "&lt;name&gt;_lbl" on the container
    ''' named base.
    ''' </summary>
    Private Sub text_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim t As TextBox = CType(sender, TextBox)
        ' The base is the text before the first "_". An IP has no underscore, so the base of
        ' "<ip>_mask" is the whole IP.
        Dim base_name As String = Split(t.Name, "_")(0)
        Dim s As String

        s = t.Text
        ' Tag holds the text the box was created with, so typing back the old value clears the
        ' grey highlight.
        If Not s.Equals(t.Tag) Then
            Me.Controls(base_name).Controls(t.Name & "_lbl").BackColor = Color.DimGray
        Else
            Me.Controls(base_name).Controls(t.Name & "_lbl").BackColor = Me.Controls(base_name).BackColor
        End If
    End Sub
    ''' <summary>
    ''' A checked box greys its label and an unchecked box restores the container's colour. Unlike
    ''' text boxes, it has no original value to compare with.
    ''' </summary>
    Private Sub chk_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim chk As CheckBox = sender
        Dim base_name As String = Split(chk.Name, "_")(0)

        If chk.Checked Then
            Me.Controls(base_name).Controls(chk.Name & "_lbl").BackColor = Color.DimGray
        Else
            Me.Controls(base_name).Controls(chk.Name & "_lbl").BackColor = Me.Controls(base_name).BackColor
        End If
    End Sub
    ''' <summary>
    ''' Keeps related combos in step, then greys the label when the choice differs from the value
    ''' the combo was created with.
    ''' </summary>
    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim combo As ComboBox = sender
        Dim ar1 As String() = Split(combo.Name, "_")
        Dim base_name As String = ar1(0)
        Dim item_name As String = ar1(1)
        ' Only the second and third parts join, so "<ip>_soip_type2" gives the item soip_type2.
        If ar1.Length > 2 Then
            item_name &= "_" & ar1(2)
        End If
        Dim item_value As String = combo.SelectedItem

        ' Static empties the IP and mask boxes for typing. Autoip fills them from the device's
        ' Autoip values and locks them.
        If item_name = "ipmode" Then
            If item_value = "static" Then
                CType(Me.Controls(base_name).Controls(base_name & "_ip_lbl").Controls(base_name & "_ip"), TextBox).ReadOnly = False
                Me.Controls(base_name).Controls(base_name & "_ip_lbl").Controls(base_name & "_ip").Text = ""
                CType(Me.Controls(base_name).Controls(base_name & "_mask_lbl").Controls(base_name & "_mask"), TextBox).ReadOnly = False
                Me.Controls(base_name).Controls(base_name & "_mask_lbl").Controls(base_name & "_mask").Text = ""
            ElseIf item_value = "autoip" Then
                CType(Me.Controls(base_name).Controls(base_name & "_ip_lbl").Controls(base_name & "_ip"), TextBox).ReadOnly = True

                Me.Controls(base_name).Controls(base_name & "_ip_lbl").Controls(base_name & "_ip").Text = dev_list(base_name).Autoip_ip
                CType(Me.Controls(base_name).Controls(base_name & "_mask_lbl").Controls(base_name & "_mask"), TextBox).ReadOnly = True
                Me.Controls(base_name).Controls(base_name & "_mask_lbl").Controls(base_name & "_mask").Text = dev_list(base_name).Autoip_mask
            End If
        ElseIf item_name = "videowall" Then
            If CType(Me.Controls(base_name).Controls(base_name & "_videowall_lbl").Controls(base_name & "_videowall"), ComboBox).SelectedIndex = 0 Then
                CType(Me.Controls(base_name).Controls(base_name & "_sendmode_lbl").Controls(base_name & "_sendmode"), ComboBox).SelectedIndex = 0
            End If
        ElseIf item_name = "sendmode" Then
            If CType(Me.Controls(base_name).Controls(base_name & "_sendmode_lbl").Controls(base_name & "_sendmode"), ComboBox).SelectedIndex = 1 Then
                CType(Me.Controls(base_name).Controls(base_name & "_videowall_lbl").Controls(base_name & "_videowall"), ComboBox).SelectedIndex = 1
                If dev_list.ContainsKey(base_name) Then
                    If Not dev_list(base_name).Version.Contains("A1.") Then
                        Me.Controls(base_name).Controls(base_name & "_gatewayip_lbl").Controls(base_name & "_gatewayip").Enabled = True
                    Else
                        Me.Controls(base_name).Controls(base_name & "_gatewayip_lbl").Controls(base_name & "_gatewayip").Enabled = False
                    End If
                Else
                    Me.Controls(base_name).Controls(base_name & "_gatewayip_lbl").Controls(base_name & "_gatewayip").Enabled = False
                End If
            ElseIf CType(Me.Controls(base_name).Controls(base_name & "_sendmode_lbl").Controls(base_name & "_sendmode"), ComboBox).SelectedIndex = 0 Then
                Me.Controls(base_name).Controls(base_name & "_gatewayip_lbl").Controls(base_name & "_gatewayip").Enabled = False
            End If
        End If

        ' Tag was set from the item selected at creation, so the comparison is against the first
        ' shown value.
        If Not (item_value.Equals(combo.Tag)) Then
            Me.Controls(base_name).Controls(base_name & "_" & item_name & "_lbl").BackColor = Color.DimGray
        Else
            Me.Controls(base_name).Controls(base_name & "_" & item_name & "_lbl").BackColor = Me.Controls(base_name).BackColor
        End If
    End Sub
    ''' <summary>
    ''' Runs on Leave for boxes made with check_digit. Any non-empty text without a dot must be four
    ''' digits whose last two are at most 24.
    ''' </summary>
    Private Sub text_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim t As TextBox = CType(sender, TextBox)
        Dim s As String = t.Text
        Dim n As String = t.Name
        Dim msg As String = ""

        ' The names become the labels Ch_Select or Group-Id in the message, and other names are
        ' shown as they are.
        If Microsoft.VisualBasic.Right(n, 10).Equals("_ch_select") Then
            n = "Ch_Select"
        ElseIf Microsoft.VisualBasic.Right(n, 6).Equals("_group") Then
            n = "Group-Id"
        End If
        ' For example, "0312" passes, "0325" fails the 24 limit, and "12a4" fails the digit check.
        ' Text with a dot is not checked.
        If s.Length > 0 And Not s.Contains(".") Then
            If (s.Length <> 4) Or Not IsNumeric(s) Then
                msg = n & " must be numeral with 4 digits"
            ElseIf Convert.ToInt32(Microsoft.VisualBasic.Right(s, 2)) > 24 Then
                msg = "The last 2 digits in the " & n & " must be less than 25"
            End If
        End If
        If msg.Length > 0 Then
            MsgBox(msg)
            ' Focus goes back to the box, so the user must fix it before moving on.
            t.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Builds a bordered label cell that holds a centred TextBox and returns the label, so callers
    ''' place cells without touching the box.
    ''' </summary>
    Private Function new_textbox(ByVal name As String, ByVal text As String, _
                                ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, _
                                Optional ByVal enabled As Boolean = True, Optional ByVal check_digit As Boolean = False) As Label

        Dim label As Label = new_label(name & "_lbl", "", left, top, width, True)
        Dim tb As New TextBox
        tb.Name = name
        tb.Text = text
        ' The box is 15 px narrower than its cell. A read-only box stands for a disabled field, so
        ' its text can still be selected.
        tb.Width = width - 15
        tb.ReadOnly = Not (enabled)

        ' The starting text is stored in Tag so text_TextChanged can tell an edit from a return to
        ' the original value.
        tb.Tag = text
        tb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        AddHandler tb.TextChanged, AddressOf Me.text_TextChanged
        If check_digit Then
            AddHandler tb.Leave, AddressOf Me.text_Leave
        End If

        label.Controls.Add(tb)
        ' With width 115, the box is 100 wide and Left is (115 − 100) / 2 = 7.5, which stores as 8
        ' after rounding.
        label.Controls.Item(name).Left = (label.Width - tb.Width) / 2
        label.Controls.Item(name).Top = (label.Height - tb.Height) / 2 - 1

        Return label


    End Function
    ''' <summary>
    ''' Builds a bordered cell around a drop-down list. sel must be a valid index into value, or
    ''' SelectedIndex throws.
    ''' </summary>
    Private Function new_combobox(ByVal name As String, ByVal value As String(), ByVal sel As Integer, _
                                ByVal left As Integer, ByVal top As Integer, ByVal width As Integer) As Label
        Dim label As Label = new_label(name & "_lbl", "", left, top, width, True)
        Dim cb As New System.Windows.Forms.ComboBox
        cb.Name = name
        Dim i As Integer
        For i = 0 To value.Length - 1
            cb.Items.Add(value(i))
        Next
        ' The selection is made before the handler is attached, so building the cell does not run
        ' ComboBox_SelectedIndexChanged before the cell has a container.
        cb.SelectedIndex = sel
        ' The combo takes 80% of the cell, so a width of 70 gives 56.
        cb.Width = width * 0.8
        cb.DropDownStyle = ComboBoxStyle.DropDownList
        cb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        AddHandler cb.SelectedIndexChanged, AddressOf Me.ComboBox_SelectedIndexChanged
        ' Tag is set to the initial item, which is what ComboBox_SelectedIndexChanged compares
        ' against.
        cb.Tag = value(sel)

        label.Controls.Add(cb)
        label.Controls.Item(name).Left = (label.Width - cb.Width) / 2
        label.Controls.Item(name).Top = (label.Height - cb.Height) / 2 - 2
        Return label
    End Function

    ''' <summary>
    ''' Centres a button at 70% of the cell width inside a bordered label. No click handler is
    ''' attached here.
    ''' </summary>
    Private Function new_button(ByVal name As String, ByVal text As String, _
                                ByVal left As Integer, ByVal top As Integer, ByVal width As Integer) As Label
        Dim label As Label = new_label(name & "_lbl", "", left, top, width, True)
        Dim btn As New Button
        btn.Name = name
        btn.Text = text
        btn.Width = width * 0.7

        label.Controls.Add(btn)
        label.Controls.Item(name).Left = (label.Width - btn.Width) / 2
        label.Controls.Item(name).Top = (label.Height - btn.Height) / 2

        Return label
    End Function

    ''' <summary>
    ''' The common cell used by all the builders: fixed 35 px height, single border, centred text
    ''' and the form's grey.
    ''' </summary>
    Private Function new_label(ByVal name As String, ByVal text As String, _
                                ByVal left As Integer, ByVal top As Integer, ByVal width As Integer, Optional ByVal visible As Boolean = True) As Label
        Dim label As New Label
        label.Name = name
        label.Text = text
        label.AutoSize = False
        label.BorderStyle = BorderStyle.FixedSingle
        label.Left = left
        label.Top = top
        label.Width = width
        label.Height = _table_height
        label.TextAlign = ContentAlignment.MiddleCenter
        label.BackColor = Me.system_color
        label.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!)
        label.Visible = visible
        Return label

    End Function
    ''' <summary>
    ''' Centres a 15 by 15 CheckBox in a cell. It starts unchecked, and changes are shown by
    ''' chk_CheckedChanged.
    ''' </summary>
    Private Function new_checkbox(ByVal name As String, _
                               ByVal left As Integer, ByVal top As Integer, ByVal width As Integer) As Label

        Dim chk As New CheckBox
        Dim label As Label = new_label(name & "_lbl", "", left, top, width, True)

        chk.Name = name
        chk.Width = 15
        chk.Height = 15
        label.Controls.Add(chk)


        label.Controls.Item(name).Left = (label.Width - chk.Width) / 2
        label.Controls.Item(name).Top = (label.Height - chk.Height) / 2
        AddHandler chk.CheckedChanged, AddressOf Me.chk_CheckedChanged

        Return label
    End Function
    ''' <summary>
    ''' Enables or disables both save buttons together, from any thread.
    ''' </summary>
    Private Sub set_button(ByVal e As Object)
        If Me.InvokeRequired Then
            Dim d As New UpdateUICallBack(AddressOf set_button)
            Me.Invoke(d, New Object() {e})
        Else
            Dim tmp As Boolean = CType(e, Boolean)
            saverw_btn.Enabled = tmp
            savero_btn.Enabled = tmp
        End If

    End Sub
    ''' <summary>
    ''' Shows a message in status_txt from any thread.
    ''' </summary>
    Private Sub set_status(ByVal m As Object)
        If Me.InvokeRequired Then
            Dim d As New UpdateUICallBack(AddressOf set_status)
            Me.Invoke(d, New Object() {m})
        Else
            Dim msg As String = m
            status_txt.Text = msg
            ' DoEvents makes the message paint at once, even while the UI thread is inside a
            ' longer handler.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    ''' <summary>
    ''' Shows the device total as "Total: n". The Object argument is converted with CInt.
    ''' </summary>
    Private Sub set_n(ByVal m As Object)
        If Me.InvokeRequired Then
            Dim d As New UpdateUICallBack(AddressOf set_n)
            Me.Invoke(d, New Object() {m})
        Else
            Dim msg As String = CInt(m).ToString()
            lbl_total.Text = "Total: " & msg
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Private Sub AV950Setting_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
    End Sub
    ''' <summary>
    ''' Makes a short name: "T" plus the last 4 characters when the character after the first "-" is
    ''' "g", otherwise "R" plus the last 6 characters.
    ''' </summary>
    Private Function simplify_servicename(ByVal name As String) As String
        Dim ps As Integer
        Dim result As String

        ' Without a "-", ps is -1 and Mid tests the first character instead.
        ps = name.IndexOf("-")
        If Mid(name, ps + 2, 1) = "g" Then
            result = "T" & Microsoft.VisualBasic.Right(name, 4)
        Else
            result = "R" & Microsoft.VisualBasic.Right(name, 6)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Refreshes the counts of UDP and mDNS answers on each tick.
    ''' </summary>
    Private Sub read_timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles read_timer.Tick
        Me.Label2.Text = String.Format("UDP:{0}, Bonjour:{1}", udpnodeCount, Me.bonjourCount)
    End Sub
    ''' <summary>
    ''' Reports whether two IPv4 strings fall in the same network under SubnetMask. It needs the
    ''' constructor's selected_net to have been given.
    ''' </summary>
    Private Function IsSameSubnet(ByVal ip1 As String, ByVal ip2 As String) As Boolean
        Dim iip1 As System.Net.IPAddress = System.Net.IPAddress.Parse(ip1)
        Dim iip2 As System.Net.IPAddress = System.Net.IPAddress.Parse(ip2)
        Dim b1 As Byte() = iip1.GetAddressBytes()
        Dim b2 As Byte() = iip2.GetAddressBytes()
        Dim f1 As Byte() = Me.SubnetMask.GetAddressBytes()
        Dim r As Boolean
        b1(0) = b1(0) And f1(0)
        b1(1) = b1(1) And f1(1)
        b1(2) = b1(2) And f1(2)
        b1(3) = b1(3) And f1(3)


        b2(0) = b2(0) And f1(0)
        b2(1) = b2(1) And f1(1)
        b2(2) = b2(2) And f1(2)
        b2(3) = b2(3) And f1(3)

        If b1(0) = b2(0) And b1(1) = b2(1) And b1(2) = b2(2) And b1(3) = b2(3) Then
            r = True
        Else
            r = False
        End If
        Return r
    End Function

    ''' <summary>
    ''' A right-click on a row selects it, keeps its IP and opens mnuCell there, titled with the
    ''' table and the IP. Anywhere else nothing happens.
    ''' </summary>
    Private Sub dgvTx_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvTx.MouseDown
        Dim dg As DataGridView = sender
        Dim i As Integer = dg.HitTest(e.X, e.Y).RowIndex
        If e.Button <> MouseButtons.Right Or i < 0 Then
            Exit Sub
        End If
        dg.CurrentCell = dg.Rows(i).Cells(0)
        MenuSelectedIP = dg.Rows(i).Tag
        mnuItemTitle.Text = IIf(dg Is dgvTx, "Tx ", "Rx ") & MenuSelectedIP
        mnuCell.Show(dg, e.Location)
    End Sub

    Private Sub dgvRx_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvRx.MouseDown
        dgvTx_MouseDown(sender, e)
    End Sub
    ''' <summary>
    ''' The menu is closed before the action, so the modal Detail dialog or the preview opens with
    ''' no menu over it.
    ''' </summary>
    Private Sub mnuCell_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuCell.ItemClicked
        mnuCell.Close()
        If e.ClickedItem Is mnuItemPreivew Then
            ShowPreview(MenuSelectedIP)
        ElseIf e.ClickedItem Is mnuItemDetail Then
            ShowDetail(MenuSelectedIP)
        End If
    End Sub

    ''' <summary>
    ''' Runs on a pool thread once pooling_timer has set Status 2. It reads the version, loads
    ''' details when it can, and ends at Status 3 (to show the row) or 9 (to drop it).
    ''' </summary>
    Private Sub t_load_device(ByVal data As Object)
        Dim d As device = CType(data, device)

        ' A device whose status changed while this work item was queued is left alone.
        If d.Status <> 2 Then
            Exit Sub
        End If


        d.Multicast = True
        ' Mode comes from the announced name. A name with neither word keeps its previous Mode.
        If d.Real_name.Contains("gateway") Then
            d.Mode = MODE_HOST
        ElseIf d.Real_name.Contains("client") Then
            d.Mode = MODE_CLIENT
        End If
        d.Service_name = simplify_servicename(d.Real_name)
        d.read_version()
        ' read_version is retried once when the text lacks "Build".
        If Not d.Version.Contains("Build") Then
            d.read_version()
        End If
        ' With "Build" at index i > 0, the first i − 1 characters are kept, which also drops the
        ' character just before it. At index 0 the word is removed and the rest is trimmed.
        If d.Version.Contains("Build") Then
            Dim i As Integer = d.Version.LastIndexOf("Build")
            If i > 0 Then
                d.Version = Mid(d.Version, 1, i - 1)
            ElseIf i = 0 Then
                d.Version = d.Version.Replace("Build", String.Empty).Trim()
            End If
        End If
        ' Versions compare as strings, so "A6.4.2" is below "A6.5.0". Older units on the local
        ' subnet are loaded without multicast and must log in first.
        If (d.Version < "A6.5.0") And IsSameSubnet(d.Ip, ipLocalEndPoint.Address.ToString()) Then
            d.Multicast = False
            ' A failed login sets Status 9, so the next pass drops the entry, and the next
            ' announcement adds it again.
            If Not d.login() Then
                d.Status = 9
                Exit Sub
            End If
            ' Saving is blocked while any load runs, and pooling_timer enables it again once every
            ' device has settled.
            set_status("Loading...")
            set_button(False)

            If d.Real_name.Contains("gateway") Then
                d.Mode = MODE_HOST
            ElseIf d.Real_name.Contains("client") Then
                d.Mode = MODE_CLIENT
            End If
            d.Service_name = simplify_servicename(d.Real_name)
            d.read_version()
            If d.Version.Contains("Build") Then
                Dim i As Integer = d.Version.LastIndexOf("Build")
                If i > 0 Then
                    d.Version = Mid(d.Version, 1, i - 1)
                ElseIf i = 0 Then
                    d.Version = d.Version.Replace("Build", String.Empty).Trim()
                End If
            End If
            d.refresh_detail()
            d.Valid = True
            d.Status = 3
            d.Online = True
        Else
            ' Newer units and units on other subnets take this path, and Valid becomes True only
            ' at "A6.5.0" or higher.
            d.Multicast = True
            set_status("Loading...")
            set_button(False)

            If d.Real_name.Contains("gateway") Then
                d.Mode = MODE_HOST
            ElseIf d.Real_name.Contains("client") Then
                d.Mode = MODE_CLIENT
            End If
            d.Service_name = simplify_servicename(d.Real_name)

            d.read_version()

            If Not d.Version.Contains("Build") Then
                d.read_version()
            End If
            If d.Version.Contains("Build") Then
                Dim i As Integer = d.Version.LastIndexOf("Build")
                If i > 0 Then
                    d.Version = Mid(d.Version, 1, i - 1)
                ElseIf i = 0 Then
                    d.Version = d.Version.Replace("Build", String.Empty).Trim()
                End If
            End If

            ' Invalid devices are still shown but have no details, so Detail, Preview and the
            ' tooltip skip them.
            d.Valid = False

            If d.Version >= "A6.5.0" Then

                d.refresh_detail()
                d.Valid = True

            End If
            ' Online is set with Status 3, so the liveness checks start once pooling_timer has
            ' shown the row.
            d.Status = 3
            d.Online = True
        End If
    End Sub
    ''' <summary>
    ''' Resets one device to factory settings on a pool thread. The IP is looked up again because
    ''' the device may have left dev_list since the click.
    ''' </summary>
    Private Sub t_reset_device(ByVal data As Object)
        If dev_list.ContainsKey(CStr(data)) Then
            Dim d As device = dev_list(CStr(data))
            ' Status 5 with Online False keeps pooling_timer from dropping the device while it
            ' reboots. The device lock is held until reboot returns, so a pooling pass that
            ' reaches this device waits that long.
            SyncLock d
                d.Status = 5
                d.Online = False
                d.reset_to_default()
                Thread.Sleep(SAVE_SEC)
                d.reboot()

            End SyncLock
        End If
    End Sub
    ''' <summary>
    ''' Reuses the shared preview when it exists. Otherwise it builds one at the Rx grid's screen
    ''' position, centred vertically, with a snapshot for every Tx row.
    ''' </summary>
    Private Sub btnPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreview.Click
        Try
            If CheckBonjour.frmPreview IsNot Nothing Then
                CheckBonjour.frmPreview.Show()
                CheckBonjour.frmPreview.BringToFront()
                Exit Sub
            End If
        Catch ex As Exception

        End Try
        Try
            Dim p As System.Drawing.Point = Me.PointToScreen(dgvRx.Location)
            CheckBonjour.frmPreview = New Preview(ipLocalEndPoint)
            CheckBonjour.frmPreview.Left = p.X
            CheckBonjour.frmPreview.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - CheckBonjour.frmPreview.Height) \ 2

            Dim tIP As String
            ' Snapshot indices follow the Tx row order, the same index that show_device passes to
            ' AddPreview.
            For i As Integer = 0 To dgvTx.Rows.Count - 1
                tIP = dgvTx.Rows(i).Tag
                If dev_list.Contains(tIP) Then
                    CheckBonjour.frmPreview.AddSnapshot(dev_list(tIP), i)
                End If
            Next
            CheckBonjour.frmPreview.Show()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds a new transmitter to the shared preview only if it is open. Errors from the preview are
    ''' ignored.
    ''' </summary>
    Private Sub AddPreview(ByRef dev As device, ByVal Index As Integer)
        Try
            If CheckBonjour.frmPreview IsNot Nothing Then
                CheckBonjour.frmPreview.AddSnapshot(dev, Index)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Removes the IP's snapshot from the shared preview only if it is open.
    ''' </summary>
    Private Sub RemovePreview(ByVal ip As String)
        Try
            If CheckBonjour.frmPreview IsNot Nothing Then
                CheckBonjour.frmPreview.RemoveSnapshot(ip)
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Writes collected settings to one device and reboots it. data is the SortedList from
    ''' save_btn_Click, which also carries the keys ip and save_ro.
    ''' </summary>
    Private Sub t_save_device(ByVal data As Object)
        Dim param As SortedList = data
        Dim ip As String = param("ip")
        Dim b_ro As Boolean = param("save_ro")
        If dev_list.ContainsKey(ip) Then
            Dim d As device = dev_list(ip)
            SyncLock d
                ' Status 5 with Online False makes pooling_timer wait for the rebooted unit to
                ' announce again and then reload it.
                d.Status = 5
                dev_list(ip).Online = False
                For i As Integer = 0 To param.Count - 1
                    ' The stop command is sent once, before the first key, unless
                    ' CheckBonjour.JDEBUG is set.
                    If i = 0 Then
                        If Not CheckBonjour.JDEBUG Then
                            d.send_read("./ast_send_event -1 e_stop_link", "/usr/local/bin # ")
                        End If
                    End If

                    ' The control keys ip and save_ro are not sent as settings. Keys are visited
                    ' in sorted order.
                    If Not param.GetKey(i).Equals("ip") And Not param.GetKey(i).Equals("save_ro") And Not param.GetKey(i).Equals("enents") Then
                        Dim tkey As String = param.GetKey(i)
                        Dim tval As String = param.GetByIndex(i)
                        ' With CheckBonjour.INIT, each key and the final save go to both stores,
                        ' False and then True. Otherwise they go only to the store the clicked
                        ' button chose.
                        If CheckBonjour.INIT Then
                            d.set_section(tkey, tval, False)
                            d.set_section(tkey, tval, True)
                        Else
                            d.set_section(tkey, tval, b_ro)
                        End If

                    End If
                Next
                If CheckBonjour.INIT Then
                    d.save(False)
                    d.save(True)
                Else
                    d.save(b_ro)

                End If

                ' After the 300 ms wait the device reboots while its lock is still held.
                Thread.Sleep(SAVE_SEC)
                d.reboot()

            End SyncLock
            ' Changing ip_mode sets b_end, so pooling_timer ends the program once every device has
            ' settled.
            If param.ContainsKey("ip_mode") Then
                b_end = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compares each device's edit cells with its stored settings and puts the differences into
    ''' setting_list. A device without a container named by its IP is skipped.
    ''' </summary>
    Private Sub put_setting_list(ByVal save_ro As Boolean)
        Dim i As Integer
        For i = 0 To dev_list.Count - 1
            Dim sl As New SortedList
            Dim d As device = dev_list.GetByIndex(i)
            SyncLock d
                Dim ip As String = d.Ip

                If Not Me.Controls.ContainsKey(ip) Then
                    Continue For
                End If
                Dim b_all As Boolean = True

                ' A checked factory-reset box replaces every other change with the single key
                ' factory_default.
                If Me.Controls(ip).Controls.ContainsKey(ip & "_reset_lbl") Then
                    If CType(Me.Controls(ip).Controls(ip & "_reset_lbl").Controls(ip & "_reset"), CheckBox).Checked Then
                        b_all = False
                        sl.Add("factory_default", "y")
                    End If
                End If
                If b_all Then

                    If Me.Controls(ip).Controls.ContainsKey(ip & "_videowall_lbl") Then
                        Dim vw As String
                        If Me.Controls(ip).Controls(ip & "_videowall_lbl").Controls.ContainsKey(ip & "_videowall") Then
                            ' A video-wall change to "y" also writes web_ui_cfg.
                            If CType(Me.Controls(ip).Controls(ip & "_videowall_lbl").Controls(ip & "_videowall"), ComboBox).SelectedItem.Equals("Y") Then
                                vw = "y"
                            Else
                                vw = "n"
                            End If


                            ' save_ro decides whether the current value is read from GET_RO or
                            ' GET_AUTO, so changes are measured against the store that will be
                            ' written.
                            If d.get_section("en_video_wall", IIf(save_ro, GET_RO, GET_AUTO)) <> vw Then
                                sl.Add("en_video_wall", vw)
                                If vw.Equals("y") Then
                                    sl.Add("web_ui_cfg", "nevwausr")
                                End If

                            End If
                        End If
                    End If

                    If Me.Controls(ip).Controls.ContainsKey(ip & "_sendmode_lbl") Then
                        Dim sd As String
                        If Me.Controls(ip).Controls(ip & "_sendmode_lbl").Controls.ContainsKey(ip & "_sendmode") Then
                            If CType(Me.Controls(ip).Controls(ip & "_sendmode_lbl").Controls(ip & "_sendmode"), ComboBox).SelectedItem.Equals("Multicast") Then
                                sd = "y"
                            Else
                                sd = "n"
                            End If


                            ' A send-mode change also sets share_usb to the same value when it
                            ' differs.
                            If d.get_section("multicast_on", IIf(save_ro, GET_RO, GET_AUTO)) <> sd Then
                                sl.Add("multicast_on", sd)
                                If d.get_section("share_usb", IIf(save_ro, GET_RO, GET_AUTO)) <> sd Then
                                    sl.Add("share_usb", sd)
                                End If

                            End If
                        End If
                    End If

                    If Me.Controls(ip).Controls.ContainsKey(ip & "_nousb_lbl") Then
                        If Me.Controls(ip).Controls(ip & "_nousb_lbl").Controls.ContainsKey(ip & "_nousb") Then
                            ' The combo shows Y or N, so the stored value is upper-cased to
                            ' compare and the choice is lower-cased to write.
                            If Not CType(Me.Controls(ip).Controls(ip & "_nousb_lbl").Controls(ip & "_nousb"), ComboBox).SelectedItem.Equals(UCase(d.get_section("no_usb", GET_AUTO))) Then
                                sl.Add("no_usb", LCase(CType(Me.Controls(ip).Controls(ip & "_nousb_lbl").Controls(ip & "_nousb"), ComboBox).SelectedItem))
                            End If
                        End If
                    End If

                    If Me.Controls(ip).Controls.ContainsKey(ip & "_baudrate_lbl") Then
                        If Me.Controls(ip).Controls(ip & "_baudrate_lbl").Controls.ContainsKey(ip & "_baudrate") Then
                            ' The box holds only the rate, so "-8n1" is appended both to compare
                            ' and to write; "115200" becomes "115200-8n1".
                            If Not (CType(Me.Controls(ip).Controls(ip & "_baudrate_lbl").Controls(ip & "_baudrate"), TextBox).Text & "-8n1").Equals(d.get_section("s0_baudrate", GET_AUTO)) Then
                                sl.Add("s0_baudrate", CType(Me.Controls(ip).Controls(ip & "_baudrate_lbl").Controls(ip & "_baudrate"), TextBox).Text & "-8n1")
                            End If
                        End If
                    End If

                    ' The gateway is written only when its box is enabled, which
                    ' ComboBox_SelectedIndexChanged allows for multicast mode on versions without
                    ' "A1.".
                    If Me.show_gatewayip Then

                        If Me.Controls(ip).Controls.ContainsKey(ip & "_gatewayip_lbl") Then


                            If Me.Controls(ip).Controls(ip & "_gatewayip_lbl").Controls.ContainsKey(ip & "_gatewayip") Then
                                If Me.Controls(ip).Controls(ip & "_gatewayip_lbl").Controls(ip & "_gatewayip").Enabled Then
                                    If Not CType(Me.Controls(ip).Controls(ip & "_gatewayip_lbl").Controls(ip & "_gatewayip"), TextBox).Text.Equals(d.get_section("gatewayip", 0)) Then
                                        sl.Add("gatewayip", CType(Me.Controls(ip).Controls(ip & "_gatewayip_lbl").Controls(ip & "_gatewayip"), TextBox).Text)
                                    End If
                                End If
                            End If
                        End If

                    End If

                    If Me.Controls(ip).Controls.ContainsKey(ip & "_soip_type2_lbl") Then

                        If Me.Controls(ip).Controls(ip & "_soip_type2_lbl").Controls.ContainsKey(ip & "_soip_type2") Then
                            If Not CType(Me.Controls(ip).Controls(ip & "_soip_type2_lbl").Controls(ip & "_soip_type2"), ComboBox).SelectedItem.Equals(UCase(d.get_section("soip_type2", GET_AUTO))) Then
                                sl.Add("soip_type2", LCase(CType(Me.Controls(ip).Controls(ip & "_soip_type2_lbl").Controls(ip & "_soip_type2"), ComboBox).SelectedItem))
                            End If
                        End If
                    End If

                    If Me.Controls(ip).Controls.ContainsKey(ip & "_ipmode_lbl") Then

                        If Me.Controls(ip).Controls(ip & "_ipmode_lbl").Controls.ContainsKey(ip & "_ipmode") Then
                            ' The mode is written when the chosen item differs from the stored
                            ' ip_mode.
                            If Not CType(Me.Controls(ip).Controls(ip & "_ipmode_lbl").Controls(ip & "_ipmode"), ComboBox).SelectedItem.Equals(d.get_section("ip_mode", IIf(save_ro, GET_RO, GET_AUTO))) Then
                                sl.Add("ip_mode", CType(Me.Controls(ip).Controls(ip & "_ipmode_lbl").Controls(ip & "_ipmode"), ComboBox).SelectedItem)
                            End If
                        End If

                        ' For static mode, the IP and mask are written when they differ from the
                        ' Autoip values, which are what autoip mode fills the boxes with.
                        If CType(Me.Controls(ip).Controls(ip & "_ipmode_lbl").Controls(ip & "_ipmode"), ComboBox).SelectedItem = "static" Then
                            If Me.Controls(ip).Controls.ContainsKey(ip & "_ip_lbl") Then
                                If Me.Controls(ip).Controls(ip & "_ip_lbl").Controls.ContainsKey(ip & "_ip") Then
                                    If Not CType(Me.Controls(ip).Controls(ip & "_ip_lbl").Controls(ip & "_ip"), TextBox).Text.Equals(d.Autoip_ip) Then
                                        sl.Add("ipaddr", CType(Me.Controls(ip).Controls(ip & "_ip_lbl").Controls(ip & "_ip"), TextBox).Text)
                                    End If
                                End If
                            End If

                            If Me.Controls(ip).Controls.ContainsKey(ip & "_mask_lbl") Then
                                If Me.Controls(ip).Controls(ip & "_mask_lbl").Controls.ContainsKey(ip & "_mask") Then
                                    If Me.Controls(ip).Controls(ip & "_mask_lbl").Controls.ContainsKey(ip & "_mask") Then
                                        If Not CType(Me.Controls(ip).Controls(ip & "_mask_lbl").Controls(ip & "_mask"), TextBox).Text.Equals(d.Autoip_mask) Then
                                            sl.Add("netmask", CType(Me.Controls(ip).Controls(ip & "_mask_lbl").Controls(ip & "_mask"), TextBox).Text)
                                        End If
                                    End If
                                End If
                            End If
                        Else

                            ' Any other mode clears ipaddr and netmask, but only when they are not
                            ' already empty.
                            If Not d.get_section("ipaddr", IIf(save_ro, GET_RO, GET_RW)).Equals("") Then
                                sl.Add("ipaddr", "")
                            End If
                            If Not d.get_section("netmask", IIf(save_ro, GET_RO, GET_RW)).Equals("") Then
                                sl.Add("netmask", "")
                            End If

                        End If

                    End If

                    ' reset_ch_on_boot is forced to "n" on every device that is not being
                    ' factory-reset.
                    If d.get_section("reset_ch_on_boot", IIf(save_ro, GET_RO, GET_AUTO)) <> "n" Then
                        sl.Add("reset_ch_on_boot", "n")
                    End If

                End If


                ' Devices with no changes are left out, so they are neither removed nor rebooted.
                If sl.Count > 0 Then
                    setting_list.Add(ip, sl)
                End If
            End SyncLock
        Next
    End Sub

    ''' <summary>
    ''' Both save buttons come here. The clicked button's name chooses the read-only store.
    ''' </summary>
    Private Sub save_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saverw_btn.Click, savero_btn.Click
        Dim b_ro As Boolean
        If CType(sender, Control).Name.Equals("savero_btn") Then
            b_ro = True
        Else
            b_ro = False
        End If
        put_setting_list(b_ro)

        ' Rows are removed before the work is queued, so each device comes back as a new row after
        ' its reboot and reload.
        For i As Integer = 0 To setting_list.Count - 1
            remove_device(setting_list.GetKey(i))
        Next
        set_button(False)
        set_status("Saving...")
        For i As Integer = 0 To setting_list.Count - 1
            Dim sl As SortedList = setting_list.GetByIndex(i)
            ' A factory reset is recognised by factory_default being the first key, since
            ' put_setting_list adds it alone.
            If sl.GetKey(0) = "factory_default" Then

                Dim s1 As String = setting_list.GetKey(i).ToString()
                ThreadPool.QueueUserWorkItem(AddressOf t_reset_device, s1)
            Else
                ' The IP and store flag go into the same list that t_save_device reads as its
                ' whole parameter.
                sl.Add("ip", setting_list.GetKey(i))
                sl.Add("save_ro", b_ro)

                ThreadPool.QueueUserWorkItem(AddressOf t_save_device, sl)
            End If
        Next
        ' Clearing here lets the next click add the same IPs again.
        setting_list.Clear()
    End Sub
    ''' <summary>
    ''' Gives the same result as simplify_servicename. udp_server, udp_bonjour and bonjour_server
    ''' use it on announced names.
    ''' </summary>
    Private Function get_servicename_by_realname(ByVal name As String) As String
        Dim ps As Integer
        Dim result As String

        ps = name.IndexOf("-")
        If Mid(name, ps + 2, 1) = "g" Then
            result = "T" & Microsoft.VisualBasic.Right(name, 4)
        Else
            result = "R" & Microsoft.VisualBasic.Right(name, 6)
        End If
        Return result
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        For i = 0 To dev_list.Count - 1


            Dim o As device = dev_list.GetByIndex(i)
            ' The MAC is split on colons and the last three parts are read as hex. If there are
            ' not six parts, the address stays 10.0.0.0.
            Dim a As String() = o.get_section("ethaddr", GET_RO).Split(":"c)
            Dim b As Byte() = New Byte(3) {}
            b(0) = 10
            If a.Length = 6 Then
                b(1) = Convert.ToByte(a(3), 16)
                b(2) = Convert.ToByte(a(4), 16)
                b(3) = Convert.ToByte(a(5), 16)
            End If
            ' For example, a MAC ending 0a:1b:2c gives 10.10.27.44.
            Dim tmp_ip As String = String.Format("10.{0:D}.{1:D}.{2:D}", b(1), b(2), b(3))
            SyncLock o
                Dim ip As String = o.Ip
                If Not Me.Controls.ContainsKey(ip) Then
                    Continue For
                End If
                ' The mode is set first because choosing static in ComboBox_SelectedIndexChanged
                ' clears the IP and mask boxes; setting them afterwards keeps the new values.
                If Me.Controls(ip).Controls.ContainsKey(ip & "_ipmode_lbl") Then
                    Dim tmp_con As Control = Me.Controls(ip).Controls(ip & "_ipmode_lbl")
                    If tmp_con.Controls.ContainsKey(ip & "_ipmode") Then

                        CType(tmp_con.Controls(ip & "_ipmode"), ComboBox).Text = "static"
                    End If

                End If

                If Me.Controls(ip).Controls.ContainsKey(ip & "_ip_lbl") Then
                    Dim tmp_con As Control = Me.Controls(ip).Controls(ip & "_ip_lbl")
                    If tmp_con.Controls.ContainsKey(ip & "_ip") Then

                        CType(tmp_con.Controls(ip & "_ip"), TextBox).Text = tmp_ip
                    End If

                End If

                If Me.Controls(ip).Controls.ContainsKey(ip & "_mask_lbl") Then
                    Dim tmp_con As Control = Me.Controls(ip).Controls(ip & "_mask_lbl")

                    If tmp_con.Controls.ContainsKey(ip & "_mask") Then

                        CType(tmp_con.Controls(ip & "_mask"), TextBox).Text = "255.0.0.0"
                    End If


                End If

            End SyncLock
        Next
    End Sub
    ''' <summary>
    ''' Colours even rows white and odd rows light grey, and shows the double-click tooltip only on
    ''' rows that show_device marked Valid.
    ''' </summary>
    Private Sub dgvTx_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvTx.CellFormatting, dgvRx.CellFormatting
        Dim dg As DataGridView = sender
        ' Indexes can fall outside the grid during row changes, so such calls are ignored.
        If e.RowIndex >= dg.RowCount Or e.ColumnIndex >= dg.ColumnCount Then
            Exit Sub
        End If
        Dim i As Integer = e.RowIndex
        Dim j As Integer = e.ColumnIndex
        Dim cell As DataGridViewCell
        cell = dg.Rows(i).Cells(j)
        If i Mod 2 = 0 Then
            cell.Style.BackColor = Color.White
        Else
            cell.Style.BackColor = Color.Gainsboro
        End If
        If String.IsNullOrEmpty(dg.Rows(i).Cells(0).Tag) Then
            cell.ToolTipText = ""
        Else
            cell.ToolTipText = "Double click for detail & modify"
        End If
    End Sub
    ''' <summary>
    ''' Opens the Detail dialog for the IP of the double-clicked row.
    ''' </summary>
    Private Sub dgvTx_CellMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvRx.CellMouseDoubleClick, dgvTx.CellMouseDoubleClick
        Dim dg As DataGridView = sender
        ' A double-click on the header gives row -1 and does nothing.
        If e.RowIndex < 0 Or e.RowIndex >= dg.RowCount Then
            Exit Sub
        End If
        Dim ip As String = dg.Rows(e.RowIndex).Tag

        ShowDetail(ip)

    End Sub
    ''' <summary>
    ''' Opens a separate one-snapshot preview for a valid device.
    ''' </summary>
    Private Sub ShowPreview(ByVal ip As String)
        If dev_list.Contains(ip) Then
            If dev_list(ip).valid = False Then
                Exit Sub
            End If
            Dim p As New Preview(ipLocalEndPoint)
            p.AddSnapshot(dev_list(ip), 0)
            ' It is owned by this form, so FormClosing closes it through OwnedForms.
            p.Show(Me)
        End If
    End Sub
    ''' <summary>
    ''' Wraps a value in single quotes for a POSIX shell, writing each inner quote as '\''. For
    ''' example, it's becomes 'it'\''s'.
    ''' </summary>
    Friend Shared Function shell_quote(ByVal value As Object) As String
        Dim s As String = CStr(value)
        ' Empty or null text is returned unquoted, so nothing is added to the command for it.
        If String.IsNullOrEmpty(s) Then
            Return s
        End If
        Return "'" & s.Replace("'", "'\''") & "'"
    End Function
    ''' <summary>
    ''' Shows the modal Detail dialog for a valid device. After OK, it either factory-resets the
    ''' device or sends each changed key to it.
    ''' </summary>
    Private Sub ShowDetail(ByVal ip As String)
        If Not dev_list.Contains(ip) Then
            Exit Sub
        End If
        If dev_list(ip).valid = False Then
            Exit Sub
        End If
        Dim d As device
        Dim dlg As Detail
        Dim reset As Boolean = False
        Dim update As Boolean = False
        Dim detail_enum As System.Collections.IDictionaryEnumerator
        Dim attrib As Object

        dlg = New Detail(dev_list(ip))
        dlg.Tag = ip
        Dim result As DialogResult = dlg.ShowDialog()
        ' Disposed now: a message box it owned must not lay it out when both are finalized at exit.
        dlg.Dispose()
        ' The result is read before Dispose, and anything but OK leaves the device unchanged.
        If result <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        ' The device is looked up again because worker threads may have removed or reloaded it
        ' while the dialog was open.
        If Not dev_list.Contains(ip) Then
            Exit Sub
        End If
        d = dev_list(ip)
        If d.Valid = False Then
            Exit Sub
        End If

        If dlg.bFactory Then

            remove_device(d.Ip)
            SyncLock d
                ' Status 10 makes pooling_timer drop the entry. The unit's next announcement adds
                ' it back as a new device.
                d.Status = 10
                d.reset_to_default()
                Thread.Sleep(SAVE_SEC)
                d.reboot()
            End SyncLock
        Else
            reset = False
            update = False
            detail_enum = dlg.detail_list.GetEnumerator

            ' Only keys whose dialog value differs from the device's current value are sent.
            While detail_enum.MoveNext
                attrib = detail_enum.Current
                If dlg.detail_list(attrib.key) <> d.detail_list(attrib.key) Then
                    If attrib.key = "custom_name" Then
                        ' From A6.5 on, custom_name is sent as an event and needs no reboot. Older
                        ' versions write the parameter and are saved without a reboot.
                        If (d.Version >= "A6.5") Then
                            d.send_read("e e_custom_name:" & shell_quote(attrib.value), "/usr/local/bin # ")
                        Else
                            d.send_read("./astparam s custom_name " & shell_quote(attrib.value), "/usr/local/bin # ")
                            reset = True
                        End If

                        d.detail_list("custom_name") = attrib.value
                    ElseIf attrib.key = "multicast_ip_prefix" Then
                        ' Before the new prefix is written, multicast_ip is sent with no value.
                        d.send_read("./astparam s multicast_ip", "/usr/local/bin # ")
                        d.send_read("./astparam s " & attrib.key & " " & shell_quote(attrib.value), "/usr/local/bin # ")
                        update = True
                    Else
                        d.send_read("./astparam s " & attrib.key & " " & shell_quote(attrib.value), "/usr/local/bin # ")
                        update = True
                    End If

                End If
            End While
            ' Any other changed key needs a save and a reboot, so the row is removed and the entry
            ' is dropped until the unit announces again.
            If update Then
                remove_device(d.Ip)
                SyncLock d
                    d.Status = 10
                    d.save(False)
                    Thread.Sleep(SAVE_SEC)
                    d.reboot()
                End SyncLock
            Else
                ' With no reboot needed, an older custom_name is saved, and the row is refreshed
                ' in place from the updated detail_list.
                If reset Then
                    d.save(False)
                End If
                update_device(ip)
            End If
        End If

    End Sub

End Class
