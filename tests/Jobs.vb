' The jobs of both programs, driven through frmMain as a user does, against the sensor stand-in.
Imports System.IO
Imports System.IO.Ports

''' <summary>
''' Abstract base for the tests of both programs. xUnit runs every inherited Fact once on each
''' concrete subclass, with a new instance per test, and calls Dispose after each one. The
''' subclasses supply the form and the values that differ between the two programs.
''' </summary>
Public MustInherit Class Jobs
    Implements IDisposable
    Protected MustOverride Function NewForm() As Form
    ' The slider and the readout under it after Connect to a new device (threshold 1000).
    Protected MustOverride ReadOnly Property Connected As Integer
    ''' <summary>
    ''' For FFTADJ5 this is "40" with the slider at 1000, and for FFTADJ8 it is "1000" with the
    ''' slider at 40, so the slider and the readout swap roles between the two programs.
    ''' </summary>
    Protected MustOverride ReadOnly Property ConnectedReadout As String
    ''' <summary>
    ''' SliderMin is where the slider must rest after a disconnect, and SliderMax is where a typed
    ''' value above the range must land.
    ''' </summary>
    Protected MustOverride ReadOnly Property SliderMin As Integer
    Protected MustOverride ReadOnly Property SliderMax As Integer
    ' A slider position and the H frame it sends.
    Protected MustOverride ReadOnly Property Moved As Integer
    Protected MustOverride ReadOnly Property MovedFrame As String

    ''' <summary>
    ''' EndExits sets this to Nothing after disposing the form itself, so Dispose skips it.
    ''' </summary>
    Protected Form As Form
    ''' <summary>
    ''' Every device handed to Open ends up here, so Dispose kills each socat and deletes each temp
    ''' folder, even when a test fails.
    ''' </summary>
    Protected ReadOnly Devices As New List(Of Device)

    ''' <summary>
    ''' Devices are created before the form, so their pty links already exist when the form lists
    ''' ports. The 300 ms pump lets the form's start-up events run. The result is Nothing when no
    ''' device is given.
    ''' </summary>
    Protected Function Open(ByVal ParamArray devs() As Device) As Device
        Devices.AddRange(devs)
        Form = NewForm()
        Form.Show()
        Pump(300)
        Return devs.FirstOrDefault()
    End Function

    Protected Sub Connect(ByVal dev As Device)
        Connect(dev.Port)
    End Sub

    ''' <summary>
    ''' The port is chosen in the drop-down the user would use; connecting always goes through
    ''' btnConnect.
    ''' </summary>
    Protected Sub Connect(ByVal port As String)
        Find(Of ComboBox)(Form, "cmbPortName").SelectedItem = port
        Click("btnConnect")
    End Sub

    Protected Sub Click(ByVal button As String)
        Find(Of Button)(Form, button).PerformClick()
        Pump(200)
    End Sub

    ''' <summary>
    ''' These are ComboBox1 to ComboBox10 in order, matching the ten four-digit groups of an F
    ''' frame.
    ''' </summary>
    Protected Function Outputs() As ComboBox()
        Return Enumerable.Range(1, 10).Select(Function(i) Find(Of ComboBox)(Form, "ComboBox" & i)).ToArray()
    End Function

    Protected Function Text(ByVal name As String) As String
        Return Find(Of Control)(Form, name).Text
    End Function

    Protected Function Slider() As TrackBar
        Return Find(Of TrackBar)(Form, "trkbThesh")
    End Function

    ''' <summary>
    ''' The form is disposed before the devices whose socat processes it may still be talking to.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
        Devices.ForEach(Sub(d) d.Dispose())
    End Sub

    ''' <summary>
    ''' No device is opened, so the port list must equal the system's own list.
    ''' </summary>
    <Fact>
    Public Sub Start()
        Open()
        Assert.All(Outputs(), Sub(c) Assert.Equal(" ----", c.Text))
        Assert.All(Outputs(), Sub(c) Assert.False(c.Enabled))
        Assert.Equal(SerialPort.GetPortNames(), Find(Of ComboBox)(Form, "cmbPortName").Items.Cast(Of String)())
        Assert.Equal("COMM OFF", Text("lblConnect"))
        Assert.NotNull(Find(Of PictureBox)(Form, "PictureBoxF").Image)
    End Sub

    <Fact>
    Public Sub ConnectShowsTheDevice()
        Connect(Open(New Device()))
        Assert.Equal(Connected, Slider().Value)
        Assert.Equal(CStr(Connected), Text("txtThrsh"))
        Assert.Equal(ConnectedReadout, Text("lblTest"))
        Assert.Equal({500, 1000, 1500, 2000, 2500, 3000, 3500, 4000, 4500, 5000}, Outputs().Select(Function(c) CInt(c.Text)))
        Assert.Equal("COMM ON", Text("lblConnect"))
        Assert.True(Find(Of Button)(Form, "btnAuto").Enabled And Find(Of Button)(Form, "btnManu").Enabled)
        Assert.False(Find(Of ComboBox)(Form, "cmbPortName").Enabled)
    End Sub

    <Fact>
    Public Sub ConnectErrors()
        Dim wrong(23) As Byte
        Dim silent As Device = Open(New Device(New Dictionary(Of Char, Byte())), New Device(New Dictionary(Of Char, Byte()) From {{"A"c, wrong}}))
        Using boxes As New Boxes()
            Connect(silent)
            Assert.False(PortOf(Form).IsOpen)
            Connect(Devices(1))
            Assert.False(PortOf(Form).IsOpen)
            Assert.Equal({"Communication Error: 接続機器から応答がありません", "Communication Error: 応答データが違っています" & vbCrLf & "接続に異常があります" & vbCrLf & "もう一度実行してみて下さい。"}, boxes.Shown)
            ' A serial port that is no pty, with nothing on it (where the machine has one).
            If File.Exists("/dev/ttyS0") Then
                ' A real port with nothing attached must give the same no-answer box as the silent
                ' peer.
                Connect("/dev/ttyS0")
                Assert.False(PortOf(Form).IsOpen)
                Assert.Equal(boxes.Shown(0), boxes.Shown.Last())
            End If
        End Using
        ' A machine with no serial ports: the list is empty and nothing is chosen.
        Find(Of ComboBox)(Form, "cmbPortName").Items.Clear()
        Click("btnConnect")
        Assert.Equal("COMM OFF", Text("lblConnect"))
    End Sub

    <Fact>
    Public Sub Disconnect()
        ' btnManu runs first so the outputs are coloured and enabled; the disconnect must then
        ' reset them.
        Connect(Open(New Device()))
        Click("btnManu")
        Click("btnConnect")
        Assert.Equal("COMM OFF", Text("lblConnect"))
        Assert.False(PortOf(Form).IsOpen)
        Assert.Equal(SliderMin, Slider().Value)
        Assert.Equal("", Text("txtThrsh"))
        Assert.All(Outputs(), Sub(c) Assert.False(c.Enabled))
        Assert.All(Outputs(), Sub(c) Assert.Equal(Color.White, c.BackColor))
        Assert.False(Slider().Enabled Or Find(Of Button)(Form, "btnManu").Enabled Or Find(Of Button)(Form, "btnWrite").Enabled)
        Assert.True(Find(Of ComboBox)(Form, "cmbPortName").Enabled)
    End Sub

    <Fact>
    Public Sub ManualMeasure()
        ' Bins are 12800/128 = 100 Hz wide. So 1000 Hz falls in bin 10 with level about 3000, and
        ' 2500 Hz in bin 25 with level about 500. Against threshold 1000, only ComboBox2 (setting
        ' 10) turns Coral. ComboBox3 (15) and ComboBox5 (25, only 500) stay white.
        Dim dev As Device = Open(New Device("1000:3000", "2500:500"))
        Connect(dev)
        Click("btnManu")
        Assert.Equal({"A", "A", "G"}, dev.Commands())
        Assert.Equal({Color.White, Color.Coral, Color.White}, Outputs().Take(3).Select(Function(c) c.BackColor))
        Assert.Equal(Color.White, Outputs()(4).BackColor)
        Assert.Equal("右上のスライダーで調整", Text("lblThrMess"))
        Assert.True(Slider().Enabled And Find(Of TextBox)(Form, "txtThrsh").Enabled And Find(Of Button)(Form, "btnWrite").Enabled)
        Assert.All(Outputs(), Sub(c) Assert.True(c.Enabled))
    End Sub

    <Fact>
    Public Sub AutoMeasure()
        Dim dev As Device = Open(New Device())
        Connect(dev)
        Click("btnAuto")
        ' The range 2 to 4 for G commands in 1.7 s tolerates timer jitter.
        Pump(1700)
        Assert.InRange(dev.Count("G"), 2, 4)
        Assert.False(Find(Of TextBox)(Form, "txtThrsh").Enabled)
    End Sub

    <Fact>
    Public Sub Threshold()
        ' Moving the slider must send exactly one H frame. A typed value above SliderMax,
        ' confirmed with Enter, is clamped to SliderMax.
        Dim dev As Device = Open(New Device())
        Connect(dev)
        Click("btnManu")
        Slider().Value = Moved
        Pump(500)
        Assert.Equal({MovedFrame}, dev.Commands().Where(Function(c) c.StartsWith("H")))
        Find(Of TextBox)(Form, "txtThrsh").Text = CStr(SliderMax + 1)
        Raise(Find(Of TextBox)(Form, "txtThrsh"), "OnKeyPress", New KeyPressEventArgs(vbCr))
        Assert.Equal(SliderMax, Slider().Value)
    End Sub

    <Fact>
    Public Sub TextThatIsNoNumberIsIgnored()
        ' Text that does not parse must leave the slider at its connected position.
        Connect(Open(New Device()))
        Click("btnManu")
        Find(Of TextBox)(Form, "txtThrsh").Text = "abc"
        Raise(Find(Of TextBox)(Form, "txtThrsh"), "OnKeyPress", New KeyPressEventArgs(vbCr))
        Assert.Equal(Connected, Slider().Value)
    End Sub

    <Fact>
    Public Sub ChoosingAnOutput()
        ' Index 9 makes the first group of the F frame 000A (10), and the other nine groups keep
        ' 10 to 50. The following G then finds the 3000-level tone in bin 10, which is at least
        ' 1000, so the first combo turns Coral.
        Dim dev As Device = Open(New Device("1000:3000"))
        Connect(dev)
        Click("btnManu")
        Outputs()(0).SelectedIndex = 9
        Pump(300)
        Assert.Equal({"A", "A", "G", "F000A000A000F00140019001E00230028002D0032", "G"}, dev.Commands())
        Assert.Equal(Color.Coral, Outputs()(0).BackColor)
    End Sub

    <Fact>
    Public Sub Write()
        ' Nothing is changed before writing, so the memory file holds the defaults exactly as P
        ' formats them.
        Dim dev As Device = Open(New Device())
        Connect(dev)
        Click("btnManu")
        Using boxes As New Boxes()
            Click("btnWrite")
            Assert.Equal("Command done: デバイスの不揮発メモリに Threshold値と" & vbCr & "出力端子に対応する周波数を書込みました。", boxes.Shown.Last())
        End Using
        Assert.Contains("P", dev.Commands())
        Assert.Equal("1000 5 10 15 20 25 30 35 40 45 50", File.ReadAllText(dev.Memory).Trim())
    End Sub

    ' Cancel; a stand-in whose memory (a folder) cannot be written; a peer that answers A alone.
    <Fact>
    Public Sub WriteErrors()
        ' This reply has the right length and a leading 'Z', so connecting succeeds, but the peer
        ' answers nothing to P.
        Dim connected(23) As Byte
        connected(0) = AscW("Z"c)
        Dim broken As Device = Open(New Device(), New Device(New Dictionary(Of Char, Byte()) From {{"A"c, connected}}))
        Directory.CreateDirectory(broken.Memory)
        Connect(broken)
        Click("btnManu")
        ' Cancelling the confirmation must keep any P from being sent.
        Using boxes As New Boxes(DialogResult.Cancel)
            Click("btnWrite")
            Assert.Equal({"Ask Write"}, boxes.Shown.Select(Function(s) s.Split(":"c)(0)))
        End Using
        Assert.Equal(0, broken.Count("P"))
        Using boxes As New Boxes()
            Click("btnWrite")
            ' The NG write, a disconnect, then a write to the peer that never answers P. The
            ' single P counted afterwards is the NG attempt.
            Click("btnConnect")
            Connect(Devices(1))
            Click("btnManu")
            Click("btnWrite")
            Assert.Equal({"Ask Write", "Writing Error", "Ask Write", "Communication Error"}, boxes.Shown.Select(Function(s) s.Split(":"c)(0)))
        End Using
        Assert.Equal(1, broken.Count("P"))
    End Sub

    <Fact>
    Public Sub ThresholdModeChange()
        Dim dev As Device = Open(New Device())
        Connect(dev)
        Using boxes As New Boxes()
            Click("btnManu")
            Assert.Empty(boxes.Shown)
            File.WriteAllText(dev.Pin4, "2000")
            Click("btnManu")
            Assert.Equal("デバイスのVOLUMEで調整", Text("lblThrMess"))
            File.Delete(dev.Pin4)
            Click("btnManu")
            Assert.Equal(2, boxes.Shown.Count)
            Assert.StartsWith("Threshold Set Mode Change: 現在、デバイスのVOLUME値で", boxes.Shown(0))
            Assert.StartsWith("Threshold Set Mode Change: 現在、内部の変数で", boxes.Shown(1))
        End Using
        Assert.Equal(1, dev.Count("S"))
        Assert.Equal("右上のスライダーで調整", Text("lblThrMess"))
    End Sub

    <Fact>
    Public Sub ResizeMeasuresAgain()
        ' Widening the form must trigger exactly one more measurement beyond the one from btnManu.
        Dim dev As Device = Open(New Device())
        Connect(dev)
        Click("btnManu")
        Form.Width += 40
        Pump(200)
        Assert.Equal(2, dev.Count("G"))
    End Sub

    ' End ends the whole process, so the program runs as its own process and its real window is clicked.
    <Fact>
    Public Sub EndExits()
        ' The button's client coordinates are taken from an in-process form. That form is then
        ' disposed, so the title search finds only the separately started program.
        Open()
        Dim btnEnd As Button = Find(Of Button)(Form, "btnEnd")
        Dim x As Integer = btnEnd.Left + btnEnd.Width \ 2, y As Integer = btnEnd.Top + btnEnd.Height \ 2
        Dim exe As String = Form.GetType().Assembly.Location
        Form.Dispose()
        Form = Nothing
        Using p As Process = Process.Start(New ProcessStartInfo("mono", exe) With {.UseShellExecute = False})
            Try
                ' Each xdotool call is bounded by timeout 20. Its trimmed output, one window id
                ' per line, is what the loop iterates.
                Dim xdo As Func(Of String, String) = Function(args) Process.Start(New ProcessStartInfo("timeout", "20 xdotool " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd().Trim()
                ' A search can die on a window that closes meanwhile, or find more than one: click each found, until the program ends.
                For tries As Integer = 1 To 5
                    For Each w As String In xdo("search --sync --name ""^Setter for Audio FRQ Sensor$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                        Threading.Thread.Sleep(1000)
                        xdo("mousemove --window " & w & " " & x & " " & y & " click 1")
                    Next
                    ' Up to five rounds of search and click, each waiting 4 s for exit; the
                    ' Finally kills the process if it still runs.
                    If p.WaitForExit(4000) Then Exit For
                Next
                Assert.True(p.HasExited)
                Assert.Equal(0, p.ExitCode)
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub
End Class

Public Class FFTADJ5 : Inherits Jobs
    Protected Overrides Function NewForm() As Form
        Return New FFT_ADJ5.frmMain()
    End Function
    Protected Overrides ReadOnly Property Connected As Integer = 1000
    Protected Overrides ReadOnly Property ConnectedReadout As String = "40"
    Protected Overrides ReadOnly Property SliderMin As Integer = 0
    Protected Overrides ReadOnly Property SliderMax As Integer = 11000
    Protected Overrides ReadOnly Property Moved As Integer = 2000
    Protected Overrides ReadOnly Property MovedFrame As String = "H07D0"
End Class

''' <summary>
''' The slider runs from -20 to 70, and 50 is sent as H0C5A.
''' </summary>
Public Class FFTADJ8 : Inherits Jobs
    Protected Overrides Function NewForm() As Form
        Return New FFT_ADJ8.frmMain()
    End Function
    Protected Overrides ReadOnly Property Connected As Integer = 40
    Protected Overrides ReadOnly Property ConnectedReadout As String = "1000"
    Protected Overrides ReadOnly Property SliderMin As Integer = -20
    Protected Overrides ReadOnly Property SliderMax As Integer = 70
    Protected Overrides ReadOnly Property Moved As Integer = 50
    Protected Overrides ReadOnly Property MovedFrame As String = "H0C5A"

    ''' <summary>
    ''' Only FFTADJ8 has this test: holding Alt (Keys.Menu) shows lblTest, and releasing it hides it
    ''' again.
    ''' </summary>
    <Fact>
    Public Sub AltShowsTheDeviceValue()
        Open()
        Raise(Form, "OnKeyDown", New KeyEventArgs(Keys.Menu))
        Assert.True(Find(Of Label)(Form, "lblTest").Visible)
        Raise(Form, "OnKeyUp", New KeyEventArgs(Keys.Menu))
        Assert.False(Find(Of Label)(Form, "lblTest").Visible)
    End Sub
End Class
