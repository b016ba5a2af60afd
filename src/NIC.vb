' Lets the user pick one local IPv4 address and its subnet mask from the interfaces the caller
' puts in nics. On load, each unicast address that passes the dotted-quad check becomes an entry
' "description [address(mask)]" in a list sorted by address. If there is no choice to make, the
' dialog closes itself with OK at once. Otherwise the combo box lists the entries and preselects
' the one matching selected_ip, and OK parses the chosen entry back into selected_ip and
' selected_net.
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Public Partial Class NIC
    Public selected_ip, selected_net, pos As String
    ''' <summary>
    ''' Last nonblank combo box choice, set by the selection handler and read by OK; it stays 0
    ''' until a selection is made.
    ''' </summary>
    Private selected_index As Integer
    Public nics() As NetworkInterface
    Private computerProperties As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        selected_ip = ComboBox1.Items(selected_index)
        selected_ip = Mid$(selected_ip, InStr(1, selected_ip, "[") + 1, InStr(1, selected_ip, "]") - InStr(1, selected_ip, "[") - 1)

        selected_net = Mid$(selected_ip, InStr(1, selected_ip, "(") + 1, InStr(1, selected_ip, ")") - InStr(1, selected_ip, "(") - 1)
        selected_ip = Mid$(selected_ip, 1, InStr(1, selected_ip, "(") - 1)
        If String.IsNullOrEmpty(selected_net) Then
            selected_net = "255.255.255.255"
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub NIC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim unicastIPInfoCol As UnicastIPAddressInformationCollection
        Dim ipslist() As String
        Dim subnet_mask As String = "255.255.255.0"
        Dim adapter As NetworkInterface
        Dim unicastIPInfo As UnicastIPAddressInformation
        Dim nicList As SortedList = New SortedList
        Dim bNICvalid As Boolean
        Dim s_nic_info As String

        If nics.Length <= 1 Then
            selected_ip = Nothing
            selected_net = "255.255.255.0"
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If

        ComboBox1.Items.Clear()
        For Each adapter In nics
            unicastIPInfoCol = adapter.GetIPProperties().UnicastAddresses
            For Each unicastIPInfo In unicastIPInfoCol
                If (unicastIPInfo.Address.ToString.Equals("127.0.0.1") = True) Then
                    bNICvalid = False
                Else
                    ' An address counts only if splitting on dots gives exactly four numeric parts
                    ' from 0 to 255, so IPv6 text such as "fe80::1" is dropped.
                    ipslist = Split(unicastIPInfo.Address.ToString(), ".")
                    bNICvalid = True
                    For Each ips In ipslist
                        If ipslist.Length <> 4 Then
                            bNICvalid = False
                            Exit For
                        End If
                        If IsNumeric(ips) = False Then
                            bNICvalid = False
                            Exit For
                        Else
                            If Val(ips) < 0 Or Val(ips) > 255 Then
                                bNICvalid = False
                                Exit For
                            End If
                        End If
                    Next
                End If
                If bNICvalid Then
                    s_nic_info = adapter.Description + " [" + unicastIPInfo.Address.ToString() + "("
                    ' subnet_mask is not reset per address, so an address without an IPv4 mask
                    ' reuses the last mask found, or 255.255.255.0.
                    If Not unicastIPInfo.IPv4Mask Is Nothing Then
                        subnet_mask = unicastIPInfo.IPv4Mask.ToString
                    End If
                    s_nic_info = s_nic_info + subnet_mask + ")]"
                    nicList.Add(unicastIPInfo.Address.ToString(), s_nic_info)
                End If
            Next
        Next

        If nicList.Count <= 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            selected_ip = Nothing
            selected_net = subnet_mask
            Me.Close()
            Exit Sub
        End If

        If nicList.Count = 1 Then
            selected_ip = nicList.GetKey(0)
            selected_net = subnet_mask
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If

        Dim bFirst As Boolean = True
        For counter = 0 To nicList.Count - 1
            Me.ComboBox1.Items.Add(nicList.GetByIndex(counter))
            If bFirst = True Then
                ' Setting SelectedIndex raises the selection handler, which records
                ' selected_index; only the first match is selected.
                If nicList.GetKey(counter).Equals(selected_ip) Then
                    bFirst = False
                    Me.ComboBox1.SelectedIndex = counter
                End If
            End If
        Next
        OK_Button.Focus()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If sender.Text <> "" Then
            OK_Button.Enabled = True
            selected_index = sender.selectedindex
        Else
            OK_Button.Enabled = False
        End If
    End Sub
End Class
