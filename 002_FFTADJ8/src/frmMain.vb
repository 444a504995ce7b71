' Drives a serial device that reports an FFT spectrum and switches ten outputs, plots its data and
' sends the user's settings back. Connecting sends 'A' and reads a 24-byte reply holding the
' stored threshold and output frequencies. After that, 'G' fetches a 325-byte frame, once per
' click in manual mode or every 500 ms from Timer1 in auto mode; GetDataAndDisp unpacks it and
' DisplayF draws it over the grid that DispFrame paints. Timer2 sends slider changes with 'H',
' combo changes go out as 'F', and 'P' asks the device to store them. All commands share sDATA and
' rDATA, and Mode, OpenF and DropF decide which handlers use the port or redraw.
Imports System.IO.Ports

Public Class frmMain

#Region "変数定義"
    'Declare the Windows API routine.
    Declare Function GetTickCount Lib "kernel32" () As Int32
    Private CommName As String
    ''' <summary>
    ''' True only after a connect got a valid 'Z' reply. It stays False while the combo selections
    ''' are set during connect, so those changes are not sent to the device.
    ''' </summary>
    Private OpenF As Boolean
    ''' <summary>
    ''' Commands are built from index 0 and end with a carriage return; the longest, 'F', fills
    ''' indices 0 to 41.
    ''' </summary>
    Private sDATA(100) As Byte                  '送信データ作成用配列
    ''' <summary>
    ''' ReadData always overwrites this from index 0, so each reply replaces the previous one; the
    ''' longest expected reply is 325 bytes.
    ''' </summary>
    Private rDATA(1000) As Byte                 '受信データ用配列
    Private bRet As Boolean                     '通信処理用復帰値
    ''' <summary>
    ''' Holds the first 128 bytes of each frame, one byte per element, without combining pairs.
    ''' </summary>
    Private adinDATA(150) As Integer            'FIFOのデータをさらに整理
    ''' <summary>
    ''' Per-bin levels in dB after 20*Log10(raw/10); one frame fills indices 0 to 63.
    ''' </summary>
    Private fftDATA(150) As Integer             'FFTの値
    Private IndexA As Integer                   '取得したADDATAの数
    ''' <summary>
    ''' Number of bins in fftDATA that DisplayF may plot. DispFrame and DisplayF reset it to 0, so a
    ''' received frame's curve is drawn once and later redraws show only the threshold.
    ''' </summary>
    Private IndexF As Integer                   '取得したデータ数
    ''' <summary>
    ''' Third byte of each FFT triplet, indexed by bin. Index 64, which the NoSel entry maps to, is
    ''' never written and stays 0.
    ''' </summary>
    Private OnOfFlg(100) As Integer
    ''' <summary>
    ''' Threshold in dB, as shown on the slider and graph.
    ''' </summary>
    Private Threshold As Integer
    ''' <summary>
    ''' Raw device threshold; 20*Log10(ThesTmp/10) turns it into Threshold, e.g. 1000 gives 40 dB.
    ''' </summary>
    Private ThesTmp As Integer
    ''' <summary>
    ''' Output frequency numbers read at connect, clamped to 0..63; value n selects combo item n-1,
    ''' which is n*100 Hz.
    ''' </summary>
    Private OTS(10) As Integer
    ''' <summary>
    ''' Set by the slider handler and consumed by Timer2, which sends the threshold once and clears
    ''' it.
    ''' </summary>
    Private ThreFlg As Boolean = False
    Private Mode As Integer = 0     '実行モード  Fld = 0, 自動モード = 1, 手動モード = 2
    ''' <summary>
    ''' True while a combo list is open, so DisplayF leaves the combo colours alone.
    ''' </summary>
    Private DropF As Boolean = False
    Private ThVolF As Boolean       'Threshold 設定手段 False = 内部変数、　True = Vol
    Private NmessF As Boolean       ' Threshold 設定手段　messageを出すとその旨の表示を行う
    Private VolIn As Integer        '入力電圧
    ''' <summary>
    ''' Plot cursor used by DisplayF: X is the bin, PX the frequency in Hz and PY the level in dB;
    ''' oldX and oldY hold the previous point.
    ''' </summary>
    Private X As Integer
    Private PX As Integer
    Private PY As Integer
    Private oldX As Integer
    Private oldY As Integer
    Private dashPen As Pen
    Private ActColor As Color = Color.BurlyWood
    Private NactColor As Color = SystemColors.ButtonShadow
    ''' <summary>
    ''' Extra item at index 63, after the 63 frequency items; it is removed once the device's
    ''' settings are loaded.
    ''' </summary>
    Private Const NoSel As String = " ----"
    ''' <summary>
    ''' Differs from the 0 and 1 mode values, so the first report after connecting counts as a
    ''' change.
    ''' </summary>
    Private Const ThOrg = 5 ' Threshold 設定モードの初期状態(内部)
    Private ThrMess(2) As String
    Private ThStat As Integer = ThOrg   'Thresholdの状態  Null=5, Volumeモード = 1 その他 = 0
    ''' <summary>
    ''' The ten output selectors in order; each one's Tag holds its index in this array.
    ''' </summary>
    Private cmbboxOUTs() As ComboBox

    'グラフエリアのサイズ
    Private Const MIN_X As Single = 0
    ''' <summary>
    ''' Graph range is 0..6300 Hz across and -20..70 dB up. The drawing helpers add 20 to y, so -20
    ''' dB maps to the bottom edge; BIX and BIY convert these units to pixels.
    ''' </summary>
    Private Const MAX_X As Single = 6300
    Private Const MIN_Y As Single = -20
    Private Const MAX_Y As Single = 70

    'グラフエリアのサイズ調整を行う変数
    Private BIX, BIY As Single

    'グラフエリアの原点のオフセット
    Private Const Xshft = 25
    Private Const Yshft = 18

    ''' <summary>
    ''' Right and top margins of the plot area. DispFrame also uses Xend's 10 as the step between
    ''' horizontal grid lines.
    ''' </summary>
    Private Const Xend = 10
    Private Const Yend = 7
