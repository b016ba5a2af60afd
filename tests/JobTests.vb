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
        ' Runs the program under mono from the test binary's folder, with HOME pointed at the
        ' given directory so that the settings it saves land there.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "KVMoIPSetting.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = home
        Dim p As Process = Process.Start(info)
        Try
            ' WaitWindow pumps this thread's forms while it polls xdotool, and returns the X
            ' window id once a visible window has exactly this title.
            Dim nic As Long = WaitWindow("Choose a NIC")
            Thread.Sleep(1000)
            If pick Then
                ' Two clicks at fixed points in the NIC dialog, half a second apart, make the
                ' pick; they depend on the dialog's layout.
                Xdotool("mousemove --window " & nic & " 300 62 click 1 sleep 0.5 mousemove --window " & nic & " 300 97 click 1")
            End If
            Xdotool("mousemove --window " & WaitWindow("OK") & " 5 5 click 1")
            ' The main window's title ends with the chosen address, so finding it proves which
            ' card was taken; CloseWindow then closes it like a close button.
            CloseWindow(WaitWindow(title))
            ' The program must exit within 10 s of its window closing.
            Assert.True(p.WaitForExit(10000), "the program ends with its window")
        Finally
            ' Kills the program if a step failed, so it does not stay running into the next test.
            If Not p.HasExited Then
                p.Kill()
            End If
        End Try
    End Sub

    <Fact>
    Sub Job1_StartPicksTheCardAndRemembersIt()
        OnUi(Sub()
            ' A new unique HOME per run means no user.config exists yet.
            Dim home As String = Path.Combine(Path.GetTempPath(), "kvm-home-" & Guid.NewGuid().ToString("N"))
            Dim title As String = "KVM over IP Setting Ver 5.7 (20200915) - 10.77.0.2"
            ' Nothing saved yet: the user picks the second address.
            StartAndClose(home, True, title)
            ' Single() fails unless exactly one user.config was written under the new home, and it
            ' must hold the chosen address.
            Assert.Contains("<value>10.77.0.2</value>", File.ReadAllText(Directory.GetFiles(home, "user.config", SearchOption.AllDirectories).Single()))
            ' The next start preselects it.
            StartAndClose(home, False, title)
        End Sub)
    End Sub

    <Fact>
    Sub Job2_FindsAndListsTheUnits()
        WithMain(Sub(f)
            ' Cells joins a row's cells with "|": an empty custom name first, then the IP, casting
            ' mode, video wall flag, and so on; the last cell is the unit's MAC without colons.
            Assert.Equal("|10.77.0.11|Multicast|N|Y|Type1, 115200bps|A7.1.0|024B56000011", Cells(f, TX))
            Assert.Equal("|10.77.0.12|Multicast|N|Y|Type1, 115200bps|A7.1.0|024B56000012", Cells(f, RX))
            ' The lab holds TX and FAR_TX as transmitters and RX and OLD_RX as receivers.
            Assert.Equal({"Transmitter: 2", "Receiver: 2", "Total: 4"}, {f.lblTransmitter.Text, f.lblReceiver.Text, f.lbl_total.Text})
        End Sub)
    End Sub

    <Fact>
    Sub Job3_OlderUnits()
        WithMain(Sub(f)
            ' On the PC's subnet the details are read through a login.
            Assert.Equal("|10.77.0.13|Multicast|N|Y|Type1, 115200bps|A6.2.0|024B56000013", Cells(f, OLD_RX))
            ' On another subnet: IP and version only, and no dialog.
            Assert.Equal("|10.78.0.21|||||A6.2.0|", Cells(f, FAR_TX))
            Dim opened As Boolean = False
            ' The timer cancels any Detail dialog that shows; disposing it after DoubleClick
            ' returns stops the wait, so opened stays False if none showed.
            Using Answer(Of Detail)(Sub(d)
                                        opened = True
                                        d.btnCancel.PerformClick()
                                    End Sub)
                DoubleClick(f.dgvTx, Row(f, FAR_TX).Index)
            End Using
            Assert.False(opened)
        End Sub)
    End Sub

    <Fact>
    Sub Job4_SilentUnitLeavesAndComesBack()
        Try
            WithMain(Sub(f)
                f.btnPreview.PerformClick()
                ' Preview labels read "N. Tx: ip", so EndsWith matches this TX in any slot.
                Dim slot As Func(Of Boolean) = Function() CheckBonjour.frmPreview.Controls.OfType(Of Label).Any(Function(l) l.Text.EndsWith("Tx: 10.77.0.11"))
                Assert.True(slot())
                Silence(TX, True)
                ' When its row is to go, the forms' thread takes the unit's lock, as the Detail
                ' dialog's Save does: the pooling thread must not hold it while it waits for them.
                ' The pass before lets its own calls to the forms through; the next one removes it.
                Dim d As device = CType(GetType(AV950Setting).GetField("dev_list", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), SortedList)(TX)
                Assert.True(WaitFor(Function() d.Ping_Times = 4 And d.Pooling_times = 4, 45))
                ' Pumps the forms for about half a second so the calls the pooling thread queued
                ' can run.
                For k As Integer = 1 To 10
                    Application.DoEvents()
                    Thread.Sleep(50)
                Next
                Thread.Sleep(2000)
                ' From the forms' thread, tries the lock on the device itself for 3 s; failure
                ' means the pooling thread holds it while waiting on the forms. The lock is
                ' released at once.
                Assert.True(Monitor.TryEnter(d, 3000), "no deadlock")
                Monitor.Exit(d)
                Assert.True(WaitFor(Function() Row(f, TX) Is Nothing, 45), "the silent unit leaves")
                ' The transmitter count drops from 2 to 1 and the total from 4 to 3.
                Assert.Equal({"Transmitter: 1", "Total: 3"}, {f.lblTransmitter.Text, f.lbl_total.Text})
                Assert.False(slot())
                Silence(TX, False)
                Assert.True(WaitFor(Function() Row(f, TX) IsNot Nothing And slot()), "it comes back")
            End Sub)
        Finally
            ' Always removes the .silent file; otherwise OpenMain in later tests would never see
            ' four units.
            Silence(TX, False)
        End Try
    End Sub

    <Fact>
    Sub Job5_DetailSaveWritesAndReboots()
        ' Writes and saves a baud rate in the user-written set through UDP, so it survives the
        ' unit's reboot.
        Unit(TX).set_section("s0_baudrate", "230400-8n1", False)
        Unit(TX).save(False)
        Try
            WithMain(Sub(f)
                ' This timer is not disposed; it stops itself once the dialog shows.
                Answer(Of Detail)(Sub(d)
                                      Assert.Equal({"", "Multicast", "00", "00"}, {d.txtDeviceName.Text, d.cmbCastingMode.Text, d.txtMulticastIP2.Text, d.txtMulticastIP3.Text})
                                      d.txtDeviceName.Text = "Desk 1"
                                      ' Index 1 is the mode the row later shows as Unicast.
                                      d.cmbCastingMode.SelectedIndex = 1
                                      d.btnSave.PerformClick()
                                  End Sub)
                DoubleClick(f.dgvTx, Row(f, TX).Index)
                ' The row goes at once after Save, since the unit reboots and falls silent.
                Assert.Null(Row(f, TX))
                ' A baud rate that the dialog does not list stays as it is.
                Assert.True(WaitFor(Function() Cells(f, TX) = "Desk 1|10.77.0.11|Unicast|N|Y|Type1, 230400bps|A7.1.0|024B56000011", 30), "it comes back with the new values")
            End Sub)
        Finally
            ' Clears the written set, so later tests see the factory values again.
            Unit(TX).reset_to_default()
        End Try
    End Sub

    <Fact>
    Sub Job6_FactoryDefault()
        Dim u As device = Unit(RX)
        u.set_section("en_video_wall", "y", False)
        u.save(False)
        WithMain(Sub(f)
            Assert.Equal("Y", Row(f, RX).Cells(3).Value)
            ' Answers the confirmation box titled "Factory Default" with Yes.
            Answer(Of Form)(Sub(m) Click(m, "Yes"), "Factory Default")
            Dim dialog As Detail = Nothing
            Answer(Of Detail)(Sub(d)
                                  dialog = d
                                  d.btnFactory.PerformClick()
                              End Sub)
            DoubleClick(f.dgvRx, Row(f, RX).Index)
            Assert.True(dialog.IsDisposed, "no dialog is left for its message box to lay out at exit")
            Assert.Null(Row(f, RX))
            ' The video wall cell goes back from Y to N.
            Assert.True(WaitFor(Function() Cells(f, RX) = "|10.77.0.12|Multicast|N|Y|Type1, 115200bps|A7.1.0|024B56000012", 30), "it comes back with factory values")
        End Sub)
    End Sub

    <Fact>
    Sub Job7_PreviewShowsEachTx()
        WithMain(Sub(f)
            f.btnPreview.PerformClick()
            ' The slot number is the TX row's index plus one; Shows also needs a picture in the
            ' PictureBox after the label.
            Assert.True(WaitFor(Function() Shows(CheckBonjour.frmPreview, (Row(f, TX).Index + 1) & ". Tx: 10.77.0.11")))
            ' Each new picture lets the one before it go.
            Dim box As PictureBox = CheckBonjour.frmPreview.Controls.OfType(Of PictureBox).Single()
            Dim first As Image = box.Image
            Assert.True(WaitFor(Function() box.Image IsNot first))
            ' Width on a disposed Image throws ArgumentException, which proves the old picture was
            ' let go.
            Assert.Throws(Of ArgumentException)(Function() first.Width)
        End Sub)
    End Sub

    <Fact>
    Sub Job8_RowMenu()
        WithMain(Sub(f)
            ' RowY gives the vertical middle of the TX row.
            RightClick(f.dgvTx, RowY(f.dgvTx, Row(f, TX).Index))
            Assert.True(f.mnuCell.Visible)
            Assert.Equal("Tx 10.77.0.11", f.mnuItemTitle.Text)
            Choose(f, f.mnuItemPreivew)
            ' A preview opened from the menu is owned by the main window and shows this TX alone,
            ' in slot 1.
            Assert.True(WaitFor(Function() f.OwnedForms.OfType(Of Preview).Any(Function(p) Shows(p, "1. Tx: 10.77.0.11"))), "a preview of that TX alone")
            Dim title As String = Nothing
            Answer(Of Detail)(Sub(d)
                                  title = d.Text
                                  d.btnCancel.PerformClick()
                              End Sub)
            RightClick(f.dgvRx, RowY(f.dgvRx, Row(f, RX).Index))
            Assert.Equal("Rx 10.77.0.12", f.mnuItemTitle.Text)
            Choose(f, f.mnuItemDetail)
            ' Choose returns only after the modal dialog is cancelled, so its title is set by
            ' then.
            Assert.Equal("RX: 10.77.0.12", title)
            Assert.False(f.mnuCell.Visible)
            ' A right-click near the grid's bottom edge, away from the rows, leaves the menu
            ' hidden.
            RightClick(f.dgvRx, f.dgvRx.Height - 5)
            Assert.False(f.mnuCell.Visible)
        End Sub)
    End Sub

    <Fact>
    Sub Job9_ClosingTheMainWindowClosesThePreviews()
        Dim previews As New List(Of Preview)
        WithMain(Sub(f)
            f.btnPreview.PerformClick()
            previews.Add(CheckBonjour.frmPreview)
            RightClick(f.dgvTx, RowY(f.dgvTx, Row(f, TX).Index))
            Choose(f, f.mnuItemPreivew)
            previews.AddRange(f.OwnedForms.OfType(Of Preview))
        End Sub)
        ' Checked after WithMain has shut the main window: both previews must be disposed and the
        ' shared preview reference cleared.
        Assert.Equal(2, previews.Count)
        Assert.True(previews.All(Function(p) p.IsDisposed))
        Assert.Null(CheckBonjour.frmPreview)
    End Sub
End Class
