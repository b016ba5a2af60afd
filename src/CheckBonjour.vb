' Startup module that picks a local IPv4 address and opens the AV950Setting dialog with that
' address and a network mask. It scans all network interfaces, and shows the NIC dialog only when
' more than one non-loopback address exists; the choice is saved to settings for the next run. It
' also holds shared globals: a debug flag gating file logging, mutexes, a preview form reference
' and a sequence counter.
Imports System.Threading

Module CheckBonjour
    Public JDEBUG As Boolean = False
    Public INIT As Boolean = False
    Public jlock As New Mutex
    Public gMutex As New Mutex

    Public frmPreview As Preview = Nothing

    Public gSequenceID As UInt16

    Public Sub ToLog(ByVal msg As String)
        ' Logging is off unless JDEBUG is set, and jlock serializes appends from different
        ' threads.
        If Not JDEBUG Then Return
        jlock.WaitOne()
        Try
            System.IO.File.AppendAllText("d:\log.txt", msg & vbCrLf)
        Finally
            jlock.ReleaseMutex()
        End Try
    End Sub


    Public Const MODE_HOST As Integer = 1
    Public Const MODE_CLIENT As Integer = 2

    Public Const GET_AUTO As Integer = 1
    Public Const GET_RW As Integer = 2
    Public Const GET_RO As Integer = 3

    <STAThread>
    Public Sub main()
        Dim allMyNics As System.Net.NetworkInformation.NetworkInterface() = _
                System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

        Dim MCAST_IP As String = vbNullString
        Dim MCAST_MASK As String
        Dim count As Int32 = 0
        Dim default_ip As Object = My.Settings.LocalIP

        For Each aNic In allMyNics
            Dim unicastsIp As System.Net.NetworkInformation.UnicastIPAddressInformationCollection = aNic.GetIPProperties.UnicastAddresses
            For Each IPinfo In unicastsIp
                ' count includes IPv6 addresses too, so one IPv4 address plus one IPv6 address
                ' still opens the dialog. MCAST_IP keeps the last IPv4 address seen.
                If Not IPinfo.Address.ToString.Equals("127.0.0.1") Then
                    ' Only an IPv4 address is taken, as the NIC dialog lists IPv4 alone.
                    If IPinfo.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        MCAST_IP = IPinfo.Address.ToString
                    End If
                    count += 1
                End If
            Next
        Next

        ' This mask is used when only one address exists; the dialog supplies its own mask
        ' otherwise.
        MCAST_MASK = "255.255.255.0"

        If MCAST_IP Is Nothing Then
            MsgBox("You have no NIC. This program will be terminated.")
            End
        ElseIf count > 1 Then
            Dim nIP As New NIC()
            nIP.nics = allMyNics
            ' The address saved on the previous run is passed as the preselection, and cancelling
            ' the dialog ends the program.
            nIP.selected_ip = default_ip
            If nIP.ShowDialog() = DialogResult.OK Then
                MCAST_IP = nIP.selected_ip
                MCAST_MASK = nIP.selected_net
                If MCAST_IP Is Nothing Then
                    MsgBox("You have no NIC. This program will be terminated.")
                    End
                End If
                My.Settings.LocalIP = MCAST_IP
                My.Settings.Save()
            Else
                End
            End If
        End If

        gSequenceID = 0
        Dim av As New AV950Setting(MCAST_IP, MCAST_MASK)
        av.ShowDialog()
    End Sub
End Module