#End Region

    '***************************************************************************************************************
    '******************************************  Sub Prosedure  ****************************************************
    '***************************************************************************************************************
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReDim cmbboxOUTs(10)
        Dim I As Integer
        Dim J As Integer

        ' This order fixes which output each combo controls, because 'F' sends the selections as
        ' slots 0 to 9 in this order.
        cmbboxOUTs = New ComboBox() {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6, _
                                     ComboBox7, ComboBox8, ComboBox9, ComboBox10}

        ' Combobox 10個に Eventを設定
        For I = 0 To cmbboxOUTs.Length - 1
            AddHandler cmbboxOUTs(I).SelectedIndexChanged, AddressOf cmbboxOUTs_SelectedIndexChanged
            AddHandler cmbboxOUTs(I).DropDown, AddressOf cmbboxOUTs_DropDown
            AddHandler cmbboxOUTs(I).DropDownClosed, AddressOf cmbboxOUTs_DropDownClosed
        Next I

        For J = 0 To 9
            ' cmbboxOUTs_DropDown reads this Tag to find which combo was opened.
            cmbboxOUTs(J).Tag = J
        Next

        ' Comboboxに Itemsを設定
        For J = 0 To 9
            ' Items 0..62 are 100..6300 Hz, so item index i means (i+1)*100 Hz, and the number
            ' sent to the device is i+1.
            For I = 100 To 6300 Step 100
                cmbboxOUTs(J).Items.Add(String.Format("{0, 5}", I))
            Next I

            cmbboxOUTs(J).Items.Add(NoSel)
            ' Index 63 is NoSel. OpenF is still False here, so the SelectedIndexChanged handler
            ' sends nothing.
            cmbboxOUTs(J).SelectedIndex = 63
            cmbboxOUTs(J).Enabled = False
        Next

        ' pen を生成
        dashPen = New Pen(Color.Aquamarine)
        ' pen の設定を行う
        dashPen.DashStyle = Drawing2D.DashStyle.Dash

        ' Timer2 starts here and is paused only inside ThrshAtribute; it acts only when ThreFlg
        ' and OpenF are both set.
        Timer2.Interval = 100
        Timer2.Start()
        Timer2.Enabled = True
        trkbThesh.Enabled = False
        txtThrsh.Enabled = False
        btnAuto.Enabled = False
        btnManu.Enabled = False
        btnWrite.Enabled = False
        btnConnect.BackColor = SystemColors.ButtonShadow

        ' 利用可能なシリアルポートをコンボボックスに追加
        Dim ports As String() = SerialPort.GetPortNames()
        cmbPortName.Items.Clear()
        Dim port As String
        For Each port In ports
            cmbPortName.Items.Add(port)
        Next
        ' If no ports are found, nothing is selected and the connect button returns early.
        If (cmbPortName.Items.Count > 0) Then
            cmbPortName.SelectedIndex = 0
        End If

        'メッセージの設定
        ThrMess(0) = "右上のスライダーで調整"   'その時のモードが内部なら
        ThrMess(1) = "デバイスのVOLUMEで調整"   'その時のモードがVolumeなら

    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        'グラフの再描画
        Application.DoEvents()
        ' DispFrame rebuilds the grid bitmap at the current box size, recomputes BIX and BIY and
        ' resets IndexF, so no curve appears until the next frame.
        DispFrame()
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'リサイズイベント

        'オープン中のみグラフを再描画
        If OpenF Then
            ' BIX and BIY are not recomputed here. Manual mode fetches a fresh frame, mode 0
            ' redraws only the threshold because IndexF is already 0, and auto mode waits for the
            ' next Timer1 tick.
            If Mode = 2 Then
                btnManu_Click(Me, EventArgs.Empty)
            ElseIf Mode = 0 Then
                DisplayF()
            End If
        End If
    End Sub

    '***************************************************************************************************************
    '******************************************  Function Prosedure  ***********************************************
    '***************************************************************************************************************
    'データの読込み専用
    Private Function ReadData(ByVal rnum As Integer) As Boolean
        '通信で受信されているデータのうち必要なデータ分が得られるかチェック

        Dim lngTimeOut As Integer
        ' Busy-waits up to 500 ms for rnum bytes and blocks the UI thread meanwhile. It returns
        ' True only if at least rnum bytes arrived.
        ReadData = False

        'タイムアウトのカウント開始
        lngTimeOut = GetTickCount()
        Do
            'タイムアウト確認
            If GetTickCount() - lngTimeOut >= 500 Then
                ReadData = False
                Exit Do
            End If

            ' 受信バッファにあるバイト数を取得
            If SerialPort1.BytesToRead >= rnum Then
                'データが揃っていればTRUEを返す
                ReadData = True
                Exit Do
            End If

        Loop

        ' Runs even after a timeout, and reads every waiting byte, not just rnum, into rDATA from
        ' index 0, so any extra bytes are consumed too.
        SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)


    End Function

    '送信専用
    Private Function SendData(ByVal dt As Byte(), ByVal num As Integer) As Boolean
        '通信でデータを送信

        SendData = False

        '送信
        Try
            ' On an exception, such as a closed port, the message is shown and False is returned;
            ' callers keep the result in bRet.
            SerialPort1.Write(dt, 0, num)
            SendData = True
        Catch ex As Exception
            MsgBox(ex.Message)
            SendData = False
        End Try

    End Function

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        'ポートをオープンしてデバイスとの通信を確立する

        Dim strMess As String = ""
        Dim I, J As Integer

        ' The same button disconnects when the port is open and connects otherwise.
        If SerialPort1.IsOpen Then
            'オープン中ならクローズ
            Timer1.Enabled = False

            SerialPort1.Close()
            ' Mode goes to 0 before the slider is reset, so the slider's ValueChanged does not set
            ' ThreFlg.
            Mode = 0

            'Connectボタンテキストを 切 断 から 接 続 に変更し、機能も連動
            btnConnect.Text = "接 続"

            ' 各コントロールの状態を再設定
            OpenF = False
            trkbThesh.Value = -20
            txtThrsh.Text = ""
            trkbThesh.Enabled = False
            txtThrsh.Enabled = False
            btnAuto.Enabled = False
            btnManu.Enabled = False

            lblConnect.BackColor = Color.Gray
            lblConnect.Text = "COMM OFF"

            btnAuto.BackColor = NactColor
            btnManu.BackColor = NactColor

            PictureBoxF.Refresh()
            btnWrite.Enabled = False

            cmbPortName.Enabled = True

            For J = 0 To 9
                cmbboxOUTs(J).BackColor = Color.White
                cmbboxOUTs(J).Enabled = False
            Next

            lblThrMess.BackColor = Color.Silver
            lblThrMess.Text = ""
            ' Reset to ThOrg so the first mode report of the next connection shows no message.
            ThStat = ThOrg
        Else
            If cmbPortName.SelectedItem Is Nothing Then Exit Sub
            SerialPort1.PortName = cmbPortName.SelectedItem.ToString()
            CommName = cmbPortName.SelectedItem.ToString()

            ' Closed first so the new parameters apply to a fresh open.
            SerialPort1.Close()

            OpenF = False

            ' シリアルポート通信パラメータを設定
            SerialPort1.PortName = CommName
            SerialPort1.BaudRate = 115200
            SerialPort1.DataBits = 8
            SerialPort1.Parity = System.IO.Ports.Parity.None
            SerialPort1.StopBits = System.IO.Ports.StopBits.One
            SerialPort1.Handshake = System.IO.Ports.Handshake.None

            Try
                SerialPort1.Open()
                bRet = True
            Catch ex As Exception
                MsgBox(ex.Message)
                bRet = False
            End Try

            If bRet Then
                'ポートオープンに成功していればItemの参照を実行
                'この場合、どこかのコンボボックスのItem0の"----"を削除

                'ポートをオープンしたらリセットがかかるので待つ
                WaitH(150)

                ' 送信バッファー内の文字を消去する
                sDATA(0) = &H41 ' A
                sDATA(1) = &HD
                ' The answer to this first 'A' is thrown away together with anything already
                ' buffered; only the reply to the second 'A' is read.
                bRet = SendData(sDATA, 2)

                ' 受信バッファー内の文字を消去する
                SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
                Application.DoEvents()

                ' データ入力要求
                bRet = SendData(sDATA, 2)

                ' データを読み込む ( 24 byte )
                bRet = ReadData(24)

                ' Reply layout: byte 0 is 'Z', bytes 1-2 are the threshold high and low, byte 3 is
                ' not read, and bytes 4-23 are ten high/low output numbers.
                If bRet Then
                    PictureBoxF.Refresh()

                    '正常にデータが取得された場合
                    If rDATA(0) = &H5A Then 'Z
                        'データチェックの結果、エラーではなかった場合
                        '接続されたデバイスの状態にデータを反映させる
                        'Threshold はデバイスが保持している値
                        ThesTmp = rDATA(1) * 256 + rDATA(2)

                        ' Clamping to 2..16000 keeps the dB value between about -14 and 64; for
                        ' example, 2 gives 20*Log10(0.2) = -13.98, stored as -14.
                        If ThesTmp > 16000 Then ' Value too large → maximum
                            ThesTmp = 16000
                        ElseIf ThesTmp < 2 Then  'value too less → minimum
                            ThesTmp = 2
                        End If
                        Threshold = 20 * Math.Log10(ThesTmp / 10)

                        'The Trackbarの数値を反映
                        trkbThesh.Value = Threshold
                        'ラベル等へ数値を反映
                        DispThreshold()

                        I = 0
                        For J = 4 To 23 Step 2
                            ' For example, bytes 0 and 10 give 10, which selects item 9 (1000 Hz);
                            ' a value of 0 gives index -1 and leaves the combo blank.
                            OTS(I) = rDATA(J) * 256 + rDATA(J + 1)
                            If OTS(I) > 63 Then
                                OTS(I) = 63     'Value too large → maximum
                            ElseIf OTS(I) < 0 Then
                                OTS(I) = 0      'value too less → minimum
                            End If
                            'デバイスから取得した出力端子の状態をコンボボックスへ反映する
                            cmbboxOUTs(I).SelectedIndex = OTS(I) - 1
                            ' NoSel is dropped only after a valid reply, leaving each list with
                            ' the 63 frequencies.
                            cmbboxOUTs(I).Items.Remove(NoSel)
                            I += 1
                        Next J

                        'ポートオープンの状況に合わせて各コントロールを設定
                        'Connectボタンテキストを 接 続 から 切 断 に変更し、機能も連動
                        btnConnect.Text = "切 断"
                        btnAuto.Enabled = True
                        btnManu.Enabled = True

                        lblConnect.BackColor = Color.LawnGreen
                        lblConnect.Text = "COMM ON"

                        cmbPortName.Enabled = False
                        ' OpenF turns True only after all combos are set, so the
                        ' SelectedIndexChanged events raised above sent no 'F' command.
                        OpenF = True
                        strMess = ""
                    Else
                        strMess = "応答データが違っています" & _
                                   Chr(13) & Chr(10) & "接続に異常があります" & _
                                   Chr(13) & Chr(10) & "もう一度実行してみて下さい。"
                    End If
                Else
                    'ポートをオープンできたが応答がない場合
                    strMess = "接続機器から応答がありません"
                End If
            Else
                strMess = "ポートをオープンできません" & Chr(13) & Chr(10) & "接続に異常があります"
            End If

            ' Every failure path sets strMess and closes the port again, which leaves the form
            ' disconnected.
            If strMess <> "" Then
                System.Media.SystemSounds.Beep.Play()
                MessageBox.Show(strMess, "Communication Error")
                SerialPort1.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called with the mode byte of every 325-byte reply, and acts only when that byte differs from
    ''' ThStat. Any nonzero byte counts as volume mode. ThStat starts at ThOrg, so the first report
    ''' after connecting always acts, and NmessF keeps that first change silent.
    ''' </summary>
    Private Sub ThrshAtribute(ByVal thrvol As Integer)
        'Threshold モードの変更

        ' 標準Subroutineのため変数の意味を説明
        ' ThrsVol   デバイスからの報告値 Pin4 が Gndにつながれている際にVol.による設定だとVolIn、そうでなければ-1
        ' ThStatus  このSubroutine内での最後の設定状態 Null=5, Volumeモード = 1 その他 = 0
        ' ThVolF    Thresholdの設定をどうするか　True = Volモード, False = 内部
        ' NmessF    モードの遷移が Null以外の状態から来たときの時　True をセット
        
        'nullから来た時は、トグルしない  
        If ThStat = ThOrg Then
            NmessF = True
        End If

        ' The raw byte is compared, so a switch between two different nonzero bytes also counts as
        ' a change and repeats the volume-mode notice.
        If ThStat <> thrvol Then
            ' 基本条件
            ' ThStat と当該処理でのモード(thrvol)が異なっている場合、
            ' つまりモードの変化が起こり、処理を実行する必要がある場合において、

            ' タイマーが動いているなら停止し(必要な処理が済んだら再起動)
            Timer1.Stop()
            ' Both timers stop so that no 'G' or 'H' command interleaves with the message box or
            ' the 'S' exchange.
            Timer2.Stop()

            Dim strMess As String
            'Pin4が Gndに接続されており Threshold設定がデバイスのVolmで行われている状態なら
            'モードＶolを表示する
            If thrvol Then
                ' Threshold の設定を vol にしたなら
                ThVolF = True
                ' An Integer used in If is True when nonzero, so any nonzero mode byte selects
                ' this branch.
                lblThrMess.Text = ThrMess(1)
                lblThrMess.BackColor = Color.Plum

                'モードの初期設定から変更した際は、
                'メッセージボックスの表示と、Trkbar の無効化を行う
                If Not NmessF Then
                    strMess = "現在、デバイスのVOLUME値で Thresholdを設定する" & vbCr & _
                              "モードになりました。(Pin4がGNDに接続されている)" & vbCr & _
                              "各周波数のON/OFFはデバイス実装のVOLUME値で設定" & vbCr & _
                              "します。" & vbCr & _
                              "参考: このモードの Thresholdを設定値をデバイス" & vbCr & _
                              "の EEPROMに書き込むこともできます。これはPin4が" & vbCr & _
                              "オープン時の内部モードで使用されます。"

                    System.Media.SystemSounds.Beep.Play()
                    ' Draws the frame already parsed before the modal box appears. It also resets
                    ' IndexF, so the DisplayF that follows in GetDataAndDisp draws no curve.
                    DisplayF()
                    MessageBox.Show(strMess, "Threshold Set Mode Change")
                End If
            Else

                ThVolF = False
                lblThrMess.Text = ThrMess(0)
                lblThrMess.BackColor = Color.PowderBlue

                ' Threshold の設定を 内部にしたのなら
                'モードの初期設定から変更した際は、
                'メッセージボックスの表示と、Trkbar の有効化を行う
                If Not NmessF Then
                    strMess = "現在、内部の変数で Thresholdを設定するモードに" & vbCr & _
                              "なりました。(Pin4がオープン) 各周波数のON/OFFは" & vbCr & _
                              "デバイスの不揮発メモリに記録されている値を使用" & vbCr & _
                              "します。この値を書き換えるには、スライダーを調" & vbCr & _
                              "整してデバイスに書き込んで下さい。"
                    System.Media.SystemSounds.Beep.Play()
                    DisplayF()
                    MessageBox.Show(strMess, "Threshold Set Mode Change")

                    'モードを内部に変えた際は現状の設定を反映させるために コマンド'S'で
                    '内部設定値をデバイスへ新規に送信する必要がある。
                    '前モードが不定であった場合でも、送信を行う
                    sDATA(0) = &H53 ' S
                    sDATA(1) = &HD
                    bRet = SendData(sDATA, 2)

                    ' Waits for a one-byte reply and overwrites rDATA from index 0; the reply's
                    ' content is not checked.
                    bRet = ReadData(1)
                End If
            End If
            Timer2.Start()
            ' Timer1 restarts only in auto mode, which is the only mode that runs it.
            If Mode = 1 Then Timer1.Start()   'タイマーが動作中ならリスタート

            ' 今回のモードセット処理は終息したので、モードセット状態を保存して終了
            NmessF = False
            ' Storing the raw byte means a later report with the same byte does nothing.
            ThStat = thrvol

            'ThrshAtribute を実行させ終身中にモードの変化が起きていてもそれを
            'デバイスへ送るだけの余裕は確保している。　(コマンド'H'で実行可能)
        End If

    End Sub

    Private Sub DispThreshold()
        'Threshold値を表示

        Dim CG As Graphics
        Dim thrPen As Pen

        ' Draws on the control surface, not the bitmap. Refresh first wipes earlier overlay
        ' drawing back to DispFrame's grid, then the same transforms as DispFrame map graph units
        ' to pixels.
        CG = PictureBoxF.CreateGraphics

        PictureBoxF.Refresh()

        CG.TranslateTransform(0, PictureBoxF.Height - 1)
        CG.ScaleTransform(1, -1)
        CG.TranslateTransform(Xshft, Yshft)

        thrPen = New Pen(Color.Green)
        'pen の設定を行う
        thrPen.DashStyle = Drawing2D.DashStyle.Dash

        ' Green dashed line across 0..6300 Hz at Threshold dB.
        DrawLineFreq(CG, thrPen, MIN_X, Threshold, MAX_X, Threshold)
        thrPen.Dispose()
        CG.Dispose()

        ' Setting the slider raises ValueChanged only when the value differs; in modes 1 and 2
        ' that queues an 'H' send carrying the same value.
        trkbThesh.Value = Threshold
        txtThrsh.Text = Threshold
        ' Shows the raw value; the form's KeyDown handler makes this label visible for Keys.Menu.
        lblTest.Text = ThesTmp

    End Sub

    ''' <summary>
    ''' Converts graph units to pixels, x times BIX and (y+20) times BIY, so -20 dB lands on the
    ''' axis; 40 dB becomes 60*BIY. It expects a Graphics already transformed as in DispFrame.
    ''' </summary>
    Sub DrawLineFreq(ByVal g As Graphics, ByVal p As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        '直線をグラフエリアに合わせて描画

        g.DrawLine(p, x1 * BIX, (y1 + 20) * BIY, x2 * BIX, (y2 + 20) * BIY)

    End Sub

    ''' <summary>
    ''' Only the position is scaled; r1 and r2 stay in pixels.
    ''' </summary>
    Sub DrawEllipseFreq(ByVal g As Graphics, ByVal p As Pen, ByVal x As Single, ByVal y As Single, ByVal r1 As Single, ByVal r2 As Single)
        '円をグラフエリアに合わせて描画

        g.DrawEllipse(p, x * BIX, (y + 20) * BIY, r1, r2)

    End Sub

    ''' <summary>
    ''' Same as DrawEllipseFreq, but filled with the brush.
    ''' </summary>
    Sub FillEllipseFreq(ByVal g As Graphics, ByVal b As SolidBrush, ByVal x As Single, ByVal y As Single, ByVal r1 As Single, ByVal r2 As Single)
        '塗りつぶした円をグラフエリアに合わせて描画

        g.FillEllipse(b, x * BIX, (y + 20) * BIY, r1, r2)

    End Sub

    ''' <summary>
    ''' Width and height are scaled like coordinates, so h gets +20 too; h = MAX_Y gives 90*BIY, the
    ''' full plot height.
    ''' </summary>
    Sub DrawRectangleFreq(ByVal g As Graphics, ByVal p As Pen, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
        '四角をグラフエリアに合わせて描画

        g.DrawRectangle(p, x * BIX, (y + 20) * BIY, w * BIX, (h + 20) * BIY)

    End Sub

    ''' <summary>
    ''' Unlike DrawRectangleFreq, w and h stay in pixels.
    ''' </summary>
    Sub FillRectangleFreq(ByVal g As Graphics, ByVal b As SolidBrush, ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single)
        '塗りつぶした四角をグラフエリアに合わせて描画

        g.FillRectangle(b, x * BIX, (y + 20) * BIY, w, h)

    End Sub


    Private Sub DispFrame()
        '枠を表示

        Dim objBmp As Bitmap
        Dim objGra As Graphics
        Dim W, H As Single
        Dim J As Integer
        Dim objFont As New Font("ＭＳ ゴシック", 9, FontStyle.Regular)
        Dim objBrsh As New SolidBrush(Color.Black)

        ' ここで、Graphicオブジェクトを取得
        objBmp = New Bitmap(PictureBoxF.Width, PictureBoxF.Height)
        If PictureBoxF.Image IsNot Nothing Then PictureBoxF.Image.Dispose()
        PictureBoxF.Image = objBmp
        objGra = Graphics.FromImage(PictureBoxF.Image)

        objGra.Clear(Color.White)

        'オフセット分を指示するDB、Hzを表示
        objGra.DrawString("[dB]", objFont, objBrsh, -1, 2)
        For J = 0 To 4
            objGra.DrawString(String.Format("{0, 5}", (J * 20) - 20), objFont, objBrsh, -10, 196 - J * 43)
        Next J

        objGra.DrawString("[Hz]", objFont, objBrsh, 473, 204)
        For J = 1 To 6
            objGra.DrawString(String.Format("{0, -4}", J * 1000), objFont, objBrsh, 3 + J * 74, 204)
        Next J

        'グラフエリアのサイズを取得し拡大縮小率を求める
        W = PictureBoxF.Width - Xshft - Xend
        H = PictureBoxF.Height - Yshft - Yend

        BIX = W / MAX_X
        ' 90 is the span from MIN_Y (-20) to MAX_Y (70).
        BIY = H / 90       'MAX_Yの数値に合わせる

        'グラフエリアの原点を移動
        objGra.TranslateTransform(0, PictureBoxF.Height - 1)
        'Y座標の正負を上にプラスになるよう反転
        objGra.ScaleTransform(1, -1)
        ' After these three transforms, graph point (0,0) is pixel (25, Height-19), and y grows
        ' upward.
        objGra.TranslateTransform(Xshft, Yshft)

        ' Horizontal lines at -10..60 dB.
        For J = -10 To 60 Step Xend
            DrawLineFreq(objGra, Pens.Orange, MIN_X, J, MAX_X, J)
        Next

        dashPen.Dispose()
        dashPen = New Pen(Color.Aquamarine)
        ' pen の設定を行う
        dashPen.DashStyle = Drawing2D.DashStyle.Dash

        ' Vertical lines every 100 Hz, dashed, and solid at each 1000 Hz.
        For J = 100 To 6200 Step 100
            If (J Mod 1000) <> 0 Then
                DrawLineFreq(objGra, dashPen, J, MAX_Y, J, MIN_Y)
            Else
                DrawLineFreq(objGra, Pens.SeaGreen, J, MAX_Y, J, MIN_Y)
            End If
        Next

        ' The outline covers the whole plot area because DrawRectangleFreq adds 20 to the height.
        DrawRectangleFreq(objGra, Pens.Blue, MIN_X, MIN_Y, MAX_X, MAX_Y)

        objGra.Dispose()
        objFont.Dispose()
        objBrsh.Dispose()

        ' The fresh grid shows no curve until a new frame is parsed.
        IndexF = 0

    End Sub

    Private Sub DisplayF()
        'グラフを表示
        Dim CG As Graphics
        Dim linePen As Pen
        Dim J As Integer

        ' Overlay drawing through CreateGraphics. DispThreshold refreshes the box again, so only
        ' its line, the curve below and the grid remain.
        CG = PictureBoxF.CreateGraphics
        CG.TranslateTransform(0, PictureBoxF.Height - 1)
        CG.ScaleTransform(1, -1)
        CG.TranslateTransform(Xshft, Yshft)
        linePen = New Pen(Color.Orange)
        'pen の設定を行う
        linePen.DashStyle = Drawing2D.DashStyle.Dash

        PictureBoxF.Refresh()

        ' Threshold値の表示
        DispThreshold()

        ' グラフの表示
        For X = 0 To IndexF - 1
            PY = fftDATA(X)

            If X = 0 Then
                PX = 0
                oldX = PX
                oldY = MIN_Y
            Else
                PX = PX + 100
                DrawLineFreq(CG, Pens.Red, oldX, oldY, PX, PY)
                oldY = PY
                oldX = PX
            End If
        Next

        ' On の台を表示
        If Not DropF Then
            For J = 0 To 9
                ' Item i is (i+1)*100 Hz, matching bin i+1, and a nonzero flag paints the combo.
                ' NoSel (63) reads OnOfFlg(64), which is 0, and a blank combo (-1) reads bin 0.
                If OnOfFlg(cmbboxOUTs(J).SelectedIndex + 1) Then
                    cmbboxOUTs(J).BackColor = Color.Coral
                Else
                    cmbboxOUTs(J).BackColor = Color.White
                End If
            Next
        End If

        linePen.Dispose()
        CG.Dispose()
        ' Reset so that redraws without a new frame show only the threshold.
        IndexF = 0

    End Sub


    Private Sub btnEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnd.Click
        ' ポートをクローズして終了

        Timer1.Stop()
        ' The port is closed before End stops the process outright.
        SerialPort1.Close()
        Me.Close()
        End

    End Sub

    Private Sub btnManu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManu.Click
        '手動計測開始

        IndexA = 0
        IndexF = 0
        ' Stopping Timer1 leaves auto mode, so no tick sends 'G' in between.
        Timer1.Stop()

        'Buffer Clear
        SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
        Application.DoEvents()

        ' 転送要求を送信
        sDATA(0) = &H47 ' G
        sDATA(1) = &HD
        bRet = SendData(sDATA, 2)

        Application.DoEvents()

        ' Blocks for up to 500 ms waiting for the 325-byte frame; Mode becomes 2 only after this
        ' read.
        GetDataAndDisp()

        ' 「手動計測」ボタンを押した時の処理
        Mode = 2

        ' ボタンテキストを地色に反映
        btnAuto.BackColor = NactColor
        btnManu.BackColor = ActColor

        ' スライドバーとテキストボックスを有効化
        trkbThesh.Enabled = True
        txtThrsh.Enabled = True

        'ON/OFF 選択ボックスを有効化
        btnWrite.Enabled = True
        Dim J As Integer
        For J = 0 To 9
            cmbboxOUTs(J).Enabled = True
        Next

    End Sub

    Private Sub btnAuto_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuto.Click

        Application.DoEvents()

        'タイマーのインターバルを定義
        '先ずは 500 ms
        Timer1.Interval = 500
        ' Each tick can itself block for up to 500 ms in ReadData.
        Timer1.Start()
        Timer1.Enabled = True

        'データ計測中ならシリアル通信を正常終了する
        ' 「自動計測」ボタンを押した時の処理
        Mode = 1

        ' ボタンテキストを地色に反映
        btnAuto.BackColor = ActColor
        btnManu.BackColor = NactColor

        ' スライドバーを有効化、テキストボックスを無効化
        trkbThesh.Enabled = True
        ' The text box stays off in auto mode, so only the slider changes the threshold.
        txtThrsh.Enabled = False

        'ON/OFF 選択ボックス
        btnWrite.Enabled = True
        Dim J As Integer
        For J = 0 To 9
            cmbboxOUTs(J).Enabled = True
        Next

    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If OpenF Then
            ' Discards anything left from an earlier command, so the 325 bytes read next start at
            ' the new frame's first byte.
            SerialPort1.Read(rDATA, 0, SerialPort1.BytesToRead)
            IndexA = 0
            IndexF = 0

            Application.DoEvents()
            ' 転送要求を送信
            sDATA(0) = &H47 ' G
            sDATA(1) = &HD
            bRet = SendData(sDATA, 2)

            Application.DoEvents()

            GetDataAndDisp()
        End If
    End Sub

    Private Sub GetDataAndDisp()
        'データ送信要求を行った後のデータの受信処理とデータ表示
        Dim I As Integer
        Dim K As Integer

        ' &H145 is 325: 128 AD bytes, 64 three-byte FFT entries, then threshold high and low, the
        ' mode byte and two volume bytes.
        bRet = ReadData(&H145) ' 325 byte
        If bRet Then
            ' AD の FIFO 受信データと FFT 解析結果の受信データを分離する処理
            ' AD の FIFO データの並び 各2バイト×64個            ベースアドレス + 000 AD0-H
            '                                                     + 001 AD0-L
            '                                                     + 002 AD1-H
            '                                                     : :
            '                                                     + 127 AD63-L
            ' FFT の結果の並び        各2バイト×63個            ベースアドレス + 128 Result0-BL
            '                                                     + 129 Result0-BH
            '                                                     + 130 Input
            '                                                     + 131 Result1-BL
            '                                                     + 132 Result1-BH
            '                                                     + 133 Input
            '                                                     : :
            '                                                     + 188 Result61-BL
            '                                                     + 189 Result61-BH
            '                                                     + 190 Input
            ' Threshold値  （デバイスから出力し検知器へ入力後の値）
            '                                                     + 191 Threshold-H
            '                                                     + 192 Threshold-L
            ' Pin4がGndにつながれている際にVolによる設定なら:  + 193 0
            '                                                     + 194 InputVol-H
            '                                                     + 195 InputVol-L

            'ADデータの整理
            For I = 0 To &H7F
                'ADデータ
                adinDATA(I) = rDATA(I)
                IndexA += 1
            Next I

            K = I
            For I = 0 To &HBF Step 3
                ' FFTの結果を 2byte*64(実データは63)で取得
                ' MSB で  Input = (結果MSB*256 + 結果LSB)をDataに
                ' Input を結果 着信順に入れた配列を作る。
                fftDATA(IndexF) = rDATA(K) * 256 + rDATA(K + 1)

                ' とりこんだデータが有理数の場合の処理 現在は1以下なら１にして20 Log10(x/10)
                If fftDATA(IndexF) < 1 Then fftDATA(IndexF) = 1
                ' Raw 0 becomes 1 and then -20 dB, raw 10 is 0 dB and raw 10000 is 60 dB; the
                ' Integer array rounds the result.
                fftDATA(IndexF) = 20 * Math.Log10(fftDATA(IndexF) / 10)

                ' DisplayF treats any nonzero value here as "on".
                OnOfFlg(IndexF) = rDATA(K + 2)

                K += 3
                IndexF += 1

            Next I

            ' Threshold値を取得
            ThesTmp = rDATA(K) * 256 + rDATA(K + 1)

            ' Same clamp and conversion as the connect reply, so both paths yield the same dB
            ' value.
            If ThesTmp > 16000 Then ' Value too large → maximum
                ThesTmp = 16000
            ElseIf ThesTmp < 2 Then  'value too less → minimum
                ThesTmp = 2
            End If
            
            Threshold = 20 * Math.Log10(ThesTmp / 10)
            
            'Threshold を TrackBar に表示
            trkbThesh.Value = Threshold

            'Thresholdモードの反映
            ThrshAtribute(rDATA(K + 2))

            'Pin4が Gndに接続さされているならVolume値を取得
            VolIn = rDATA(K + 3) * 256 + rDATA(K + 4)
        End If

        Application.DoEvents()
        ' Runs even after a failed read; with IndexF still 0, it then draws only the threshold
        ' line.
        DisplayF()

    End Sub

    Public Sub WaitH(ByVal tw As Short)
        '指定した時間待つ

        Static lngTimeOut As Integer
        ' Busy loop that blocks the UI thread for tw milliseconds; as a Short, tw cannot exceed
        ' 32767.
        lngTimeOut = GetTickCount()

        Do While GetTickCount() - lngTimeOut < tw
        Loop

    End Sub

    Private Sub trkbThesh_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkbThesh.ValueChanged

        ' In mode 0, slider changes, including the programmatic ones made during connect and
        ' disconnect, are ignored. Otherwise Timer2 picks up ThreFlg on its next 100 ms tick.
        If Mode <> 0 Then
            ThreFlg = True
            txtThrsh.Text = CStr(trkbThesh.Value)
        End If

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        If ThreFlg And OpenF Then
            Threshold = trkbThesh.Value
            ' Inverse of the dB conversion: 40 dB gives 10^2*10 = 1000, and -20 dB gives 1, which
            ' a later read clamps to 2 and shows as -14.
            ThesTmp = 10 ^ (Threshold / 20) * 10

            'デバイスへ書き込み
            sDATA(0) = &H48 ' H
            ' Four uppercase hex ASCII digits, zero-padded: 1000 is "3E8", padded to "0003E8" and
            ' cut to "03E8", so the command is 'H','0','3','E','8',CR.
            Dim sTmp As String = "000" & Hex(ThesTmp)
            sTmp = Microsoft.VisualBasic.Right(sTmp, 4)
            Dim i As Integer
            For i = 1 To 4
                sDATA(i) = Asc(Mid(sTmp, i, 1))
            Next
            sDATA(5) = &HD
            bRet = SendData(sDATA, 6)

            ' Auto mode needs no redraw here because Timer1 fetches new frames anyway; manual mode
            ' fetches one at once.
            If Mode = 0 Then
                DispThreshold()
            ElseIf Mode = 2 Then
                DispThreshold()
                btnManu_Click(Me, EventArgs.Empty)
            End If

            ThreFlg = False
        End If

    End Sub

    Private Sub txtThrsh_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtThrsh.KeyPress

        ' Only Enter applies the value, and non-numeric text is ignored. CInt rounds half to even,
        ' so "12.5" gives 12, and the clamp matches the -20..70 dB graph range.
        If e.KeyChar = vbCr Then
            If Not IsNumeric(txtThrsh.Text) Then Exit Sub
            Threshold = CInt(txtThrsh.Text)
            If Threshold > 70 Then
                Threshold = 70
            ElseIf Threshold < -20 Then
                Threshold = -20
            End If
            ' This raises ValueChanged, which sets ThreFlg so Timer2 sends the value; an unchanged
            ' value sends nothing.
            trkbThesh.Value = Threshold
        End If

    End Sub


    ''' <summary>
    ''' Every change resends all ten selections, not just the changed one. OpenF is False while the
    ''' combos are filled at load and set at connect, so those changes send nothing.
    ''' </summary>
    Private Sub cmbboxOUTs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '出力端子に割り当てる周波数が変更されたときの動作

        If OpenF Then

            Dim sSTmp As String
            Dim J As Integer
            Dim K As Integer
            'タイマーを停止（重ならないように）
            Timer1.Enabled = False

            sDATA(0) = &H46 ' F
            For J = 0 To 9
                ' Each slot is SelectedIndex+1 as four hex ASCII digits: 1000 Hz (index 9) is
                ' "000A", NoSel (63) is "0040" and a blank combo is "0000".
                Dim idxTmp As Integer = cmbboxOUTs(J).SelectedIndex + 1
                '選択番号を Hexに変換したものを sDATAに書き込む
                sSTmp = "000" & Hex(idxTmp)
                sSTmp = Microsoft.VisualBasic.Right(sSTmp, 4)

                For K = 1 To 4
                    ' Slot J occupies sDATA(1+4J) to sDATA(4+4J), so the ten slots fill 1..40 and
                    ' the CR goes at 41, 42 bytes in all.
                    sDATA(K + J * 4) = Asc(Mid(sSTmp, K, 1))
                Next K
            Next

            ' Delimiter
            sDATA(41) = &HD

            ' 'F'コマンドとして送信する
            bRet = SendData(sDATA, 42)

            'Buttonにフォーカスを移しておく
            btnWrite.Focus()

            ' 裏でデバイスの設定が実行されている間、処理を止める（重複発信を避ける）
            WaitH(100)

            ' 再描画
            If Mode = 2 Then
                ' Manual mode re-reads to show the new output state, auto mode resumes polling,
                ' and mode 0 leaves Timer1 off.
                btnManu_Click(Me, EventArgs.Empty)
            ElseIf Mode = 1 Then
                Timer1.Enabled = True
            End If

            ' ドロップダウンが閉じている場合、そのまま処理を終了する
            DropF = False

        End If

    End Sub

    ''' <summary>
    ''' Opening a list whitens that combo and sets DropF, so DisplayF does not recolour the combos
    ''' while the list is shown.
    ''' </summary>
    Private Sub cmbboxOUTs_DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
        'ドロップダウンした際の処理

        ' どの Combo - Box からきたかを取得
        Dim tg As Integer = CInt(DirectCast(sender, System.Windows.Forms.ComboBox).Tag)

        ' スタイルを戻す
        cmbboxOUTs(tg).BackColor = Color.White

        ' ドロップボックスが開いていることを記録
        ' 開いている間は、表示の更新を行わない
        DropF = True

    End Sub

    ''' <summary>
    ''' Clears DropF so DisplayF resumes recolouring the combos on its next call.
    ''' </summary>
    Private Sub cmbboxOUTs_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs)
        'ドロップボックスが閉じられたときの処理
        ' ドロップボックスが閉じられていることを記録
        DropF = False

        'Buttonにフォーカスを移しておく
        btnWrite.Focus()
    End Sub

    ''' <summary>
    ''' Sends 'P' and expects a reply whose first byte is 'O' (&amp;H4F) within 500 ms.
    ''' </summary>
    Private Sub btnWrite_Click(ByVal sender As Object, e As EventArgs) Handles btnWrite.Click

        If OpenF Then
            Dim strMess As String
            Dim titleBar As String

            strMess = "デバイスの不揮発メモリに Threshold値と" & vbCr _
                      & "出力端子に対応する周波数を書込みますか？"
            titleBar = "Ask Write"

            Dim result As DialogResult = _
                    MessageBox.Show(strMess, titleBar, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            ' On Cancel, manual mode still re-reads a frame to redraw; the other modes just
            ' return.
            If result = Windows.Forms.DialogResult.Cancel Then
                If Mode = 2 Then
                    btnManu_Click(Me, EventArgs.Empty)
                Else
                    Exit Sub
                End If
            Else

                ' タイマーが動作している可能性があるため一旦停止
                Timer1.Enabled = False

                ' 転送要求を送信
                sDATA(0) = &H50 ' P
                sDATA(1) = &HD
                bRet = SendData(sDATA, 2)

                'データを読み込む
                bRet = ReadData(3)

                ' ReadData needs three bytes, but only the first is checked.
                If bRet Then
                    If rDATA(0) = &H4F Then
                        strMess = "デバイスの不揮発メモリに Threshold値と" & vbCr _
                                  & "出力端子に対応する周波数を書込みました。"
                        titleBar = "Command done"
                    Else
                        strMess = "デバイスへの書込みに失敗しました。" & vbCr _
                                  & "再度、実行してみてください。"
                        titleBar = "Writing Error"
                        System.Media.SystemSounds.Beep.Play()
                    End If
                Else
                    strMess = "通信が不調です、再度、実行してみてください。"
                    titleBar = "Communication Error"
                    System.Media.SystemSounds.Beep.Play()
                End If

                ' 手動計測中だった場合は再度計測を行う
                If Mode = 2 Then
                    btnManu_Click(Me, EventArgs.Empty)
                ElseIf Mode = 1 Then
                    ' Auto mode fetches one frame immediately, then resumes Timer1, which was
                    ' stopped above.
                    Timer1_Tick(Me, EventArgs.Empty)
                    Timer1.Enabled = True
                End If

                ' The PictureBox does not keep drawing made through CreateGraphics, so in manual
                ' mode a second read after this dialog redraws the curve.
                MessageBox.Show(strMess, titleBar)

                '手動計測中だった場合
                If Mode = 2 Then btnManu_Click(Me, EventArgs.Empty)

            End If
        End If

    End Sub


    ''' <summary>
    ''' Holding the Menu key shows lblTest with the raw threshold; KeyUp hides it again.
    ''' </summary>
    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Menu

                '出力は VolIn/11000*5 

                Me.lblTest.Visible = True
        End Select

    End Sub


    ''' <summary>
    ''' Joins VolIn scaled by 5/11000, the raw threshold and the dB threshold with commas; a VolIn
    ''' of 5500 gives 2.5 as the first field.
    ''' </summary>
    Private Sub OutVal()
        Dim strTMp As String = VolIn / 11000 * 5 & "," & ThesTmp & "," & Threshold

    End Sub

    Private Sub frmMain_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            Case Keys.Menu

                '出力は VolIn/11000*5, ThesTmp, Threshold, Ot1, Ot2,... Ot10 の形

                Me.lblTest.Visible = False
        End Select
    End Sub



End Class
