Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The program's link to one KVM-over-IP unit. While Multicast is True, each command line goes in
''' one UDP datagram to the unit's port 3335, behind a big-endian 16-bit sequence number taken from
''' gSequenceID, and the unit answers with the same number and what its shell printed, prompt
''' included. After login() the commands go through the unit's telnet session instead. A unit that
''' does not answer in time gives an empty reply.
''' </summary>
Public Class device
    Const CMD_PORT As Integer = 3335
    Const TELNET_PORT As Integer = 23
    Const PROMPT As String = "/usr/local/bin # "
    Const WAIT_MS As Integer = 1000

    Public Ip As String
    Public Status As Integer
    Public Ping_Times As Integer
    Public Pooling_times As Integer
    Public Mode As Integer
    Public Online As Boolean
    Public Del As Boolean
    Public Valid As Boolean
    Public Multicast As Boolean
    Public Time As Double
    Public NowStatus As String
    Public Real_name As String
    Public Service_name As String
    Public Version As String = ""
    Public Autoip_ip As String = ""
    Public Autoip_mask As String = ""
    Public Channel As String = ""
    Public detail_list As New SortedList

    Private local As IPEndPoint
    Private udp As Socket
    Private telnet As NetworkStream
    Private io_lock As New Object

    Private Shared detail_keys As String() = {"custom_name", "ip_mode", "ipaddr", "netmask", "gatewayip", _
        "multicast_ip_prefix", "multicast_on", "en_video_wall", "no_usb", "no_soip", "soip_type2", "s0_baudrate", _
        "ethaddr", "hostname_id", "conn_method", "hostname_user", "hostname_mul", "conn_txip", "ch_select"}

    Public Sub New(ByVal ip As String, ByVal local As IPEndPoint, ByVal b As Boolean)
        Me.Ip = ip
        Me.local = local
        Me.Multicast = b
    End Sub

    ''' <summary>
    ''' The UDP socket on the PC's address; reset closes the old one and opens a new one.
    ''' </summary>
    Public Function get_socket(ByVal reset As Boolean) As Socket
        SyncLock io_lock
            If reset And udp IsNot Nothing Then
                udp.Close()
                udp = Nothing
            End If
            If udp Is Nothing Then
                udp = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                udp.Bind(New IPEndPoint(local.Address, 0))
                udp.ReceiveTimeout = WAIT_MS
            End If
            Return udp
        End SyncLock
    End Function

    Private Function udp_send(ByVal command As String) As Integer
        Dim seq As Integer
        ' Released in Finally: Preview aborts the thread that asks for its snapshots.
        gMutex.WaitOne()
        Try
            gSequenceID = CUShort((gSequenceID + 1) And &HFFFF)
            seq = gSequenceID
        Finally
            gMutex.ReleaseMutex()
        End Try
        Dim b As Byte() = Encoding.UTF8.GetBytes("  " & command)
        b(0) = seq >> 8
        b(1) = seq And &HFF
        get_socket(False).SendTo(b, New IPEndPoint(IPAddress.Parse(Ip), CMD_PORT))
        Return seq
    End Function

    ''' <summary>
    ''' Replies to earlier commands that come in late carry another number and are passed over.
    ''' </summary>
    Private Function udp_command(ByVal command As String) As String
        Dim seq As Integer = udp_send(command)
        Dim deadline As Date = Now.AddMilliseconds(WAIT_MS)
        Dim b(65535) As Byte
        Do While Now < deadline
            Dim r As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim n As Integer = udp.ReceiveFrom(b, r)
            If n >= 2 And b(0) * 256 + b(1) = seq And CType(r, IPEndPoint).Address.ToString() = Ip Then
                Return Encoding.UTF8.GetString(b, 2, n - 2)
            End If
        Loop
        Return ""
    End Function

    ''' <summary>
    ''' Reads the telnet session until the text ends with the prompt given, or the unit closes it.
    ''' </summary>
    Private Function read_until(ByVal prompt As String) As String
        Dim m As New MemoryStream
        Dim b(1023) As Byte
        Dim s As String = ""
        Do Until s.EndsWith(prompt)
            Dim n As Integer = telnet.Read(b, 0, b.Length)
            If n = 0 Then
                Exit Do
            End If
            m.Write(b, 0, n)
            s = Encoding.UTF8.GetString(m.ToArray())
        Loop
        Return s
    End Function

    Private Sub telnet_write(ByVal line As String)
        Dim b As Byte() = Encoding.UTF8.GetBytes(line & vbLf)
        telnet.Write(b, 0, b.Length)
    End Sub

    ''' <summary>
    ''' Opens the telnet session and logs in as root; True once the shell prompt shows.
    ''' </summary>
    Public Function login() As Boolean
        SyncLock io_lock
            Try
                Dim c As New TcpClient(New IPEndPoint(local.Address, 0))
                If Not c.ConnectAsync(Ip, TELNET_PORT).Wait(WAIT_MS) Then
                    c.Close()
                    Return False
                End If
                telnet = c.GetStream()
                telnet.ReadTimeout = WAIT_MS
                read_until("login: ")
                telnet_write("root")
                Return read_until(PROMPT).EndsWith(PROMPT)
            Catch e As Exception
                Return False
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs one command line on the unit and returns what it printed before the prompt.
    ''' </summary>
    Public Function send_read(ByVal command As String, ByVal prompt As String) As String
        Dim s As String = ""
        SyncLock io_lock
            Try
                If Multicast Then
                    s = udp_command(command)
                Else
                    telnet_write(command)
                    s = read_until(prompt)
                End If
            Catch e As Exception
            End Try
        End SyncLock
        Dim i As Integer = s.LastIndexOf(prompt)
        If i >= 0 Then
            s = s.Substring(0, i)
        End If
        Return s
    End Function

    Public Sub read_version()
        Version = send_read("cat /etc/version", PROMPT).Trim()
    End Sub

    ''' <summary>
    ''' how: GET_RW reads the user's written value alone, GET_RO the factory value, anything else
    ''' the value in force.
    ''' </summary>
    Public Function get_section(ByVal key As String, ByVal how As Integer) As String
        Dim cmd As String = "./astparam g "
        If how = GET_RW Then
            cmd = "./astparam rw g "
        ElseIf how = GET_RO Then
            cmd = "./astparam ro g "
        End If
        Return send_read(cmd & key, PROMPT).TrimEnd(ControlChars.Cr, ControlChars.Lf)
    End Function

    Public Sub set_section(ByVal key As String, ByVal value As String, ByVal ro As Boolean)
        send_read(IIf(ro, "./astparam ro s ", "./astparam s ") & key & " " & AV950Setting.shell_quote(value), PROMPT)
    End Sub

    Public Sub save(ByVal ro As Boolean)
        send_read(IIf(ro, "./astparam ro save", "./astparam save"), PROMPT)
    End Sub

    Public Sub reboot()
        send_read("reboot", PROMPT)
    End Sub

    Public Sub reset_to_default()
        send_read("./astparam reset", PROMPT)
    End Sub

    ''' <summary>
    ''' Reads every key the forms show, then the address and mask in use and the DIP switch.
    ''' </summary>
    Public Sub refresh_detail()
        For Each key As String In detail_keys
            detail_list(key) = get_section(key, GET_AUTO)
        Next
        Dim ifc As String = send_read("ifconfig eth0", PROMPT)
        Autoip_ip = word_after(ifc, "inet addr:")
        Autoip_mask = word_after(ifc, "Mask:")
        Channel = send_read("cat /var/dip", PROMPT).Trim()
    End Sub

    Private Function word_after(ByVal text As String, ByVal label As String) As String
        Dim i As Integer = text.IndexOf(label)
        If i < 0 Then
            Return ""
        End If
        Return text.Substring(i + label.Length).Split(" "c, ControlChars.Lf)(0)
    End Function

    ''' <summary>
    ''' Asks the unit to send one thumbnail to this PC's port 7777; the answer is not awaited.
    ''' </summary>
    Public Sub one_snapshot()
        SyncLock io_lock
            Try
                udp_send("./snapshot")
            Catch e As Exception
            End Try
        End SyncLock
    End Sub
End Class
