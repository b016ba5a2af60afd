''' <summary>
''' One test for each job of the program, through its own forms and classes, against the stand-in
''' units.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Starts the program as a user does, picks the second address in the NIC dialog if told
    ''' to, presses OK, and closes the main window once it shows with the title given.
    ''' </summary>
    Private Sub StartAndClose(ByVal home As String, ByVal pick As Boolean, ByVal title As String)
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KVMoIPSetting.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = home
        Dim p As Process = Process.Start(info)
        Try
            Dim nic As Long = WaitWindow("Choose a NIC")
            Thread.Sleep(1000)
            If pick Then
                Xdotool("mousemove --window " & nic & " 300 62 click 1 sleep 0.5 mousemove --window " & nic & " 300 97 click 1")
            End If
            Xdotool("mousemove --window " & WaitWindow("OK") & " 5 5 click 1")
            CloseWindow(WaitWindow(title))
            Assert.True(p.WaitForExit(10000), "the program ends with its window")
        Finally
            If Not p.HasExited Then
                p.Kill()
            End If
        End Try
    End Sub

    <Fact>
    Sub Job1_StartPicksTheCardAndRemembersIt()
        Dim home As String = Path.Combine(Path.GetTempPath(), "kvm-home-" & Guid.NewGuid().ToString("N"))
        Dim title As String = "KVM over IP Setting Ver 5.7 (20200915) - 10.77.0.2"
        ' Nothing saved yet: the user picks the second address.
        StartAndClose(home, True, title)
        Assert.Contains("<value>10.77.0.2</value>", File.ReadAllText(Directory.GetFiles(home, "user.config", SearchOption.AllDirectories).Single()))
        ' The next start preselects it.
        StartAndClose(home, False, title)
    End Sub

    <Fact>
    Sub Job2_FindsAndListsTheUnits()
        Dim f As AV950Setting = OpenMain()
        Try
            Assert.Equal("|10.77.0.11|Multicast|N|Y|Type1, 115200bps|A7.1.0|024B56000011", Cells(f, TX))
            Assert.Equal("|10.77.0.12|Multicast|N|Y|Type1, 115200bps|A7.1.0|024B56000012", Cells(f, RX))
            Assert.Equal({"Transmitter: 2", "Receiver: 2", "Total: 4"}, {f.lblTransmitter.Text, f.lblReceiver.Text, f.lbl_total.Text})
        Finally
            f.Close()
        End Try
    End Sub
End Class
