<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnAuto As System.Windows.Forms.Button
    Friend WithEvents btnManu As System.Windows.Forms.Button
    Friend WithEvents btnEnd As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents txtThrsh As System.Windows.Forms.TextBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents btnWrite As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox7 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox8 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox9 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox10 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbPortName As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnect As System.Windows.Forms.Label
    Friend WithEvents lblThrMess As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents trkbThesh As System.Windows.Forms.TrackBar
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTest As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents PictureBoxF As System.Windows.Forms.PictureBox

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnAuto = New System.Windows.Forms.Button()
        Me.btnManu = New System.Windows.Forms.Button()
        Me.btnEnd = New System.Windows.Forms.Button()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.PictureBoxF = New System.Windows.Forms.PictureBox()
        Me.txtThrsh = New System.Windows.Forms.TextBox()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.btnWrite = New System.Windows.Forms.Button()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.ComboBox6 = New System.Windows.Forms.ComboBox()
        Me.ComboBox7 = New System.Windows.Forms.ComboBox()
        Me.ComboBox8 = New System.Windows.Forms.ComboBox()
        Me.ComboBox9 = New System.Windows.Forms.ComboBox()
        Me.ComboBox10 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbPortName = New System.Windows.Forms.ComboBox()
        Me.lblConnect = New System.Windows.Forms.Label()
        Me.lblThrMess = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.trkbThesh = New System.Windows.Forms.TrackBar()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTest = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        CType(Me.PictureBoxF, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkbThesh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAuto
        '
        Me.btnAuto.Location = New System.Drawing.Point(198, 10)
        Me.btnAuto.Name = "btnAuto"
        Me.btnAuto.Size = New System.Drawing.Size(64, 27)
        Me.btnAuto.TabIndex = 18
        Me.btnAuto.Text = "自動計測"
        Me.ToolTip1.SetToolTip(Me.btnAuto, "一定間隔でデバイスとの通信を実行し、てデータを取得します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "さらに、それをグラフやOn/Off選択として表示します。")
        '
        'btnManu
        '
        Me.btnManu.Location = New System.Drawing.Point(268, 10)
        Me.btnManu.Name = "btnManu"
        Me.btnManu.Size = New System.Drawing.Size(64, 27)
        Me.btnManu.TabIndex = 17
        Me.btnManu.Text = "手動計測"
        Me.ToolTip1.SetToolTip(Me.btnManu, "１回のみ、デバイスとの通信を実行し、てデータを取得します。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "さらに、それをグラフやOn/Off選択として表示します。")
        '
        'btnEnd
        '
        Me.btnEnd.Location = New System.Drawing.Point(464, 10)
        Me.btnEnd.Name = "btnEnd"
        Me.btnEnd.Size = New System.Drawing.Size(64, 27)
        Me.btnEnd.TabIndex = 16
        Me.btnEnd.Text = "終 了"
        Me.ToolTip1.SetToolTip(Me.btnEnd, "このアプリケーションを終了します。")
        '
        'btnConnect
        '
        Me.btnConnect.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.btnConnect.Location = New System.Drawing.Point(118, 10)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(64, 27)
        Me.btnConnect.TabIndex = 14
        Me.btnConnect.Text = "接続"
        Me.ToolTip1.SetToolTip(Me.btnConnect, "左のPORTをオープンしてデバイスとの通信を確立したり、切断したりします。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "デバイスからの応答がない場合は接続できません。")
        Me.btnConnect.UseVisualStyleBackColor = False
        '
        'Timer1
        '
        '
        'PictureBoxF
        '
        Me.PictureBoxF.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxF.Location = New System.Drawing.Point(10, 3)
        Me.PictureBoxF.Name = "PictureBoxF"
        Me.PictureBoxF.Size = New System.Drawing.Size(502, 220)
        Me.PictureBoxF.TabIndex = 20
        Me.PictureBoxF.TabStop = False
        '
        'txtThrsh
        '
        Me.txtThrsh.Location = New System.Drawing.Point(498, 270)
        Me.txtThrsh.Name = "txtThrsh"
        Me.txtThrsh.Size = New System.Drawing.Size(42, 19)
        Me.txtThrsh.TabIndex = 23
        Me.txtThrsh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txtThrsh, "現在の Threshold値を表示しています。「手動計測」の時は編集可能に" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "なり、数値を書き込" & _
        "んだ上で「Enter」キーを押すことによって入力され" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ます。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Timer2
        '
        Me.Timer2.Interval = 1000
        '
        'btnWrite
        '
        Me.btnWrite.Location = New System.Drawing.Point(36, 274)
        Me.btnWrite.Name = "btnWrite"
        Me.btnWrite.Size = New System.Drawing.Size(183, 29)
        Me.btnWrite.TabIndex = 25
        Me.btnWrite.Text = "現在の設定をデバイスに書き込む"
        Me.ToolTip1.SetToolTip(Me.btnWrite, "現在の設定(Threshold値、デバイスの出力端子に割り当てている周波数)を" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "デバイスの不揮発メモリ" & _
        "に書き込みます。これらの値は、デバイスに電源が" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "入った時に読み込まれます。")
        Me.btnWrite.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(43, 336)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox1.TabIndex = 26
        Me.ToolTip1.SetToolTip(Me.ComboBox1, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(43, 362)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox2.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.ComboBox2, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox3
        '
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Location = New System.Drawing.Point(147, 336)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox3.TabIndex = 28
        Me.ToolTip1.SetToolTip(Me.ComboBox3, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox4
        '
        Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox4.FormattingEnabled = True
        Me.ComboBox4.Location = New System.Drawing.Point(147, 362)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox4.TabIndex = 29
        Me.ToolTip1.SetToolTip(Me.ComboBox4, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox5
        '
        Me.ComboBox5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox5.FormattingEnabled = True
        Me.ComboBox5.Location = New System.Drawing.Point(254, 336)
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox5.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.ComboBox5, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox6
        '
        Me.ComboBox6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox6.FormattingEnabled = True
        Me.ComboBox6.Location = New System.Drawing.Point(254, 362)
        Me.ComboBox6.Name = "ComboBox6"
        Me.ComboBox6.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox6.TabIndex = 31
        Me.ToolTip1.SetToolTip(Me.ComboBox6, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox7
        '
        Me.ComboBox7.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox7.FormattingEnabled = True
        Me.ComboBox7.Location = New System.Drawing.Point(358, 336)
        Me.ComboBox7.Name = "ComboBox7"
        Me.ComboBox7.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox7.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.ComboBox7, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox8
        '
        Me.ComboBox8.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox8.FormattingEnabled = True
        Me.ComboBox8.Location = New System.Drawing.Point(358, 362)
        Me.ComboBox8.Name = "ComboBox8"
        Me.ComboBox8.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox8.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.ComboBox8, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox9
        '
        Me.ComboBox9.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox9.FormattingEnabled = True
        Me.ComboBox9.Location = New System.Drawing.Point(465, 337)
        Me.ComboBox9.Name = "ComboBox9"
        Me.ComboBox9.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox9.TabIndex = 34
        Me.ToolTip1.SetToolTip(Me.ComboBox9, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'ComboBox10
        '
        Me.ComboBox10.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox10.FormattingEnabled = True
        Me.ComboBox10.Location = New System.Drawing.Point(465, 361)
        Me.ComboBox10.Name = "ComboBox10"
        Me.ComboBox10.Size = New System.Drawing.Size(71, 20)
        Me.ComboBox10.TabIndex = 35
        Me.ToolTip1.SetToolTip(Me.ComboBox10, "この出力端子に、どの周波数を割り当てるかをドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中から選択して設定します。また、" & _
        "このテキストのバックカラーが朱色" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "の時は、該当端子がアクティブ(High)になっていることを示しています。")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(101, 316)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(380, 14)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "デバイスの出力端子(10個)にどの周波数を割り当てるかを設定する。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label2.Location = New System.Drawing.Point(252, 279)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 24)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "Threshold" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    Mode"
        '
        'cmbPortName
        '
        Me.cmbPortName.FormattingEnabled = True
        Me.cmbPortName.Location = New System.Drawing.Point(51, 12)
        Me.cmbPortName.Name = "cmbPortName"
        Me.cmbPortName.Size = New System.Drawing.Size(55, 20)
        Me.cmbPortName.TabIndex = 38
        Me.ToolTip1.SetToolTip(Me.cmbPortName, "このパソコンで利用できるシリアルポートがドロップダウンリストの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "中に表示されています。この中から、デ" & _
        "バイスに接続されているもの" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "を選択してください。")
        '
        'lblConnect
        '
        Me.lblConnect.BackColor = System.Drawing.Color.Gray
        Me.lblConnect.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblConnect.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblConnect.Location = New System.Drawing.Point(347, 9)
        Me.lblConnect.Name = "lblConnect"
        Me.lblConnect.Size = New System.Drawing.Size(100, 28)
        Me.lblConnect.TabIndex = 39
        Me.lblConnect.Text = "COMM OFF"
        Me.lblConnect.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.lblConnect, "デバイスとの間との通信が確立すると'緑'となります。")
        '
        'lblThrMess
        '
        Me.lblThrMess.BackColor = System.Drawing.Color.Silver
        Me.lblThrMess.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblThrMess.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblThrMess.Location = New System.Drawing.Point(308, 275)
        Me.lblThrMess.Name = "lblThrMess"
        Me.lblThrMess.Size = New System.Drawing.Size(165, 28)
        Me.lblThrMess.TabIndex = 40
        Me.lblThrMess.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.lblThrMess, resources.GetString("lblThrMess.ToolTip"))
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label3.Location = New System.Drawing.Point(15, 342)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(26, 12)
        Me.Label3.TabIndex = 41
        Me.Label3.Text = "OT1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label4.Location = New System.Drawing.Point(15, 365)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 12)
        Me.Label4.TabIndex = 42
        Me.Label4.Text = "OT2"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label5.Location = New System.Drawing.Point(120, 342)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(26, 12)
        Me.Label5.TabIndex = 43
        Me.Label5.Text = "OT3"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label6.Location = New System.Drawing.Point(120, 365)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(26, 12)
        Me.Label6.TabIndex = 44
        Me.Label6.Text = "OT4"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label7.Location = New System.Drawing.Point(224, 342)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(26, 12)
        Me.Label7.TabIndex = 45
        Me.Label7.Text = "OT5"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label8.Location = New System.Drawing.Point(224, 365)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(26, 12)
        Me.Label8.TabIndex = 46
        Me.Label8.Text = "OT6"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label9.Location = New System.Drawing.Point(331, 342)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(26, 12)
        Me.Label9.TabIndex = 47
        Me.Label9.Text = "OT7"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label10.Location = New System.Drawing.Point(331, 365)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(26, 12)
        Me.Label10.TabIndex = 48
        Me.Label10.Text = "OT8"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label11.Location = New System.Drawing.Point(435, 342)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(26, 12)
        Me.Label11.TabIndex = 49
        Me.Label11.Text = "OT9"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label12.Location = New System.Drawing.Point(435, 365)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(32, 12)
        Me.Label12.TabIndex = 50
        Me.Label12.Text = "OT10"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label13.Location = New System.Drawing.Point(12, 17)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(35, 12)
        Me.Label13.TabIndex = 51
        Me.Label13.Text = "PORT"
        '
        'trkbThesh
        '
        Me.trkbThesh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkbThesh.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.trkbThesh.LargeChange = 10
        Me.trkbThesh.Location = New System.Drawing.Point(512, -3)
        Me.trkbThesh.Maximum = 70
        Me.trkbThesh.Minimum = -20
        Me.trkbThesh.Name = "trkbThesh"
        Me.trkbThesh.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkbThesh.Size = New System.Drawing.Size(45, 221)
        Me.trkbThesh.TabIndex = 54
        Me.trkbThesh.TickFrequency = 10
        Me.trkbThesh.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.ToolTip1.SetToolTip(Me.trkbThesh, "現在の" & _
                " Threshold値を表示しています。また、内部モードの時はバーを" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "操作することにより、その値を" & _
                "変更できます。下のテキストボックスに" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "数値を記入し「Enter」を押すことでも設定できますが、これは「手動" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "計測」" & _
                "の時だけ編集可能となります。")
        Me.trkbThesh.Value = -20
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label14.Location = New System.Drawing.Point(542, -7)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(13, 243)
        Me.Label14.TabIndex = 55
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.trkbThesh)
        Me.Panel1.Controls.Add(Me.PictureBoxF)
        Me.Panel1.Location = New System.Drawing.Point(3, 43)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(549, 227)
        Me.Panel1.TabIndex = 56
        '
        'lblTest
        '
        Me.lblTest.BackColor = System.Drawing.Color.White
        Me.lblTest.Location = New System.Drawing.Point(498, 305)
        Me.lblTest.Name = "lblTest"
        Me.lblTest.Size = New System.Drawing.Size(41, 16)
        Me.lblTest.TabIndex = 57
        Me.lblTest.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.lblTest.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.MidnightBlue
        Me.Label15.Location = New System.Drawing.Point(495, 292)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(51, 11)
        Me.Label15.TabIndex = 58
        Me.Label15.Text = "Threshold" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(550, 394)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lblTest)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblThrMess)
        Me.Controls.Add(Me.lblConnect)
        Me.Controls.Add(Me.cmbPortName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ComboBox10)
        Me.Controls.Add(Me.ComboBox9)
        Me.Controls.Add(Me.ComboBox8)
        Me.Controls.Add(Me.ComboBox7)
        Me.Controls.Add(Me.ComboBox6)
        Me.Controls.Add(Me.ComboBox5)
        Me.Controls.Add(Me.ComboBox4)
        Me.Controls.Add(Me.ComboBox3)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.btnWrite)
        Me.Controls.Add(Me.txtThrsh)
        Me.Controls.Add(Me.btnAuto)
        Me.Controls.Add(Me.btnManu)
        Me.Controls.Add(Me.btnEnd)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "Setter for Audio FRQ Sensor"
        CType(Me.PictureBoxF, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkbThesh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
