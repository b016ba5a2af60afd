' Stand-in for KVM-over-IP units (transmitters and receivers), not a real unit: the hardware is
' not to be had here. One process plays every unit named on its command line, each answering from
' its own state, so that the program can be run and tested in the lab that stubs/lab.sh makes.
'
'   KvmUnit.exe CONTROL_DIR "ip,mask,tx|rx,version,mac" ...
'
' A unit is silent while the file CONTROL_DIR/<ip>.silent exists, and for a few seconds after a
' reboot.
Module KvmUnit
    Public Const PROMPT As String = "/usr/local/bin # "
    Public units As New List(Of Unit)
    Public control_dir As String

    Sub Main(ByVal args As String())
        control_dir = args(0)
        For Each spec As String In args.Skip(1)
            units.Add(New Unit(spec.Split(","c)))
        Next
        ' Probes from the program: each unit answers on the group, port 3334.
        start(Sub() listen("225.1.0.0", 3333, Sub(u, q, r) u.send(Encoding.ASCII.GetBytes(u.Name & vbNullChar & u.status_text() & vbNullChar), New IPEndPoint(IPAddress.Parse("225.1.0.0"), 3334))))
        ' mDNS queries for _http._tcp.local: each unit answers the address and port that asked.
        start(Sub() listen("224.0.0.251", 5353, Sub(u, q, r)
                                                    If q.Length >= 34 AndAlso (q(2) And &H80) = 0 AndAlso Encoding.ASCII.GetString(q, 13, 5) = "_http" Then
                                                        u.send(u.mdns_answer(), r)
                                                    End If
                                                End Sub))
        Console.WriteLine("{0} units up", units.Count)
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Sub start(ByVal work As ThreadStart)
        Dim t As New Thread(work)
        t.IsBackground = True
        t.Start()
    End Sub

    Sub listen(ByVal group As String, ByVal port As Integer, ByVal answer As Action(Of Unit, Byte(), IPEndPoint))
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        s.Bind(New IPEndPoint(IPAddress.Any, port))
        s.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.AddMembership, New MulticastOption(IPAddress.Parse(group)))
        Dim b(1500) As Byte
        Do
            Dim r As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim n As Integer = s.ReceiveFrom(b, r)
            For Each u As Unit In units
                If Not u.silent() Then
                    answer(u, b.Take(n).ToArray(), r)
                End If
            Next
        Loop
    End Sub

    ''' <summary>
    ''' Undoes shell quoting: 'it'\''s' gives it's.
    ''' </summary>
    Function unquote(ByVal s As String) As String
        Dim sb As New StringBuilder
        Dim quoted As Boolean = False
        Dim i As Integer = 0
        Do While i < s.Length
            If s(i) = "'"c Then
                quoted = Not quoted
            ElseIf s(i) = "\"c And Not quoted And i + 1 < s.Length Then
                i += 1
                sb.Append(s(i))
            Else
                sb.Append(s(i))
            End If
            i += 1
        Loop
        Return sb.ToString()
    End Function
End Module

''' <summary>
''' One stand-in unit. Its parameters are kept in two sets, "ro" (factory) and "rw" (written by the
''' user), each as written now and as saved; a reboot reloads the saved sets.
''' </summary>
Class Unit
    Public Ip, Mask, Version, Mac, Name As String
    Private linked As Boolean = True
    Private params As New Dictionary(Of String, Dictionary(Of String, String))
    Private saved As New Dictionary(Of String, Dictionary(Of String, String))
    Private silent_until As Date
    Private boots As Integer
    Private frame As Integer
    Private sock As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

    Public Sub New(ByVal spec As String())
        Ip = spec(0)
        Mask = spec(1)
        Version = spec(3)
        Mac = spec(4)
        Dim hex As String = Mac.Replace(":", "")
        Name = IIf(spec(2) = "tx", "ast-gateway" & hex.Substring(8), "ast-client" & hex)
        saved("ro") = New Dictionary(Of String, String) From {
            {"custom_name", ""}, {"ip_mode", "autoip"}, {"ipaddr", ""}, {"netmask", ""}, {"gatewayip", ""},
            {"multicast_ip_prefix", "225.0"}, {"multicast_on", "y"}, {"en_video_wall", "n"}, {"no_usb", "n"},
            {"no_soip", "n"}, {"soip_type2", "n"}, {"s0_baudrate", "115200-8n1"}, {"ethaddr", Mac},
            {"hostname_id", "0000"}, {"conn_method", "0"}, {"hostname_user", "0,0000"}, {"hostname_mul", "0000"},
            {"conn_txip", ""}, {"ch_select", "0000"}}
        saved("rw") = New Dictionary(Of String, String)
        load_saved()
        sock.Bind(New IPEndPoint(IPAddress.Parse(Ip), 3335))
        KvmUnit.start(AddressOf serve_udp)
        KvmUnit.start(AddressOf serve_telnet)
    End Sub

    Private Sub load_saved()
        params("ro") = New Dictionary(Of String, String)(saved("ro"))
        params("rw") = New Dictionary(Of String, String)(saved("rw"))
        linked = True
    End Sub

    Public Function silent() As Boolean
        Return Now < silent_until OrElse File.Exists(Path.Combine(control_dir, Ip & ".silent"))
    End Function

    Public Function status_text() As String
        Return IIf(linked, "s_link_on", "s_link_off")
    End Function

    Public Sub send(ByVal b As Byte(), ByVal dest As EndPoint)
        sock.SendTo(b, dest)
    End Sub

    ''' <summary>
    ''' The answer to the mDNS query: PTR, SRV, TXT and A records. The service instance label is
    ''' "Setup - " and the real name, so the name starts at offset 49.
    ''' </summary>
    Public Function mdns_answer() As Byte()
        Dim m As New MemoryStream
        Dim inst As String = "Setup - " & Name
        put(m, 0, 0, &H84, 0, 0, 0, 0, 4, 0, 0, 0, 0)
        label(m, "_http") : label(m, "_tcp") : label(m, "local") : put(m, 0)
        record(m, 12, inst.Length + 3)
        label(m, inst) : put(m, &HC0, 12)
        put(m, &HC0, 40) : record(m, 33, Name.Length + 9) : put(m, 0, 0, 0, 0, 0, 80)
        Dim host As Integer = m.Length
        label(m, Name) : put(m, &HC0, 23)
        put(m, &HC0, 40) : record(m, 16, 1) : put(m, 0)
        put(m, &HC0, host) : record(m, 1, 4)
        m.Write(IPAddress.Parse(Ip).GetAddressBytes(), 0, 4)
        Return m.ToArray()
    End Function

    Private Sub put(ByVal m As MemoryStream, ByVal ParamArray b As Integer())
        For Each x As Integer In b
            m.WriteByte(x)
        Next
    End Sub

    Private Sub label(ByVal m As MemoryStream, ByVal s As String)
        m.WriteByte(s.Length)
        m.Write(Encoding.ASCII.GetBytes(s), 0, s.Length)
    End Sub

    Private Sub record(ByVal m As MemoryStream, ByVal type As Integer, ByVal length As Integer)
        put(m, 0, type, 0, 1, 0, 0, 0, 120, length >> 8, length And &HFF)
    End Sub

    ''' <summary>
    ''' One command in a datagram: a 16-bit sequence number, then the line. The answer repeats the
    ''' number, then the output and the prompt.
    ''' </summary>
    Private Sub serve_udp()
        Dim b(65535) As Byte
        Do
            Dim r As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim n As Integer = sock.ReceiveFrom(b, r)
            If n >= 2 And Not silent() Then
                Dim out As Byte() = Encoding.UTF8.GetBytes("  " & run(Encoding.UTF8.GetString(b, 2, n - 2), CType(r, IPEndPoint).Address) & PROMPT)
                out(0) = b(0)
                out(1) = b(1)
                sock.SendTo(out, r)
            End If
        Loop
    End Sub

    Private Sub serve_telnet()
        Dim l As New TcpListener(IPAddress.Parse(Ip), 23)
        l.Start()
        Do
            Dim c As TcpClient = l.AcceptTcpClient()
            KvmUnit.start(Sub() session(c))
        Loop
    End Sub

    ''' <summary>
    ''' A login shell: any user name, no password. It ends at a reboot or when the unit goes silent.
    ''' </summary>
    Private Sub session(ByVal c As TcpClient)
        Using c
            Dim st As NetworkStream = c.GetStream()
            Dim rd As New StreamReader(st, Encoding.UTF8)
            Dim boot As Integer = boots
            If silent() Then
                Return
            End If
            write(st, "login: ")
            If rd.ReadLine() Is Nothing Then
                Return
            End If
            write(st, PROMPT)
            Do
                Dim line As String = rd.ReadLine()
                If line Is Nothing OrElse silent() OrElse boot <> boots Then
                    Return
                End If
                write(st, run(line.TrimEnd(ControlChars.Cr), CType(c.Client.RemoteEndPoint, IPEndPoint).Address) & PROMPT)
            Loop
        End Using
    End Sub

    Private Sub write(ByVal st As NetworkStream, ByVal s As String)
        Dim b As Byte() = Encoding.UTF8.GetBytes(s)
        st.Write(b, 0, b.Length)
    End Sub

    ''' <summary>
    ''' Carries out one shell command line and returns what it prints.
    ''' </summary>
    Public Function run(ByVal line As String, ByVal from As IPAddress) As String
        SyncLock Me
            If line.StartsWith("./astparam ") Then
                Return astparam(line.Substring(11))
            ElseIf line.StartsWith("e e_custom_name:") Then
                params("rw")("custom_name") = unquote(line.Substring(16))
                saved("rw")("custom_name") = params("rw")("custom_name")
                Return ""
            End If
            Select Case line
                Case "cat /etc/version"
                    Return Version & vbLf
                Case "cat /var/dip"
                    Return Ip.Split("."c)(3).PadLeft(4, "0"c) & vbLf
                Case "ifconfig eth0"
                    Return String.Format("eth0      Link encap:Ethernet  HWaddr {0}" & vbLf & "          inet addr:{1}  Mask:{2}" & vbLf, Mac, Ip, Mask)
                Case "./ast_send_event -1 e_stop_link"
                    linked = False
                    Return ""
                Case "reboot"
                    silent_until = Now.AddSeconds(3)
                    boots += 1
                    load_saved()
                    Return ""
                Case "./snapshot"
                    snapshot(New IPEndPoint(from, 7777))
                    Return ""
            End Select
            Return "-sh: " & line.Split(" "c)(0) & ": not found" & vbLf
        End SyncLock
    End Function

    ''' <summary>
    ''' ./astparam [ro|rw] g KEY, s KEY [VALUE], save, or reset. g without a set reads the written
    ''' value, else the factory one; s and save without a set act on the written one.
    ''' </summary>
    Private Function astparam(ByVal args As String) As String
        Dim which As String = ""
        If args.StartsWith("ro ") Or args.StartsWith("rw ") Then
            which = args.Substring(0, 2)
            args = args.Substring(3)
        End If
        Dim w As String() = args.Split(New Char() {" "c}, 3)
        Dim v As String = Nothing
        Select Case w(0)
            Case "g"
                If which <> "ro" AndAlso params("rw").TryGetValue(w(1), v) Then
                    Return v & vbLf
                ElseIf which <> "rw" AndAlso params("ro").TryGetValue(w(1), v) Then
                    Return v & vbLf
                End If
            Case "s"
                params(IIf(which = "ro", "ro", "rw"))(w(1)) = IIf(w.Length > 2, unquote(w(2)), "")
            Case "save"
                Dim p As String = IIf(which = "ro", "ro", "rw")
                saved(p) = New Dictionary(Of String, String)(params(p))
            Case "reset"
                params("rw").Clear()
                saved("rw").Clear()
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Draws a 240x135 JPEG with the unit's name and a counter, and sends it in frames of at most
    ''' 1501 bytes: frame and chunk number (big-endian, 16 bits each), chunks 0, 1, 2, ..., then
    ''' chunk 65535 to end it.
    ''' </summary>
    Private Sub snapshot(ByVal dest As IPEndPoint)
        frame = (frame + 1) And &HFFFF
        Dim jpg As Byte()
        Using bmp As New Bitmap(240, 135), g As Graphics = Graphics.FromImage(bmp), m As New MemoryStream
            g.Clear(Color.DarkSlateBlue)
            g.DrawString(Name & vbLf & "#" & frame, New Font(FontFamily.GenericSansSerif, 14), Brushes.White, 10, 40)
            bmp.Save(m, Imaging.ImageFormat.Jpeg)
            jpg = m.ToArray()
        End Using
        Dim chunk As Integer = 0
        For pos As Integer = 0 To jpg.Length - 1 Step 1497
            Dim n As Integer = Math.Min(1497, jpg.Length - pos)
            send(New Byte() {frame >> 8, frame And &HFF, chunk >> 8, chunk And &HFF}.Concat(jpg.Skip(pos).Take(n)).ToArray(), dest)
            chunk += 1
        Next
        send(New Byte() {frame >> 8, frame And &HFF, &HFF, &HFF}, dest)
    End Sub
End Class
