Partial Class frmMainForm
    Inherits System.Windows.Forms.Form

#Region " Windows フォーム デザイナによって生成されたコード "

    Private WithEvents mnmMain As System.Windows.Forms.MainMenu
    '注意: 以下のプロシージャは、Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Dim components As System.ComponentModel.IContainer

    Friend WithEvents txtStatus As System.Windows.Forms.Label
    Private WithEvents lbl_status As System.Windows.Forms.Label
    Private WithEvents pnlRs232c As System.Windows.Forms.Panel
    Private WithEvents txtRscStopbit As System.Windows.Forms.TextBox
    Private WithEvents txtRscDatabit As System.Windows.Forms.TextBox
    Private WithEvents lblRscStopbit As System.Windows.Forms.Label
    Private WithEvents lblRscDatabit As System.Windows.Forms.Label
    Private WithEvents cmbRscParity As System.Windows.Forms.ComboBox
    Private WithEvents cmbRscBaudrate As System.Windows.Forms.ComboBox
    Private WithEvents lblRscBaudrate As System.Windows.Forms.Label
    Private WithEvents lblRscPort As System.Windows.Forms.Label
    Private WithEvents lblRscParity As System.Windows.Forms.Label
    Friend WithEvents txtRscPort As System.Windows.Forms.TextBox
    Friend WithEvents btn_End As System.Windows.Forms.Button
    Friend WithEvents btn_Cancel As System.Windows.Forms.Button
    Friend WithEvents btn_stop As System.Windows.Forms.Button
    Friend WithEvents btn_close As System.Windows.Forms.Button
    Friend WithEvents btn_label As System.Windows.Forms.Button
    Friend WithEvents btn_open As System.Windows.Forms.Button
    Private WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rdbPrnType1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbPrnType2 As System.Windows.Forms.RadioButton
    Private WithEvents tmrOutputResult As System.Windows.Forms.Timer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.mnmMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.tmrOutputResult = New System.Windows.Forms.Timer(Me.components)
        Me.txtStatus = New System.Windows.Forms.Label()
        Me.lbl_status = New System.Windows.Forms.Label()
        Me.pnlRs232c = New System.Windows.Forms.Panel()
        Me.txtRscPort = New System.Windows.Forms.TextBox()
        Me.txtRscStopbit = New System.Windows.Forms.TextBox()
        Me.txtRscDatabit = New System.Windows.Forms.TextBox()
        Me.lblRscStopbit = New System.Windows.Forms.Label()
        Me.lblRscDatabit = New System.Windows.Forms.Label()
        Me.cmbRscParity = New System.Windows.Forms.ComboBox()
        Me.cmbRscBaudrate = New System.Windows.Forms.ComboBox()
        Me.lblRscBaudrate = New System.Windows.Forms.Label()
        Me.lblRscPort = New System.Windows.Forms.Label()
        Me.lblRscParity = New System.Windows.Forms.Label()
        Me.btn_End = New System.Windows.Forms.Button()
        Me.btn_Cancel = New System.Windows.Forms.Button()
        Me.btn_stop = New System.Windows.Forms.Button()
        Me.btn_close = New System.Windows.Forms.Button()
        Me.btn_label = New System.Windows.Forms.Button()
        Me.btn_open = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.rdbPrnType1 = New System.Windows.Forms.RadioButton()
        Me.rdbPrnType2 = New System.Windows.Forms.RadioButton()
        Me.pnlRs232c.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtStatus
        '
        Me.txtStatus.BackColor = System.Drawing.Color.White
        Me.txtStatus.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtStatus.ForeColor = System.Drawing.Color.Black
        Me.txtStatus.Location = New System.Drawing.Point(92, 248)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(259, 28)
        Me.txtStatus.TabIndex = 10
        Me.txtStatus.Text = "未接続"
        Me.txtStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_status
        '
        Me.lbl_status.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_status.Location = New System.Drawing.Point(15, 248)
        Me.lbl_status.Name = "lbl_status"
        Me.lbl_status.Size = New System.Drawing.Size(71, 28)
        Me.lbl_status.TabIndex = 11
        Me.lbl_status.Text = "状況"
        Me.lbl_status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlRs232c
        '
        Me.pnlRs232c.BackColor = System.Drawing.SystemColors.Control
        Me.pnlRs232c.Controls.Add(Me.txtRscPort)
        Me.pnlRs232c.Controls.Add(Me.txtRscStopbit)
        Me.pnlRs232c.Controls.Add(Me.txtRscDatabit)
        Me.pnlRs232c.Controls.Add(Me.lblRscStopbit)
        Me.pnlRs232c.Controls.Add(Me.lblRscDatabit)
        Me.pnlRs232c.Controls.Add(Me.cmbRscParity)
        Me.pnlRs232c.Controls.Add(Me.cmbRscBaudrate)
        Me.pnlRs232c.Controls.Add(Me.lblRscBaudrate)
        Me.pnlRs232c.Controls.Add(Me.lblRscPort)
        Me.pnlRs232c.Controls.Add(Me.lblRscParity)
        Me.pnlRs232c.Location = New System.Drawing.Point(14, 8)
        Me.pnlRs232c.Name = "pnlRs232c"
        Me.pnlRs232c.Size = New System.Drawing.Size(362, 161)
        Me.pnlRs232c.TabIndex = 0
        '
        'txtRscPort
        '
        Me.txtRscPort.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRscPort.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtRscPort.Location = New System.Drawing.Point(214, 7)
        Me.txtRscPort.Name = "txtRscPort"
        Me.txtRscPort.Size = New System.Drawing.Size(25, 26)
        Me.txtRscPort.TabIndex = 1
        Me.txtRscPort.Text = "1"
        '
        'txtRscStopbit
        '
        Me.txtRscStopbit.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRscStopbit.Location = New System.Drawing.Point(213, 131)
        Me.txtRscStopbit.Name = "txtRscStopbit"
        Me.txtRscStopbit.ReadOnly = True
        Me.txtRscStopbit.Size = New System.Drawing.Size(17, 26)
        Me.txtRscStopbit.TabIndex = 5
        Me.txtRscStopbit.TabStop = False
        Me.txtRscStopbit.Text = "1"
        Me.txtRscStopbit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtRscDatabit
        '
        Me.txtRscDatabit.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtRscDatabit.Location = New System.Drawing.Point(213, 99)
        Me.txtRscDatabit.Name = "txtRscDatabit"
        Me.txtRscDatabit.ReadOnly = True
        Me.txtRscDatabit.Size = New System.Drawing.Size(17, 26)
        Me.txtRscDatabit.TabIndex = 4
        Me.txtRscDatabit.TabStop = False
        Me.txtRscDatabit.Text = "8"
        Me.txtRscDatabit.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblRscStopbit
        '
        Me.lblRscStopbit.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRscStopbit.Location = New System.Drawing.Point(3, 136)
        Me.lblRscStopbit.Name = "lblRscStopbit"
        Me.lblRscStopbit.Size = New System.Drawing.Size(156, 21)
        Me.lblRscStopbit.TabIndex = 6
        Me.lblRscStopbit.Text = "ストップビット"
        Me.lblRscStopbit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRscDatabit
        '
        Me.lblRscDatabit.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRscDatabit.Location = New System.Drawing.Point(1, 104)
        Me.lblRscDatabit.Name = "lblRscDatabit"
        Me.lblRscDatabit.Size = New System.Drawing.Size(147, 21)
        Me.lblRscDatabit.TabIndex = 7
        Me.lblRscDatabit.Text = "データビット"
        Me.lblRscDatabit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbRscParity
        '
        Me.cmbRscParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRscParity.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbRscParity.Items.AddRange(New Object() {"無し", "奇数", "偶数"})
        Me.cmbRscParity.Location = New System.Drawing.Point(213, 66)
        Me.cmbRscParity.Name = "cmbRscParity"
        Me.cmbRscParity.Size = New System.Drawing.Size(121, 27)
        Me.cmbRscParity.TabIndex = 3
        '
        'cmbRscBaudrate
        '
        Me.cmbRscBaudrate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRscBaudrate.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbRscBaudrate.Items.AddRange(New Object() {"9600bps", "19200bps", "38400bps", "57600bps"})
        Me.cmbRscBaudrate.Location = New System.Drawing.Point(213, 36)
        Me.cmbRscBaudrate.Name = "cmbRscBaudrate"
        Me.cmbRscBaudrate.Size = New System.Drawing.Size(121, 27)
        Me.cmbRscBaudrate.TabIndex = 2
        '
        'lblRscBaudrate
        '
        Me.lblRscBaudrate.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRscBaudrate.Location = New System.Drawing.Point(4, 38)
        Me.lblRscBaudrate.Name = "lblRscBaudrate"
        Me.lblRscBaudrate.Size = New System.Drawing.Size(127, 21)
        Me.lblRscBaudrate.TabIndex = 8
        Me.lblRscBaudrate.Text = "ボーレート"
        Me.lblRscBaudrate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRscPort
        '
        Me.lblRscPort.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRscPort.Location = New System.Drawing.Point(3, 5)
        Me.lblRscPort.Name = "lblRscPort"
        Me.lblRscPort.Size = New System.Drawing.Size(128, 21)
        Me.lblRscPort.TabIndex = 9
        Me.lblRscPort.Text = "ポート"
        Me.lblRscPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRscParity
        '
        Me.lblRscParity.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRscParity.Location = New System.Drawing.Point(4, 71)
        Me.lblRscParity.Name = "lblRscParity"
        Me.lblRscParity.Size = New System.Drawing.Size(128, 21)
        Me.lblRscParity.TabIndex = 10
        Me.lblRscParity.Text = "パリティ"
        Me.lblRscParity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_End
        '
        Me.btn_End.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_End.ForeColor = System.Drawing.Color.Blue
        Me.btn_End.Location = New System.Drawing.Point(259, 290)
        Me.btn_End.Name = "btn_End"
        Me.btn_End.Size = New System.Drawing.Size(117, 43)
        Me.btn_End.TabIndex = 12
        Me.btn_End.Text = "終了"
        Me.btn_End.UseVisualStyleBackColor = True
        '
        'btn_Cancel
        '
        Me.btn_Cancel.Enabled = False
        Me.btn_Cancel.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Cancel.ForeColor = System.Drawing.Color.Blue
        Me.btn_Cancel.Location = New System.Drawing.Point(259, 339)
        Me.btn_Cancel.Name = "btn_Cancel"
        Me.btn_Cancel.Size = New System.Drawing.Size(117, 43)
        Me.btn_Cancel.TabIndex = 10
        Me.btn_Cancel.Text = "キャンセル送信"
        Me.btn_Cancel.UseVisualStyleBackColor = True
        '
        'btn_stop
        '
        Me.btn_stop.Enabled = False
        Me.btn_stop.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_stop.ForeColor = System.Drawing.Color.Blue
        Me.btn_stop.Location = New System.Drawing.Point(136, 341)
        Me.btn_stop.Name = "btn_stop"
        Me.btn_stop.Size = New System.Drawing.Size(117, 43)
        Me.btn_stop.TabIndex = 9
        Me.btn_stop.Text = "中断"
        Me.btn_stop.UseVisualStyleBackColor = True
        '
        'btn_close
        '
        Me.btn_close.Enabled = False
        Me.btn_close.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_close.ForeColor = System.Drawing.Color.Blue
        Me.btn_close.Location = New System.Drawing.Point(136, 290)
        Me.btn_close.Name = "btn_close"
        Me.btn_close.Size = New System.Drawing.Size(117, 43)
        Me.btn_close.TabIndex = 11
        Me.btn_close.Text = "切断"
        Me.btn_close.UseVisualStyleBackColor = True
        '
        'btn_label
        '
        Me.btn_label.Enabled = False
        Me.btn_label.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_label.ForeColor = System.Drawing.Color.Blue
        Me.btn_label.Location = New System.Drawing.Point(13, 339)
        Me.btn_label.Name = "btn_label"
        Me.btn_label.Size = New System.Drawing.Size(117, 43)
        Me.btn_label.TabIndex = 8
        Me.btn_label.Text = "発行"
        Me.btn_label.UseVisualStyleBackColor = True
        '
        'btn_open
        '
        Me.btn_open.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_open.ForeColor = System.Drawing.Color.Blue
        Me.btn_open.Location = New System.Drawing.Point(13, 290)
        Me.btn_open.Name = "btn_open"
        Me.btn_open.Size = New System.Drawing.Size(117, 43)
        Me.btn_open.TabIndex = 7
        Me.btn_open.Text = "接続"
        Me.btn_open.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("ＭＳ ゴシック", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 175)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 29)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "発行データ"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdbPrnType1
        '
        Me.rdbPrnType1.AutoSize = True
        Me.rdbPrnType1.Checked = True
        Me.rdbPrnType1.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdbPrnType1.Location = New System.Drawing.Point(147, 179)
        Me.rdbPrnType1.Name = "rdbPrnType1"
        Me.rdbPrnType1.Size = New System.Drawing.Size(138, 25)
        Me.rdbPrnType1.TabIndex = 6
        Me.rdbPrnType1.TabStop = True
        Me.rdbPrnType1.Text = "固定データ"
        Me.rdbPrnType1.UseVisualStyleBackColor = True
        '
        'rdbPrnType2
        '
        Me.rdbPrnType2.AutoSize = True
        Me.rdbPrnType2.Font = New System.Drawing.Font("ＭＳ ゴシック", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdbPrnType2.Location = New System.Drawing.Point(147, 213)
        Me.rdbPrnType2.Name = "rdbPrnType2"
        Me.rdbPrnType2.Size = New System.Drawing.Size(160, 25)
        Me.rdbPrnType2.TabIndex = 7
        Me.rdbPrnType2.Text = "ファイル読込"
        Me.rdbPrnType2.UseVisualStyleBackColor = True
        '
        'frmMainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(393, 398)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rdbPrnType1)
        Me.Controls.Add(Me.rdbPrnType2)
        Me.Controls.Add(Me.btn_End)
        Me.Controls.Add(Me.btn_Cancel)
        Me.Controls.Add(Me.btn_stop)
        Me.Controls.Add(Me.btn_close)
        Me.Controls.Add(Me.btn_label)
        Me.Controls.Add(Me.btn_open)
        Me.Controls.Add(Me.pnlRs232c)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.lbl_status)
        Me.KeyPreview = True
        Me.Menu = Me.mnmMain
        Me.Name = "frmMainForm"
        Me.Text = "RS232C_STATUS3"
        Me.pnlRs232c.ResumeLayout(False)
        Me.pnlRs232c.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
