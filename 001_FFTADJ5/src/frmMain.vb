' Drives a serial device that returns FFT spectrum data, and plots the spectrum against a
' threshold on PictureBoxF. Connecting sends an A command, and the reply seeds the threshold and
' the ten output frequencies. Auto mode (Mode 1) then polls with a G command every 500 ms through
' Timer1. Manual mode (Mode 2) sends G once per button press, and again after threshold, frequency
' and write actions. Changes go back to the device as H (threshold, sent by Timer2 when ThreFlg is
' set) and F (all ten frequency selections) commands, and P asks the device to store them.
' DispFrame must run before DisplayF or DispThreshold, since it sets the GenX/GenY origin they
' draw from.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Array

Public Class frmMain

    ''' <summary>
    ''' Millisecond tick counter used by ReadData and WaitH for their busy-wait timing.
    ''' </summary>
    Declare Function GetTickCount Lib "kernel32" () As Integer

    Dim CommName As String
    ''' <summary>
    ''' True only after a connect whose A reply began with "Z"; Timer1, Timer2, the frequency boxes
    ''' and the write button check it before sending.
    ''' </summary>
    Dim OpenF As Boolean

    ''' <summary>
    ''' Outgoing command buffer shared by every command; the longest one, F, uses 42 bytes.
    ''' </summary>
    Dim sDATA(100) As Byte
    ''' <summary>
    ''' Receive buffer; ReadData copies all pending bytes into it starting at index 0, so each reply
    ''' is parsed from offset 0.
    ''' </summary>
    Dim rDATA(1000) As Byte
    Dim bRet As Boolean
    ''' <summary>
    ''' Holds bytes 0-127 of a G reply.
    ''' </summary>
    Dim adinDATA(150) As Integer
    ''' <summary>
    ''' One level per 100 Hz bin, 64 bins per G reply; IndexF counts how many are filled.
    ''' </summary>
    Dim fftDATA(150) As Integer
    Dim IndexA As Integer
    Dim IndexF As Integer
    ''' <summary>
    ''' Per-bin flag from the G reply; DisplayF colours a frequency box coral when the flag of its
    ''' bin is nonzero.
    ''' </summary>
    Dim OnOfFlg(100) As Integer
    Dim Threshold As Integer
    ''' <summary>
    ''' Output frequency values from the A reply, clamped to 0..63.
    ''' </summary>
    Dim OTS(10) As Integer
    ''' <summary>
    ''' Set when the slider changes in Mode 1 or 2, cleared by Timer2 once the H command is sent.
    ''' </summary>
    Dim ThreFlg As Boolean = False
    ''' <summary>
    ''' 0 before Auto or Manual is chosen and after disconnect, 1 for Auto polling by Timer1, 2 for
    ''' Manual.
    ''' </summary>
    Dim Mode As Integer = 0
    ''' <summary>
    ''' True while a frequency drop-down is open, so DisplayF leaves the box colours alone.
    ''' </summary>
    Dim DropF As Boolean = False
    Dim ThVolF As Boolean
    Dim NmessF As Boolean
    Dim VolIn As Integer
    ''' <summary>
    ''' X, PX/PY and oldX/oldY are DisplayF's loop index and pen positions, in scaled plot units.
    ''' </summary>
    Dim X As Integer
    Dim PX, PY As Integer
    Dim oldX, oldY As Integer
    ''' <summary>
    ''' Pixel origin of the plot axes (bottom-left), set by DispFrame.
    ''' </summary>
    Dim GenX, GenY As Integer
    Dim dashPen As Pen
    Dim ActColor As Color = Color.BurlyWood
    Dim NactColor As Color = SystemColors.ButtonShadow
    ''' <summary>
    ''' Plot x units per FFT bin, that is per 100 Hz; 63 bins × 15 = 945, the frame width.
    ''' </summary>
    Const Dot100 As Integer = 15
    ''' <summary>
    ''' Plot units are multiplied by reduceX and by minus reduceY, so levels grow upward. For
    ''' example, level 2000 × 0.015 = 30 px, the spacing of the y labels.
    ''' </summary>
    Const reduceX As Single = 1 / 2
    Const reduceY As Single = 0.015
    ''' <summary>
    ''' Extra 64th item (index 63) shown in each box until a successful connect removes it.
    ''' </summary>
    Const NoSel As String = " ----"
    ''' <summary>
    ''' Starting value of ThStat, so the first threshold-source report after a connect counts as a
    ''' change but shows no message box.
    ''' </summary>
    Const ThOrg As Integer = 5
    ''' <summary>
    ''' Label texts: index 0 for internal threshold mode, index 1 for volume mode.
    ''' </summary>
    Dim ThrMess(2) As String
    Dim ThStat As Integer = ThOrg
    ''' <summary>
    ''' The ten output frequency selectors; each Tag holds its array index.
    ''' </summary>
    Dim cmbboxOUTs() As ComboBox

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, j As Integer
        ReDim cmbboxOUTs(10)
        cmbboxOUTs = New ComboBox() {ComboBox1, ComboBox2, ComboBox3, ComboBox4, _
                                            ComboBox5, ComboBox6, ComboBox7, ComboBox8, _
                                            ComboBox9, ComboBox10}
        For i = 0 To cmbboxOUTs.Length - 1
            AddHandler cmbboxOUTs(i).SelectedIndexChanged, AddressOf cmbboxOUTs_SelectedIndexChanged
            AddHandler cmbboxOUTs(i).DropDown, AddressOf cmbboxOUTs_DropDown
            AddHandler cmbboxOUTs(i).DropDownClosed, AddressOf cmbboxOUTs_DropDownClosed
        Next
        For i = 0 To 9
            ' The Tag lets the shared DropDown handler find which box raised it.
            cmbboxOUTs(i).Tag = i
        Next
        ' Index k reads (k+1)×100 Hz, so index 0 is 100, index 62 is 6300, and index 63 is NoSel.
        For i = 0 To 9
            For j = 100 To 6300 Step 100
                cmbboxOUTs(i).Items.Add(String.Format("{0, 5}", j))
            Next
            cmbboxOUTs(i).Items.Add(NoSel)
            cmbboxOUTs(i).SelectedIndex = 63
            cmbboxOUTs(i).Enabled = False
        Next
        dashPen = New Pen(Color.Aquamarine)
        dashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        ' Timer2 runs for the whole session, sending any pending slider change every 100 ms.
        Timer2.Interval = 100
        Timer2.Start()
        Timer2.Enabled = True
        trkbThesh.Enabled = False
        txtThrsh.Enabled = False
        btnAuto.Enabled = False
        btnManu.Enabled = False
        btnWrite.Enabled = False
        btnConnect.BackColor = SystemColors.ButtonShadow
        Dim ports As String()
        ports = SerialPort.GetPortNames()
        cmbPortName.Items.Clear()
        For Each p As String In ports
            cmbPortName.Items.Add(p)
        Next
        If cmbPortName.Items.Count > 0 Then
            cmbPortName.SelectedIndex = 0
        End If
        ThrMess(0) = "右上のスライダーで調整"
        ThrMess(1) = "デバイスのVOLUMEで調整"
    End Sub

    ''' <summary>
    ''' Rebuilds the background bitmap and the plot origin each time the form is activated.
    ''' </summary>
    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Application.DoEvents()
        DispFrame()
    End Sub
    ''' <summary>
    ''' Only when connected: Manual fetches and draws fresh data, and Mode 0 repaints from held
    ''' data; Auto waits for the next Timer1 tick.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If OpenF Then
            If Mode = 2 Then
                btnManu_Click(Me, System.EventArgs.Empty)
            ElseIf Mode = 0 Then
                DisplayF()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Spins up to 500 ms until at least rnum bytes are pending, then reads everything pending into
    ''' rDATA even on timeout. Returns True only if rnum bytes arrived in time. The UI thread is
    ''' blocked meanwhile.
    ''' </summary>
    Private Function ReadData(ByVal rnum As Integer) As Boolean
        Dim Ret As Boolean = False
        Dim ST, ET As Integer

        ST = GetTickCount()
        Do
            ET = GetTickCount() - ST
            If ET >= 500 Then
                Ret = False
                Exit Do
            End If
            If SerialPort1.BytesToRead >= rnum Then
                Ret = True
                Exit Do
            End If
        Loop
        SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
        Return Ret
    End Function


    ''' <summary>
    ''' Writes the first num bytes of dt; on an exception it shows the message and returns False.
    ''' </summary>
    Private Function SendData(ByVal dt() As Byte, ByVal num As Integer) As Boolean

        Dim Ret As Boolean = False
        Try
            SerialPort1.Write(dt, 0, num)
            Ret = True
        Catch ex As Exception
            MsgBox(ex.Message)
            Ret = False
        End Try
        Return Ret
    End Function

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Dim i, j As Integer
        Dim ErrMess As String = ""
        ' Disconnect: stops polling and resets the controls. ThStat returns to ThOrg so the next
        ' connect's first mode report shows no message.
        If SerialPort1.IsOpen Then
            Timer1.Enabled = False
            SerialPort1.Close()
            Mode = 0
            btnConnect.Text = "接 続"
            OpenF = False
            trkbThesh.Value = 0
            txtThrsh.Text = ""
            trkbThesh.Enabled = False
            txtThrsh.Enabled = False
            btnAuto.Enabled = False
            btnManu.Enabled = False
            lblConnect.BackColor = System.Drawing.Color.Gray
            lblConnect.Text = "COMM OFF"
            btnAuto.BackColor = NactColor
            btnManu.BackColor = NactColor
            PictureBoxF.Refresh()
            btnWrite.Enabled = False
            cmbPortName.Enabled = True
            For i = 0 To 9
                cmbboxOUTs(i).BackColor = Color.White
                cmbboxOUTs(i).Enabled = False
            Next
            lblThrMess.BackColor = Color.Silver
            lblThrMess.Text = ""
            ThStat = ThOrg
        Else

            ' Nothing happens without a selected port.
            If cmbPortName.SelectedItem Is Nothing Then Exit Sub
            SerialPort1.PortName = cmbPortName.SelectedItem.ToString
            CommName = cmbPortName.SelectedItem.ToString
            SerialPort1.Close()
            OpenF = False
            SerialPort1.PortName = CommName
            ' Link settings: 115200 baud, 8 data bits, no parity, one stop bit, no handshake.
            SerialPort1.BaudRate = 115200
            SerialPort1.DataBits = 8
            SerialPort1.Parity = Parity.None
            SerialPort1.StopBits = StopBits.One
            SerialPort1.Handshake = Handshake.None
            Try
                SerialPort1.Open()
                bRet = True
            Catch ex As Exception
                MsgBox(ex.Message)
                bRet = False
            End Try
            If bRet Then
                ' A 150 ms pause after opening, before the first command.
                Call WaitH(150)
                ' The reply to the first A command is thrown away by the Read below; only the
                ' second A must answer with 24 bytes.
                sDATA(0) = Asc("A")
                sDATA(1) = &HD
                bRet = SendData(sDATA, 2)
                SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
                Application.DoEvents()
                bRet = SendData(sDATA, 2)
                bRet = ReadData(24)
                If bRet Then
                    PictureBoxF.Refresh()
                    ' The A reply is "Z", the threshold big-endian in bytes 1-2, then ten
                    ' big-endian output values in bytes 4-23. For example, bytes 0x03,0xE8 give
                    ' 1000.
                    If rDATA(0) = Asc("Z") Then
                        Threshold = rDATA(1) * 256 + rDATA(2)
                        ' Clamped to 0..11000, the same limits used on every threshold path here.
                        If Threshold > 11000 Then Threshold = 11000
                        If Threshold < 0 Then Threshold = 0
                        trkbThesh.Value = Threshold
                        Call DispThreshold()
                        j = 0
                        ' i runs 4, 6, … 22: ten byte pairs, one per output box (j 0..9).
                        For i = 4 To 23 Step 2
                            OTS(j) = rDATA(i) * 256 + rDATA(i + 1)
                            If OTS(j) > 63 Then OTS(j) = 63
                            If OTS(j) < 0 Then OTS(j) = 0
                            ' Device value n selects index n-1, that is n×100 Hz. For example, 10
                            ' selects index 9, "1000".
                            cmbboxOUTs(j).SelectedIndex = OTS(j) - 1
                            cmbboxOUTs(j).Items.Remove(NoSel)
                            j = j + 1
                        Next
                        btnConnect.Text = "切 断"
                        btnAuto.Enabled = True
                        btnManu.Enabled = True
                        lblConnect.BackColor = System.Drawing.Color.LawnGreen
                        lblConnect.Text = "COMM ON"
                        cmbPortName.Enabled = False
                        ' OpenF is set only after the combo boxes are filled, so the SelectedIndexChanged
                        ' events raised above send no "F" command back.
                        OpenF = True
                        ErrMess = ""
                    Else
                        ErrMess = "応答データが違っています" & Chr(&HD) & Chr(&HA) & "接続に異常があります" & Chr(&HD) & Chr(&HA) & _
                                    "もう一度実行してみて下さい。"
                    End If
                Else
                    ErrMess = "接続機器から応答がありません"
                End If
            Else
                ErrMess = "ポートをオープンできません" & Chr(&HD) & Chr(&HA) & "接続に異常があります"
            End If
            ' On any error: beep, show the message and close the port, leaving OpenF False.
            If ErrMess <> "" Then
                System.Media.SystemSounds.Beep.Play()
                MessageBox.Show(ErrMess, "Communication Error")
                SerialPort1.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tracks the threshold source from the G reply (nonzero thrvol means volume mode) and acts
    ''' only when it changes. Timers are stopped while a modal box may be open, the label is
    ''' updated, and an explanation is shown unless this is the first report after a connect.
    ''' Entering internal mode also sends S and reads one reply byte. Timer2, and Timer1 in Auto,
    ''' restart afterwards.
    ''' </summary>
    Private Sub ThrshAtribute(ByVal thrvol As Integer)
        Dim str As String
        ' The first report after a connect sets NmessF, which suppresses the message boxes and the
        ' S command.
        If ThStat = ThOrg Then NmessF = True
        If ThStat <> thrvol Then
            Timer1.Stop()
            Timer2.Stop()

            If thrvol <> 0 Then
                ThVolF = True
                lblThrMess.Text = ThrMess(1)
                lblThrMess.BackColor = Color.Plum
                If Not NmessF Then
                    str = "現在、デバイスのVOLUME値で Thresholdを設定する" & Chr(&HD) & _
                            "モードになりました。(Pin4がGNDに接続されている)" & Chr(&HD) & _
                            "各周波数のON/OFFはデバイス実装のVOLUME値で設定" & Chr(&HD) & _
                            "します。" & Chr(&HD) & _
                            "参考: このモードの Thresholdを設定値をデバイス" & Chr(&HD) & _
                            "の EEPROMに書き込むこともできます。これはPin4が" & Chr(&HD) & _
                            "オープン時の内部モードで使用されます。"
                    System.Media.SystemSounds.Beep.Play()
                    Call DisplayF()
                    MessageBox.Show(str, "Threshold Set Mode Change")
                End If

            Else
                ThVolF = False
                lblThrMess.Text = ThrMess(0)
                lblThrMess.BackColor = Color.PowderBlue

                If Not NmessF Then
                    str = "現在、内部の変数で Thresholdを設定するモードに" & Chr(&HD) & _
                        "なりました。(Pin4がオープン) 各周波数のON/OFFは" & Chr(&HD) & _
                        "デバイスの不揮発メモリに記録されている値を使用" & Chr(&HD) & _
                        "します。この値を書き換えるには、スライダーを調" & Chr(&HD) & _
                        "整してデバイスに書き込んで下さい。"
                    System.Media.SystemSounds.Beep.Play()
                    Call DisplayF()
                    MessageBox.Show(str, "Threshold Set Mode Change")
                    sDATA(0) = Asc("S")
                    sDATA(1) = &HD
                    bRet = SendData(sDATA, 2)
                    bRet = ReadData(1)
                End If
            End If
            Timer2.Start()
            ' Timer1 is restarted only in Auto, since Manual polls on demand.
            If Mode = 1 Then Timer1.Start()
            NmessF = False
            ThStat = thrvol
        End If
    End Sub

    ''' <summary>
    ''' Refresh erases earlier direct drawings and leaves the background bitmap. A dashed green line
    ''' is then drawn at Threshold across plot x 2..945. For example, 1000 lands 15 px above the
    ''' baseline.
    ''' </summary>
    Private Sub DispThreshold()
        Dim g As Graphics = PictureBoxF.CreateGraphics()
        Dim thrPen As Pen

        PictureBoxF.Refresh()
        g.TranslateTransform(GenX, GenY)
        Call g.ScaleTransform(reduceX, -reduceY)
        thrPen = New Pen(Color.Green)
        thrPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        g.DrawLine(thrPen, 2, Threshold, 945, Threshold)
        thrPen.Dispose()
        g.Dispose()
        ' Setting the slider raises ValueChanged. In Modes 1 and 2 that sets ThreFlg, so Timer2
        ' sends the device-reported value back as an H command.
        trkbThesh.Value = Threshold
        txtThrsh.Text = Threshold
        ' Shows 20·log10(threshold/10); a threshold of 1000 gives 40.
        lblTest.Text = Format(20 * Math.Log10(trkbThesh.Value / 10), "##")
    End Sub

    ''' <summary>
    ''' Draws the static axes into a new bitmap assigned to PictureBoxF.Image, so they survive the
    ''' Refresh calls. The trace and threshold are drawn over it through CreateGraphics. The origin
    ''' is 35 px from the left and 25 px above the bottom.
    ''' </summary>
    Private Sub DispFrame()
        Dim fnt As New Font("ＭＳ ゴシック", 9, FontStyle.Regular)
        Dim mybrush As New SolidBrush(Color.Black)
        Dim i, j, k As Integer
        Dim pitch As Integer
        GenX = 35
        GenY = PictureBoxF.Height - 25
        Dim Bmp As Bitmap = New Bitmap(PictureBoxF.Width, PictureBoxF.Height)
        ' The previous image is disposed before it is replaced.
        If PictureBoxF.Image IsNot Nothing Then PictureBoxF.Image.Dispose()
        PictureBoxF.Image = Bmp
        Dim g As Graphics = Graphics.FromImage(PictureBoxF.Image)
        g.Clear(Color.White)
        g.TranslateTransform(GenX, GenY)
        g.DrawString("(Level)", fnt, mybrush, -36, -177)
        ' Y labels every 2000 levels, 30 px apart (2000 × 0.015).
        For i = 0 To 5
            g.DrawString(String.Format("{0, 5}", i * 2000), fnt, mybrush, -35, -i * 30 - 5)
        Next
        g.DrawString(String.Format("{0, -4}", 0), fnt, mybrush, -3, 7)
        ' X labels every 1000 Hz, 75 px apart (150 units × 1/2).
        For i = 1 To 6
            g.DrawString(String.Format("{0, -4}", i * 1000), fnt, mybrush, -20 + i * 75, 7)
        Next
        g.DrawString("(Hz)", fnt, mybrush, 455, 7)
        ' From here on, coordinates are plot units: 15 per 100 Hz on x, raw level on y.
        g.ScaleTransform(reduceX, -reduceY)
        j = 945
        ' Orange grid lines at every 1000 levels from 0 to 11000.
        For i = 0 To 11
            g.DrawLine(Pens.Orange, 0, i * 1000, j, i * 1000)
        Next
        g.DrawLine(Pens.Blue, 0, 0, j, 0)
        ' dashPen is rebuilt on each call and the previous pen disposed.
        dashPen.Dispose()
        dashPen = New Pen(Color.Aquamarine)
        dashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        j = 11000
        pitch = 150
        Dim ub As Integer
        ' Seven 1000 Hz columns of 150 units, with dashed lines every 100 Hz. Columns 1-6 get 9
        ' dashes and a gray line at their right edge; column 7 gets only 3, ending at 6300 Hz (x
        ' 945).
        For i = 1 To 7
            If i < 7 Then ub = 9 Else ub = 3
            For k = 1 To ub
                g.DrawLine(dashPen, (i - 1) * pitch + Dot100 * k, 10, (i - 1) * pitch + Dot100 * k, j)
            Next
            If i < 7 Then
                g.DrawLine(Pens.Gray, i * pitch, -500, i * pitch, j)
            End If
        Next
        g.DrawRectangle(Pens.Blue, 0, 10, 945, j)
        g.Dispose()
        fnt.Dispose()
        mybrush.Dispose()
        IndexF = 0
    End Sub

    ''' <summary>
    ''' Redraws the overlay: the threshold through DispThreshold, then a red line joining bins
    ''' 1..IndexF-1, one every Dot100 units. The first point is fixed at (0,0), so bin 0's level is
    ''' not plotted. IndexF is reset at the end, so a later call without new data draws only the
    ''' threshold.
    ''' </summary>
    Private Sub DisplayF()

        Dim g As Graphics = PictureBoxF.CreateGraphics()
        Dim orgn As Pen
        Dim i As Integer
        g.TranslateTransform(GenX, GenY)
        Call g.ScaleTransform(reduceX, -reduceY)

        orgn = New Pen(Color.Orange)
        orgn.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
        PictureBoxF.Refresh()
        Call DispThreshold()
        For X = 0 To IndexF - 1
            PY = fftDATA(X)
            If X = 0 Then
                PX = 0
                oldX = PX : oldY = 0
            Else
                PX = PX + Dot100
                g.DrawLine(Pens.Red, oldX, oldY, PX, PY)
                oldY = PY : oldX = PX
            End If
        Next

        If DropF = False Then
            For i = 0 To 9
                ' Box index k maps to bin k+1, (k+1)×100 Hz. For example, "1000" at index 9 checks
                ' OnOfFlg(10).
                If OnOfFlg(cmbboxOUTs(i).SelectedIndex + 1) <> 0 Then
                    cmbboxOUTs(i).BackColor = Color.Coral
                Else
                    cmbboxOUTs(i).BackColor = Color.White
                End If
            Next
        End If
        orgn.Dispose()
        g.Dispose()
        IndexF = 0
    End Sub

    ''' <summary>
    ''' Closes the port and form, then End stops the process.
    ''' </summary>
    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        Timer1.Stop()
        SerialPort1.Close()
        Me.Close()
        End
    End Sub

    ''' <summary>
    ''' One-shot poll: discard pending input, send G, read and draw. It also sets Mode 2 and enables
    ''' the controls. Other handlers call it as the Manual-mode refresh.
    ''' </summary>
    Private Sub btnManu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManu.Click
        Dim i As Integer

        ' Counters reset so GetDataAndDisp fills its arrays from index 0.
        IndexA = 0
        IndexF = 0
        Timer1.Stop()

        SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
        Application.DoEvents()

        sDATA(0) = Asc("G")
        sDATA(1) = &HD
        bRet = SendData(sDATA, 2)
        Application.DoEvents()
        Call GetDataAndDisp()
        Mode = 2
        btnAuto.BackColor = NactColor
        btnManu.BackColor = ActColor
        trkbThesh.Enabled = True
        txtThrsh.Enabled = True
        btnWrite.Enabled = True
        For i = 0 To 9
            cmbboxOUTs(i).Enabled = True
        Next

    End Sub

    ''' <summary>
    ''' Starts 500 ms polling by Timer1. The threshold text box stays disabled in Auto, so only the
    ''' slider sets the threshold.
    ''' </summary>
    Private Sub btnAuto_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAuto.Click
        Dim i As Integer

        Application.DoEvents()
        Timer1.Interval = 500
        Timer1.Start()
        Timer1.Enabled = True
        Mode = 1
        btnAuto.BackColor = ActColor
        btnManu.BackColor = NactColor
        trkbThesh.Enabled = True
        txtThrsh.Enabled = False
        btnWrite.Enabled = True
        For i = 0 To 9
            cmbboxOUTs(i).Enabled = True
        Next

    End Sub

    ''' <summary>
    ''' Same discard, G, read-and-draw sequence as Manual. ReadData's 500 ms limit equals the timer
    ''' interval.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If OpenF Then
            SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
            IndexA = 0
            IndexF = 0
            Application.DoEvents()
            sDATA(0) = Asc("G")
            sDATA(1) = &HD
            bRet = SendData(sDATA, 2)
            Application.DoEvents()
            Call GetDataAndDisp()
        End If
    End Sub

    ''' <summary>
    ''' Parses the 325-byte G reply. Bytes 0-127 go to adinDATA, and bytes 128-319 are 64 triples
    ''' (big-endian level, flag). Bytes 320-321 hold the threshold, 322 the threshold-source flag
    ''' and 323-324 VolIn. DisplayF runs even when the read fails; IndexF is then 0, so no trace is
    ''' drawn.
    ''' </summary>
    Private Sub GetDataAndDisp()
        Dim i, j As Integer
        bRet = ReadData(325)
        If bRet Then
            For i = 0 To 127
                adinDATA(i) = rDATA(i)
                IndexA = IndexA + 1
            Next
            j = i
            ' i takes 0, 3, … 189: 64 triples, leaving j at 320.
            For i = 0 To 191 Step 3
                fftDATA(IndexF) = rDATA(j) * 256 + rDATA(j + 1)
                OnOfFlg(IndexF) = rDATA(j + 2)
                j = j + 3
                IndexF = IndexF + 1
            Next
            Threshold = rDATA(j) * 256 + rDATA(j + 1)
            If Threshold > 11000 Then Threshold = 11000
            If Threshold < 0 Then Threshold = 0
            ' ThrshAtribute may call DisplayF itself, which resets IndexF before the DisplayF
            ' below.
            Call ThrshAtribute(rDATA(j + 2))
            VolIn = rDATA(j + 3) * 256 + rDATA(j + 4)
        End If
        Application.DoEvents()
        Call DisplayF()
    End Sub

    ''' <summary>
    ''' Blocks the UI thread for tw ms by spinning on GetTickCount, without processing messages.
    ''' </summary>
    Public Sub WaitH(ByVal tw As Short)
        Static ST As Integer
        Dim ET As Integer
        ST = GetTickCount()
wait:
        ET = GetTickCount() - ST
        If ET < tw Then GoTo wait
    End Sub


    Private Sub trkbThesh_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles trkbThesh.ValueChanged
        ' Ignored in Mode 0, so slider values set during connect or disconnect are not sent.
        If Mode <> 0 Then
            ThreFlg = True
            txtThrsh.Text = trkbThesh.Value
            lblTest.Text = Format(20 * Math.Log10(trkbThesh.Value / 10), "##")
        End If
    End Sub

    ''' <summary>
    ''' Sends H, four uppercase hex ASCII digits and CR. For example, 11000 gives "0002AF8", cut to
    ''' "2AF8".
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If (ThreFlg And OpenF) Then
            Dim i As Integer
            Threshold = trkbThesh.Value
            sDATA(0) = Asc("H")
            Dim sstr As String = "000" & Hex(Threshold)
            sstr = VB.Right(sstr, 4)
            For i = 1 To 4
                sDATA(i) = Asc(Mid(sstr, i, 1))
            Next
            sDATA(5) = &HD
            bRet = SendData(sDATA, 6)
            ' Mode 0 only redraws the line, Mode 2 also polls again, and Auto waits for its next
            ' tick.
            If Mode = 0 Then
                Call DispThreshold()
            ElseIf Mode = 2 Then
                Call DispThreshold()
                Call btnManu_Click(Me, System.EventArgs.Empty)
            End If
            ThreFlg = False
        End If
    End Sub

    ''' <summary>
    ''' Enter commits a numeric entry, clamped to 0..11000; setting the slider then reaches the
    ''' device through ValueChanged and Timer2.
    ''' </summary>
    Private Sub txtThrsh_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtThrsh.KeyPress
        If e.KeyChar = Chr(&HD) Then
            If Not IsNumeric(txtThrsh.Text) Then Exit Sub
            Threshold = CInt(txtThrsh.Text)
            If Threshold > 11000 Then Threshold = 11000
            If Threshold < 0 Then Threshold = 0
            trkbThesh.Value = Threshold
        End If
    End Sub

    ''' <summary>
    ''' Any selection change sends F followed by four hex digits per box of index+1 (bytes 1-40),
    ''' then CR, 42 bytes in all. For example, "1000" (index 9) gives "000A". Timer1 is paused for
    ''' the send, then after 100 ms Manual polls again or Auto resumes.
    ''' </summary>
    Private Sub cmbboxOUTs_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If OpenF Then
            Dim i, j As Integer
            Timer1.Enabled = False
            sDATA(0) = Asc("F")
            For i = 0 To 9
                Dim ik As Integer = cmbboxOUTs(i).SelectedIndex + 1
                Dim sstr As String = "000" & Hex(ik)
                sstr = VB.Right(sstr, 4)
                For j = 1 To 4
                    sDATA(j + i * 4) = Asc(Mid(sstr, j, 1))
                Next
            Next
            sDATA(41) = &HD
            bRet = SendData(sDATA, 42)
            btnWrite.Focus()
            Call WaitH(100)
            If Mode = 2 Then
                Call btnManu_Click(Me, System.EventArgs.Empty)
            ElseIf Mode = 1 Then
                Timer1.Enabled = True
            End If
            DropF = False
        End If
    End Sub

    ''' <summary>
    ''' Whitens the box and raises DropF so polls do not recolour it while its list is open.
    ''' </summary>
    Private Sub cmbboxOUTs_DropDown(ByVal sender As Object, ByVal e As EventArgs)
        Dim n As Integer = CType(sender, ComboBox).Tag
        cmbboxOUTs(n).BackColor = Color.White
        DropF = True
    End Sub

    Private Sub cmbboxOUTs_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs)
        DropF = False
        btnWrite.Focus()
    End Sub


    ''' <summary>
    ''' After confirmation, sends P and waits for 3 bytes; a first byte of "O" means the store
    ''' succeeded. Cancel in Manual just polls again.
    ''' </summary>
    Private Sub btnWrite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWrite.Click
        Dim str As String
        Dim ttl As String
        Dim Dgr As DialogResult

        If OpenF Then
            str = "デバイスの不揮発メモリに Threshold値と" & Chr(&HD) & "出力端子に対応する周波数を書込みますか？"
            ttl = "Ask Write"
            Dgr = MessageBox.Show(str, ttl, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If Dgr = System.Windows.Forms.DialogResult.Cancel Then
                If Mode = 2 Then
                    btnManu_Click(Me, System.EventArgs.Empty)
                End If
                Exit Sub
            End If
            Timer1.Enabled = False
            sDATA(0) = Asc("P")
            sDATA(1) = &HD
            bRet = SendData(sDATA, 2)
            bRet = ReadData(3)
            If bRet Then
                If rDATA(0) = Asc("O") Then
                    str = "デバイスの不揮発メモリに Threshold値と" & Chr(&HD) & "出力端子に対応する周波数を書込みました。"
                    ttl = "Command done"
                Else
                    str = "デバイスへの書込みに失敗しました。" & Chr(&HD) & "再度、実行してみてください。"
                    ttl = "Writing Error"
                End If
                System.Media.SystemSounds.Beep.Play()
            Else
                str = "通信が不調です、再度、実行してみてください。"
                ttl = "Communication Error"
                System.Media.SystemSounds.Beep.Play()
            End If
            ' The display is refreshed before the result message, and in Manual once more after it
            ' closes.
            If Mode = 2 Then
                Call btnManu_Click(Me, System.EventArgs.Empty)
            ElseIf Mode = 1 Then
                Call Timer1_Tick(Me, System.EventArgs.Empty)
                Timer1.Enabled = True
            End If
            Dgr = MessageBox.Show(str, ttl)
            If Mode = 2 Then
                Call btnManu_Click(Me, System.EventArgs.Empty)
            End If
        End If
    End Sub
End Class
