Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Runtime.InteropServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share. They run on the PC's side of the lab that stubs/lab.sh makes, on a
''' display, with the stand-in units on the other side.
''' </summary>
Module Lab
    Public Const PC As String = "10.77.0.1"
    Public Const TX As String = "10.77.0.11"
    Public Const RX As String = "10.77.0.12"
    Public Const OLD_RX As String = "10.77.0.13"
    Public Const FAR_TX As String = "10.78.0.21"

    Private ui_work As New BlockingCollection(Of Action)
    Private ui_thread As Thread

    ''' <summary>
    ''' Runs a test on the one thread that makes and runs every form of the tests: Mono's forms do
    ''' not take well to a new thread for each test.
    ''' </summary>
    Sub OnUi(ByVal body As Action)
        SyncLock ui_work
            If ui_thread Is Nothing Then
                ui_thread = New Thread(Sub()
                                           For Each a As Action In ui_work.GetConsumingEnumerable()
                                               a()
                                           Next
                                       End Sub)
                ui_thread.IsBackground = True
                ui_thread.Start()
            End If
        End SyncLock
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEvent(False)
            ui_work.Add(Sub()
                            Try
                                body()
                            Catch e As Exception
                                failure = ExceptionDispatchInfo.Capture(e)
                            End Try
                            done.Set()
                        End Sub)
            done.WaitOne()
        End Using
        If failure IsNot Nothing Then
            failure.Throw()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the forms of this thread running until cond holds; False when time runs out.
    ''' </summary>
    Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until cond()
            If Now > deadline Then
                Return False
            End If
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' The main window on the PC's first address, once it lists the four units. Now and then Mono
    ''' does not bring up a new main window in a process that hosted others before (the window's
    ''' timer and calls from its threads stop); another one is then tried once.
    ''' </summary>
    Function OpenMain() As AV950Setting
        For attempt As Integer = 1 To 2
            Dim f As New AV950Setting(PC, "255.255.255.0")
            f.Show()
            If WaitFor(Function() f.dgvTx.Rows.Count + f.dgvRx.Rows.Count = 4 And f.status_txt.Text = "Ready.") Then
                Return f
            End If
            Shut(f)
        Next
        Throw New Xunit.Sdk.XunitException("the four units are not listed")
    End Function

    ''' <summary>
    ''' Closes a window and lets the calls it left queued run; then lets go of the sockets that the
    ''' stopped threads of a main window leave open, as the end of the process does: here several
    ''' main windows share one process.
    ''' </summary>
    Sub Shut(ByVal f As Form)
        f.Close()
        WaitFor(Function() False, 1)
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Runs a test on the main window, on the forms' thread, and closes the window after it.
    ''' </summary>
    Sub WithMain(ByVal body As Action(Of AV950Setting))
        OnUi(Sub()
                 Dim f As AV950Setting = OpenMain()
                 Try
                     body(f)
                 Finally
                     Shut(f)
                 End Try
             End Sub)
    End Sub

    Function Row(ByVal f As AV950Setting, ByVal ip As String) As DataGridViewRow
        Return f.dgvTx.Rows.Cast(Of DataGridViewRow).Concat(f.dgvRx.Rows.Cast(Of DataGridViewRow)).FirstOrDefault(Function(r) ip.Equals(r.Tag))
    End Function

    ''' <summary>
    ''' A row's cells joined by "|", or Nothing without a row.
    ''' </summary>
    Function Cells(ByVal f As AV950Setting, ByVal ip As String) As String
        Dim r As DataGridViewRow = Row(f, ip)
        If r Is Nothing Then
            Return Nothing
        End If
        Return String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))
    End Function

    ''' <summary>
    ''' The program's own link to a unit, to read what the unit holds.
    ''' </summary>
    Function Unit(ByVal ip As String) As device
        Return New device(ip, New IPEndPoint(IPAddress.Parse(PC), 0), True)
    End Function

    Sub Silence(ByVal ip As String, ByVal silent As Boolean)
        Dim f As String = Path.Combine(If(Environment.GetEnvironmentVariable("KVMLAB_DIR"), "/tmp/kvmlab"), ip & ".silent")
        If silent Then
            File.WriteAllText(f, "")
        Else
            File.Delete(f)
        End If
    End Sub

    ''' <summary>
    ''' Answers the next form of type T (and title, if given) that shows, while a modal dialog holds
    ''' this thread. Dispose the timer to stop waiting.
    ''' </summary>
    Function Answer(Of T As Form)(ByVal act As Action(Of T), Optional ByVal title As String = Nothing) As IDisposable
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                Dim f As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible And (title Is Nothing OrElse x.Text = title))
                                If f IsNot Nothing Then
                                    tm.Stop()
                                    act(f)
                                End If
                            End Sub
        tm.Start()
        Return tm
    End Function

    Sub Click(ByVal f As Form, ByVal button As String)
        f.Controls.Cast(Of Control).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = button).PerformClick()
    End Sub

    ''' <summary>
    ''' Raises a control's own mouse event, as a click there does.
    ''' </summary>
    Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        c.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

    Sub RightClick(ByVal dg As DataGridView, ByVal y As Integer)
        Raise(dg, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 20, y, 0))
    End Sub

    Sub Choose(ByVal f As AV950Setting, ByVal item As ToolStripItem)
        Raise(f.mnuCell, "OnItemClicked", New ToolStripItemClickedEventArgs(item))
    End Sub

    Sub DoubleClick(ByVal dg As DataGridView, ByVal row As Integer)
        Raise(dg, "OnCellMouseDoubleClick", New DataGridViewCellMouseEventArgs(0, row, 5, 5, New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)))
    End Sub

    Function RowY(ByVal dg As DataGridView, ByVal row As Integer) As Integer
        Dim r As Rectangle = dg.GetRowDisplayRectangle(row, False)
        Return r.Y + r.Height \ 2
    End Function

    ''' <summary>
    ''' A picture shows in the preview slot titled so.
    ''' </summary>
    Function Shows(ByVal p As Preview, ByVal title As String) As Boolean
        Dim l As Control = p.Controls.OfType(Of Label).FirstOrDefault(Function(x) x.Text = title)
        Return l IsNot Nothing AndAlso CType(p.Controls(p.Controls.GetChildIndex(l) + 1), PictureBox).Image IsNot Nothing
    End Function

    Function Xdotool(ByVal args As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return s.Trim()
    End Function

    ''' <summary>
    ''' The X window whose whole title is the one given, once it shows.
    ''' </summary>
    Function WaitWindow(ByVal title As String) As Long
        Dim id As Long = 0
        Assert.True(WaitFor(Function() Xdotool("search --onlyvisible --name " & """" & title.Replace("(", ".").Replace(")", ".") & """").Split(ControlChars.Lf).Any(Function(w) w <> "" AndAlso Xdotool("getwindowname " & w) = title AndAlso Long.TryParse(w, id))), title)
        Return id
    End Function

    <DllImport("libX11.so.6")>
    Private Function XOpenDisplay(ByVal name As String) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Function XInternAtom(ByVal d As IntPtr, ByVal name As String, ByVal only_if_exists As Boolean) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Function XSendEvent(ByVal d As IntPtr, ByVal w As IntPtr, ByVal propagate As Boolean, ByVal mask As IntPtr, ByVal e As Long()) As Integer
    End Function
    <DllImport("libX11.so.6")>
    Private Function XCloseDisplay(ByVal d As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Closes a window as a window manager's close button does: a WM_DELETE_WINDOW client message.
    ''' </summary>
    Sub CloseWindow(ByVal id As Long)
        Dim d As IntPtr = XOpenDisplay(Nothing)
        Dim e(23) As Long
        e(0) = 33
        e(3) = d.ToInt64()
        e(4) = id
        e(5) = XInternAtom(d, "WM_PROTOCOLS", False).ToInt64()
        e(6) = 32
        e(7) = XInternAtom(d, "WM_DELETE_WINDOW", False).ToInt64()
        XSendEvent(d, New IntPtr(id), False, IntPtr.Zero, e)
        XCloseDisplay(d)
    End Sub
End Module
