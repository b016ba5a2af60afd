Imports System.Net.Sockets

''' <summary>
''' The rules that the jobs rest on, where a job's test does not reach them.
''' </summary>
Public Class RuleTests

    <Fact>
    Sub Discovery_ThroughProbesAlone()
        ' With the mDNS port taken, the program falls back to the probes to 225.1.0.0:3333.
        Using mdns As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            ' ReuseAddress is turned off before Bind so that no other socket can share the port
            ' this one takes.
            mdns.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, False)
            ' The PC's mDNS port stays held until the Using block ends, so discovery must succeed
            ' without it.
            mdns.Bind(New IPEndPoint(IPAddress.Parse(PC), 5353))
            WithMain(Sub(f)
                ' A datagram on the answers' port without the status and name markers is passed
                ' over: the answers to the probes after it are still heard.
                Using s As New UdpClient(New IPEndPoint(IPAddress.Parse("10.77.0.2"), 0))
                    ' A four-byte datagram carries neither marker, so it tests that one unreadable
                    ' packet does not stop the listener.
                    s.Send({1, 2, 3, 4}, 4, PC, 3334)
                End Using
                ' The condition never turns true, so this only waits out the full span of 4 before
                ' the check below.
                WaitFor(Function() False, 4)
                ' The test passes once Label2's text has left its "UDP:0," starting state within
                ' 5.
                Assert.True(WaitFor(Function() Not f.Label2.Text.StartsWith("UDP:0,"), 5))
            End Sub)
        End Using
    End Sub

    <Fact>
    Sub Device_ReadsTheThreeKindsOfValue_AndGetsNothingFromASilentUnit()
        ' The unit's settings are changed on the unit itself, so the Finally below restores them
        ' even when an assertion fails.
        Dim u As device = Unit(RX)
        Try
            u.set_section("s0_baudrate", "9600-8n1", False)
            u.set_section("custom_name", "Bob's RX", False)
            ' The baud rate reads back as the written 9600-8n1 by GET_AUTO and GET_RW, but GET_RO
            ' still gives the default 115200-8n1. A key without a value, such as gatewayip, yields
            ' "".
            Assert.Equal({"9600-8n1", "9600-8n1", "115200-8n1", "Bob's RX", ""},
                         {u.get_section("s0_baudrate", GET_AUTO), u.get_section("s0_baudrate", GET_RW), u.get_section("s0_baudrate", GET_RO),
                          u.get_section("custom_name", GET_AUTO), u.get_section("gatewayip", GET_RW)})
        Finally
            u.reset_to_default()
        End Try
        ' Silence is undone in its own Finally, so later tests do not meet a muted unit.
        Silence(RX, True)
        Try
            ' send_read takes a command and the prompt to read up to, and from a silent unit it
            ' returns an empty string.
            Assert.Equal("", u.send_read("cat /etc/version", "/usr/local/bin # "))
        Finally
            Silence(RX, False)
        End Try
    End Sub

    <Fact>
    Sub Detail_NameAloneNeedsNoReboot_AndCancelChangesNothing()
        Try
            WithMain(Sub(f)
                ' A7 sends it as an event, A6.2 writes and saves it through its telnet session.
                For Each ip As String In {TX, OLD_RX}
                    ' The handler is registered before the double-click, so it is in place when
                    ' the Detail dialog appears.
                    Answer(Of Detail)(Sub(d)
                                          d.txtDeviceName.Text = "Name " & ip
                                          d.btnSave.PerformClick()
                                      End Sub)
                    ' IIf picks the TX grid for the TX address and the RX grid for OLD_RX.
                    DoubleClick(IIf(ip = TX, f.dgvTx, f.dgvRx), Row(f, ip).Index)
                    Assert.NotNull(Row(f, ip))
                    Assert.Equal("Name " & ip, Row(f, ip).Cells(0).Value)
                    ' Reading through GET_RW checks that the name reached the unit, not only the
                    ' grid row.
                    Assert.Equal("Name " & ip, Unit(ip).get_section("custom_name", GET_RW))
                Next
                ' Both the name and the casting mode are changed before Cancel, so the checks
                ' below show that neither was applied.
                Answer(Of Detail)(Sub(d)
                                      d.txtDeviceName.Text = "Other"
                                      d.cmbCastingMode.SelectedIndex = 1
                                      d.btnCancel.PerformClick()
                                  End Sub)
                DoubleClick(f.dgvTx, Row(f, TX).Index)
                ' The row keeps the saved name and the Multicast mode, and the unit below keeps
                ' multicast_on=y.
                Assert.StartsWith("Name 10.77.0.11|10.77.0.11|Multicast|", Cells(f, TX))
                Assert.Equal("y", Unit(TX).get_section("multicast_on", GET_AUTO))
            End Sub)
        Finally
            Unit(TX).reset_to_default()
            Unit(OLD_RX).reset_to_default()
        End Try
    End Sub

    ''' <summary>
    ''' The default pairs are assigned first and the extra values after them, so a value such as
    ''' "hostname_id=1234" replaces the default "hostname_id=0000". A pair with nothing after "="
    ''' stores "".
    ''' </summary>
    Private Shared Function Dialog(ByVal mode As Integer, ByVal version As String, ByVal ParamArray values As String()) As Detail
        Dim dev As New device("10.77.0.99", Nothing, True) With {.Mode = mode, .Version = version, .Real_name = "ast-x"}
        For Each kv As String In ("custom_name= ip_mode=autoip ipaddr= netmask= gatewayip= multicast_ip_prefix=225.0 multicast_on=y " &
                                  "en_video_wall=n no_usb=n no_soip=n soip_type2=n s0_baudrate=115200-8n1 ethaddr= hostname_id=0000 " &
                                  "conn_method=0 hostname_user=0,0000 hostname_mul=0000 conn_txip= ch_select=0000").Split(" "c).Concat(values)
            dev.detail_list(kv.Split("="c)(0)) = kv.Split("="c)(1)
        Next
        Dim d As New Detail(dev)
        ' The form is shown before it is returned, so the tests read and click the controls of a
        ' displayed form.
        d.Show()
        Return d
    End Function

    <Fact>
    Sub Detail_MulticastIdOfATx_BeforeAndFromA7()
        OnUi(Sub()
            Dim d As Detail = Dialog(1, "A6.2.0", "hostname_id=1234")
            ' On A6.2 the ID 1234 splits into one digit and three digits. Entering 7 then saves as
            ' 1 followed by 007, giving 1007.
            Assert.Equal({"1", "234"}, {d.cmbMulticastIP2.Text, d.txtMulticastIP3.Text})
            d.txtMulticastIP3.Text = "7"
            d.btnSave.PerformClick()
            Assert.Equal("1007", d.detail_list("hostname_id"))
            d = Dialog(1, "A7.1.0", "hostname_id=1234")
            ' From A7 the same ID splits two and two. Entries of 5 and 123 save as the four digits
            ' 0523.
            Assert.Equal({"12", "34"}, {d.txtMulticastIP2.Text, d.txtMulticastIP3.Text})
            d.txtMulticastIP2.Text = "5"
            d.txtMulticastIP3.Text = "123"
            d.btnSave.PerformClick()
            Assert.Equal("0523", d.detail_list("hostname_id"))
        End Sub)
    End Sub

    <Fact>
    Sub Detail_ConnectionMethodOfAnRx()
        OnUi(Sub()
            ' A5: the mode and the ID live in hostname_user.
            Dim d As Detail = Dialog(2, "A5.3.0", "conn_method=", "hostname_user=1,0234")
            ' On A5 the part after the comma, 0234, splits as "0" and "234", and the 1 before it
            ' stays when 56 is saved as "1,0056".
            Assert.Equal({"Multicast IP", "0", "234"}, {d.cmbConnMethod.Text, d.cmbMulticastIP2.Text, d.txtMulticastIP3.Text})
            d.txtMulticastIP3.Text = "56"
            d.btnSave.PerformClick()
            Assert.Equal({"", "1,0056"}, {d.detail_list("conn_method"), d.detail_list("hostname_user")})
            ' A7: TX IP under unicast; under multicast it falls back to First Available.
            d = Dialog(2, "A7.1.0", "multicast_on=n", "conn_method=2", "conn_txip=10.77.0.11")
            Assert.Equal({"TX IP", "10.77.0.11"}, {d.cmbConnMethod.Text, d.txtTXIP.Text})
            ' The TX IP field is enabled only while the method is TX IP under unicast.
            Assert.True(d.txtTXIP.Enabled)
            d.txtTXIP.Text = "10.77.0.21"
            d.btnSave.PerformClick()
            Assert.Equal({"2", "10.77.0.21"}, {d.detail_list("conn_method"), d.detail_list("conn_txip")})
            ' A7: Multicast IP under multicast keeps the ID.
            d = Dialog(2, "A7.1.0", "conn_method=M", "hostname_mul=1234")
            Assert.Equal({"Multicast IP", "12", "34"}, {d.cmbConnMethod.Text, d.txtMulticastIP2.Text, d.txtMulticastIP3.Text})
            d.txtMulticastIP3.Text = "56"
            d.btnSave.PerformClick()
            Assert.Equal({"M", "1256"}, {d.detail_list("conn_method"), d.detail_list("hostname_mul")})
            d = Dialog(2, "A7.1.0", "multicast_on=n", "conn_method=2")
            ' Index 0 is the multicast mode, so the method drops to First Available, and saving
            ' writes multicast_on=y and conn_method=0.
            d.cmbCastingMode.SelectedIndex = 0
            Assert.Equal("First Available", d.cmbConnMethod.Text)
            d.btnSave.PerformClick()
            Assert.Equal({"y", "0"}, {d.detail_list("multicast_on"), d.detail_list("conn_method")})
        End Sub)
    End Sub

    <Fact>
    Sub Preview_DropsAFrameWithALostChunk_AndMovesTheRestUp()
        OnUi(Sub()
            ' The frames come from the PC's second address, as a unit's would.
            Dim gone As device = Unit("10.77.0.99")
            Dim sender As device = Unit("10.77.0.2")
            ' Both names are cleared, so the labels show "Tx: " with the address.
            gone.detail_list("custom_name") = ""
            sender.detail_list("custom_name") = ""
            Dim jpg As New MemoryStream
            Using b As New Bitmap(240, 135), g As Graphics = Graphics.FromImage(b)
                g.DrawString("frame", New Font(FontFamily.GenericSansSerif, 20), Brushes.Red, 10, 10)
                b.Save(jpg, Imaging.ImageFormat.Jpeg)
            End Using
            ' Port 0 gives the Preview's endpoint an ephemeral port on the PC address.
            Dim p As New Preview(New IPEndPoint(IPAddress.Parse(PC), 0))
            p.Show()
            Try
                p.AddSnapshot(gone, 0)
                p.AddSnapshot(sender, 1)
                Using s As New UdpClient(New IPEndPoint(IPAddress.Parse("10.77.0.2"), 0))
                    Dim send As Action(Of Integer, Integer()) =
                        Sub(frame, chunks)
                            For Each c As Integer In chunks.Concat({65535})
                                Dim part As Byte() = jpg.ToArray().Skip(c * 500).Take(If(c = 65535, 0, 500)).ToArray()
                                ' Each packet has a four-byte header of 0, the frame number, and
                                ' the chunk number as high byte then low byte, followed by up to
                                ' 500 JPEG bytes. A last packet with chunk number 65535 and no
                                ' payload follows the chunks.
                                s.Send(New Byte() {0, frame, c >> 8, c And &HFF}.Concat(part).ToArray(), part.Length + 4, PC, 7777)
                            Next
                        End Sub
                    ' The chunk count is the length divided by 500, rounded up. A 1200-byte JPEG
                    ' gives (1200+499)\500 = 3 chunks, numbered 0 to 2.
                    Dim all As Integer() = Enumerable.Range(0, CInt(jpg.Length + 499) \ 500).ToArray()
                    ' Frame 1 lacks chunk 1, so its label must not appear within 2.
                    send(1, all.Where(Function(c) c <> 1).ToArray())
                    Assert.False(WaitFor(Function() Shows(p, "2. Tx: 10.77.0.2"), 2))
                    send(2, all)
                    Assert.True(WaitFor(Function() Shows(p, "2. Tx: 10.77.0.2")))
                End Using
                ' Removing the first snapshot moves the sender's label up from 2 to 1.
                p.RemoveSnapshot(gone.Ip)
                Assert.True(Shows(p, "1. Tx: 10.77.0.2"))
            Finally
                Shut(p)
            End Try
        End Sub)
    End Sub
End Class
