' Shows a column of thumbnail images, one per device, rebuilt from UDP datagrams. A foreground
' receive thread, started by the constructor, reassembles chunks per sending address into each
' Snapshot's buffer, queues finished images and signals an event. A display thread, started on
' Load, hands queued images to the UI thread, and when nothing arrives it asks every device for a
' new snapshot. AddSnapshot and RemoveSnapshot keep snap_list, keyed by device address, and the
' on-screen rows in step, and closing sets b_stop, which both loops poll.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO

Public Class Preview

    ''' <summary>
    ''' Per-device state: a title and picture box placed in one column by Index, the reassembly
    ''' state of the frame now arriving, and a queue of finished images.
    ''' </summary>
    Public Class Snapshot
        Private dev As device
        Private frm As Form
        Private top, left As Integer
        Public Index As Integer
        Public IP As String
        Public Title As New Label
        Public Image As New PictureBox
        Public bmpQueue As New Queue
        Public frame_no As Integer
        ''' <summary>
        ''' Number of the next chunk expected; 0 means no frame in progress and -1 marks a frame
        ''' that overflowed the buffer.
        ''' </summary>
        Public seq_no As Integer
        Public bmpLength As Integer

        ''' <summary>
        ''' An upper bound of 307200 gives 307201 bytes, the most one reassembled image may hold.
        ''' </summary>
        Public bmpBuffer(307200) As Byte

        Public Sub New(ByRef frm As Form, ByRef dev As device, ByVal Index As Integer)

            Me.dev = dev
            Me.IP = dev.Ip
            Me.frm = frm
            Me.Index = Index
            frame_no = 0
            seq_no = 0
            bmpLength = 0

            If String.IsNullOrEmpty(dev.detail_list.Item("custom_name").ToString()) Then
                Me.Title.Text = String.Format("{0}. Tx: {1}", Index + 1, dev.Ip)
            Else
                Me.Title.Text = String.Format("{0}. Tx: {1} ({2})", Index + 1, dev.detail_list.Item("custom_name").ToString(), dev.Ip)
            End If
            Me.Title.AutoSize = True
            Me.Title.Font = New Font("Microsoft Sans Serif", 9.0!)
            Me.Image.Width = 240
            Me.Image.Height = 135

            Me.Title.Visible = True
            Me.Image.Visible = True
            ' Rows stack downward: with a title height of h, Index 2 puts the title at 20 + 2*(h +
            ' 155) pixels.
            Me.Title.Top = 20 + (Index * (Me.Title.Height + Me.Image.Height + 20))
            Me.Title.Left = 10
            Me.Image.Top = Me.Title.Top + Me.Title.Height
            Me.Image.Left = Me.Title.Left

            Me.frm.Controls.Add(Me.Title)
            Me.frm.Controls.Add(Me.Image)
        End Sub

        ''' <summary>
        ''' Renumbers and moves an existing entry, used when a device is added again at a new
        ''' position or an entry above it is removed.
        ''' </summary>
        Public Sub SetIndex(ByVal Index As Integer)

            Me.Index = Index
            If String.IsNullOrEmpty(dev.detail_list.Item("custom_name").ToString()) Then
                Me.Title.Text = String.Format("{0}. Tx: {1}", Index + 1, dev.Ip)
            Else
                Me.Title.Text = String.Format("{0}. Tx: {1} ({2})", Index + 1, dev.detail_list.Item("custom_name").ToString(), dev.Ip)
            End If
            Me.Title.Top = 20 + (Index * (Me.Title.Height + Me.Image.Height + 20))
            Me.Title.Left = 10
            Me.Image.Top = Me.Title.Top + Me.Title.Height
            Me.Image.Left = Me.Title.Left
        End Sub

        Public Sub OneSnapshot()
            dev.one_snapshot()
        End Sub
    End Class

    Private b_stop As Boolean = False
    Private m_ipLocalEndPoint As IPEndPoint
    Private t_snapshot_receive As Thread
    Private t_snapshot_display As Thread
    Private evtSignal As AutoResetEvent = New AutoResetEvent(False)
    Private snap_list As SortedList = New SortedList()

    Private Delegate Sub UpdateUISnapshot(ByRef s As Snapshot, ByRef m As MemoryStream)

    Public Sub New(ByVal ipLocalEndPoint As IPEndPoint)
        MyBase.New()

        InitializeComponent()

        Me.m_ipLocalEndPoint = ipLocalEndPoint
        t_snapshot_receive = New Thread(New ThreadStart(AddressOf snapshot_receive))
        ' As a foreground thread it keeps the process alive until it ends, which happens once
        ' b_stop is set or it is aborted on close.
        t_snapshot_receive.IsBackground = False
        t_snapshot_receive.Priority = System.Threading.ThreadPriority.AboveNormal
        t_snapshot_receive.Start()
    End Sub

    Private Sub Preview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        t_snapshot_display = New Thread(New ThreadStart(AddressOf snapshot_display))
        t_snapshot_display.Start()
    End Sub

    Private Sub Preview_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        b_stop = True
        ' The pause gives both loops time to see b_stop, since receive waits at most 200 ms and
        ' display 50 ms, before any thread still running is aborted.
        Thread.Sleep(300)
        If Not t_snapshot_receive Is Nothing Then
            If t_snapshot_receive.IsAlive Then
                t_snapshot_receive.Abort()
            End If
        End If

        If Not t_snapshot_display Is Nothing Then
            If t_snapshot_display.IsAlive Then
                t_snapshot_display.Abort()
            End If
        End If
        Try
            snap_list.Clear()
        Catch ex As Exception

        End Try
        CheckBonjour.frmPreview = Nothing
    End Sub

    Public Sub AddSnapshot(ByRef dev As device, ByVal Index As Integer)
        Dim snap As Snapshot = Nothing

        If Not b_stop Then
            Try
                ' A device already shown keeps its controls and only moves to the new Index;
                ' either way one snapshot is requested, and the 20 ms pause spaces out requests
                ' when many devices are added in a row.
                If snap_list.Contains(dev.Ip) Then
                    snap = snap_list.Item(dev.Ip)
                    snap.SetIndex(Index)
                Else
                    snap = New Snapshot(Me, dev, Index)
                    SyncLock (snap_list)
                        snap_list.Add(dev.Ip, snap)
                    End SyncLock
                End If
                snap.OneSnapshot()
                Thread.Sleep(20)
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Sub RemoveSnapshot(ByVal ip As String)
        Dim i, j As Integer
        Dim snap As Snapshot

        If Not b_stop Then
            Try
                If snap_list.Contains(ip) Then
                    snap = snap_list.Item(ip)
                    Me.Controls.Remove(snap.Title)
                    Me.Controls.Remove(snap.Image)
                    j = snap.Index
                    SyncLock (snap_list)
                        snap_list.Remove(ip)
                    End SyncLock
                    ' Entries below the removed one move up a row, e.g. removing Index 1 of 0, 1,
                    ' 2 renumbers 2 to 1.
                    For i = 0 To snap_list.Count - 1
                        snap = snap_list.GetByIndex(i)
                        If snap.Index > 0 And snap.Index > j Then
                            snap.SetIndex(snap.Index - 1)
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub snapshot_receive()
        Dim readBytes As Integer = 0
        Dim readBuffer(1500) As Byte
        Dim ipepSnapshotFrom As IPEndPoint = New IPEndPoint(IPAddress.Any, 0)
        Dim sender_ip As String
        Dim snap As Snapshot
        Dim frame, chunk As Integer
        Dim sktSnapshot As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)

        Try
            sktSnapshot.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            ' Binding port 7777 on the chosen local address fails with a SocketException when
            ' another process holds it, and End then stops the whole program.
            sktSnapshot.Bind(New IPEndPoint(m_ipLocalEndPoint.Address, 7777))
        Catch ex As SocketException
            MsgBox("You can only execute one management program at the same time. This program will end.")
            End
        Catch ex As Exception
            MsgBox("Can't open UDP socket. This program will end.")
            End
        End Try

        Do While Not b_stop
            ' The timeout makes ReceiveFrom throw regularly; that becomes zero bytes, so the loop
            ' can recheck b_stop.
            sktSnapshot.ReceiveTimeout = 200
            Try
                readBytes = sktSnapshot.ReceiveFrom(readBuffer, ipepSnapshotFrom)
            Catch ex As Exception
                readBytes = 0
            End Try

            ' Every datagram starts with a four-byte header, so anything shorter, including the
            ' zero from a timeout, is skipped.
            If readBytes < 4 Then
                Continue Do
            End If
            sender_ip = ipepSnapshotFrom.Address.ToString()
            Try
                ' Read under the lock that AddSnapshot and RemoveSnapshot write under.
                SyncLock (snap_list)
                    ' Datagrams from addresses not in snap_list give Nothing and are ignored.
                    snap = snap_list.Item(sender_ip)
                End SyncLock
                If snap IsNot Nothing Then
                    ' Both header fields are big-endian 16-bit values, e.g. bytes 1 and 2 give
                    ' 258.
                    frame = (readBuffer(0) * 256 + readBuffer(1))         ' frame no
                    chunk = (readBuffer(2) * 256 + readBuffer(3))         ' seq no
                    If chunk = 65535 Then                                ' the last one
                        ' Only a frame with at least one accepted chunk is queued; after a broken
                        ' or overflowing frame seq_no is 0 or -1, so the end marker is dropped.
                        If snap.seq_no > 0 Then                                  ' a valid frame
                            ' The bound makes the array one byte longer than the data, so the copy
                            ' leaves a trailing zero.
                            Dim b(snap.bmpLength) As Byte
                            Array.Copy(snap.bmpBuffer, b, snap.bmpLength)
                            SyncLock (snap.bmpQueue)
                                snap.bmpQueue.Enqueue(b)
                            End SyncLock
                            snap.seq_no = 0
                            snap.bmpLength = 0
                            evtSignal.Set()
                        End If
                        Continue Do
                    End If
                    If chunk = 0 Then                                    ' a new frame
                        snap.seq_no = 0
                        snap.bmpLength = 0
                        snap.frame_no = frame
                    Else                                                    ' a sub frame
                        ' Chunks must arrive in order 0, 1, 2, and so on; a gap or repeat discards
                        ' the frame until the next chunk 0.
                        If chunk <> snap.seq_no Then
                            snap.seq_no = 0                                ' bad frame
                            Continue Do
                        End If
                    End If
                    snap.seq_no += 1
                    readBytes -= 4
                    ' A 1004-byte datagram adds 1000 bytes; payload that would pass the buffer end
                    ' marks the frame -1, which the next chunk check or end marker rejects.
                    If snap.bmpLength + readBytes <= snap.bmpBuffer.Length Then
                        Array.Copy(readBuffer, 4, snap.bmpBuffer, snap.bmpLength, readBytes)
                        snap.bmpLength += readBytes
                    Else
                        snap.seq_no = -1
                    End If
                End If
            Catch ex As Exception
            End Try
        Loop
        Try
            sktSnapshot.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub snapshot_display()
        Dim i As Integer
        Dim snap As Snapshot
        Dim m As MemoryStream
        Dim d As UpdateUISnapshot
        Dim ms As Integer = 100

        d = New UpdateUISnapshot(AddressOf show_image)
        Do While Not b_stop
            ' Each Set releases one wait, and each pass takes at most one queued image per
            ' snapshot, so any left over wait for a later signal.
            If evtSignal.WaitOne(50) Then
                Try
                    For i = 0 To snap_list.Count - 1
                        SyncLock (snap_list)
                            snap = snap_list.GetByIndex(i)
                        End SyncLock
                        If snap.bmpQueue.Count > 0 Then
                            Dim bArray() As Byte

                            SyncLock (snap.bmpQueue)
                                bArray = snap.bmpQueue.Dequeue
                            End SyncLock
                            m = New MemoryStream(bArray)
                            bArray = Nothing
                            ' Invoke blocks until the UI thread has shown the image, so the
                            ' picture box is only touched on the UI thread.
                            Me.Invoke(d, snap, m)
                        End If
                    Next
                Catch ex As Exception

                End Try
            Else
                ' With no image arriving, each device is asked for a snapshot 20 ms apart, and the
                ' loop leaves at once if b_stop turns true.
                Thread.Sleep(ms)
                Try
                    i = 0
                    Do While i < snap_list.Count
                        If b_stop Then
                            Exit Sub
                        End If
                        SyncLock (snap_list)
                            snap = snap_list.GetByIndex(i)
                        End SyncLock
                        snap.OneSnapshot()
                        Thread.Sleep(20)
                        i += 1
                    Loop
                Catch ex As Exception

                End Try
                ' The idle pause shrinks as devices are added: 10 devices give 1000 - 200 = 800
                ' ms, and from 45 devices on it stays at the 100 ms floor.
                ms = 1000 - (snap_list.Count * 20)
                If ms < 100 Then
                    ms = 100
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke and disposes the stream it is given.
    ''' </summary>
    Private Sub show_image(ByRef s As Snapshot, ByRef m As MemoryStream)
        Dim old As Image = s.Image.Image

        ' A copy, because the stream is closed below and an image read from a stream needs it.
        ' The image read and the one shown before are let go.
        Using src As Image = Image.FromStream(m)
            s.Image.Image = New Bitmap(src)
        End Using
        If old IsNot Nothing Then
            old.Dispose()
        End If
        m.Dispose()
    End Sub
End Class
