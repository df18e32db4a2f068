' Drives label printing over a COM port through one PtRs232c instance held by the form. Each
' button handler first disables controls, then calls one method of that instance. It then shows
' the returned code as status text and re-enables controls according to the outcome. The enabled
' states set the call order: open must succeed before Label, Cancel or Disconnect can be used, and
' Open and End come back only after a successful close. A label is either built in memory from
' escape commands plus a bitmap or read raw from Label.txt, and a timer polls getOutputStatus
' while the send runs.
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic
Imports System.Reflection
Imports ST3CLS_VB

Public Class frmMainForm

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    '----------------------
    '通信クラス
    '----------------------
    Private PtRs232c As New PtRs232c

    '*******************************************************
    '処理名 : btn_End_Click
    '機能   : 終了
    '*******************************************************
    Private Sub btn_End_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_End.Click
        '終了
        Application.Exit()
    End Sub

    '*******************************************************
    '処理名 : btn_open_click
    '機能   : 接続
    '*******************************************************
    Private Sub btn_open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_open.Click
        '接続
        Dim ret As Integer = 0
        ' objParam is filled field by field from the panel's controls and passed once to open. The
        ' port name is the prefix COM plus the text box, so entering 3 gives COM3.
        Dim objParam As PtRs232cParam

        '操作不能
        btn_open.Enabled = False
        btn_End.Enabled = False
        btn_close.Enabled = False
        pnlRs232c.Enabled = False

        '再表示
        Refresh()

        'パラメータ取得
        objParam.ComPort = "COM" & txtRscPort.Text
        ' The baud rate is passed as a code equal to the list index plus one, so the default index
        ' 1 set in frmMainForm_Load gives 2. An index outside 0 to 3 matches no case, so no value
        ' is assigned here.
        Select Case cmbRscBaudrate.SelectedIndex
            Case 0
                objParam.Baudrate = 1
            Case 1
                objParam.Baudrate = 2
            Case 2
                objParam.Baudrate = 3
            Case 3
                objParam.Baudrate = 4
        End Select
        ' The parity code is the list index itself, 0 to 2.
        Select Case cmbRscParity.SelectedIndex
            Case 0
                objParam.Parity = 0
            Case 1
                objParam.Parity = 1
            Case 2
                objParam.Parity = 2
        End Select

        ' The timeout is fixed here and is not taken from the form.
        objParam.Timeout = 30000

        '接続処理
        ret = PtRs232c.open(objParam)
        ' On success the panel and End stay disabled, so settings cannot change and End cannot be
        ' used until Disconnect succeeds. A return code other than 0, -1 or -2 leaves every button
        ' disabled as set above.
        If ret = 0 Then
            txtStatus.Text = "接続成功"
            btn_open.Enabled = False
            btn_label.Enabled = True
            btn_Cancel.Enabled = True
            btn_close.Enabled = True
        ElseIf ret = -1 Then
            txtStatus.Text = "接続失敗"
            btn_open.Enabled = True
            btn_label.Enabled = False
            btn_close.Enabled = False
            btn_End.Enabled = True
            pnlRs232c.Enabled = True
        ElseIf ret = -2 Then
            txtStatus.Text = "パラメータエラー"
            btn_open.Enabled = True
            btn_label.Enabled = False
            btn_close.Enabled = False
            btn_End.Enabled = True
            pnlRs232c.Enabled = True
        End If

        '再表示
        Refresh()
        Activate()
        Focus()
    End Sub

    '*******************************************************
    '処理名 : btn_label_Click
    '機能   : 発行
    '*******************************************************
    Private Sub btn_label_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_label.Click
        '発行
        Dim objRecieve As PtOutputResult
        Dim RawData() As Byte
        Dim strAplPath As String

        ' Both label sources are looked up in the folder of the running assembly, not in the
        ' current directory.
        strAplPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        '---ファイルがある場合のみ印刷可能---
        If rdbPrnType1.Checked = True Then
            'ファイル存在確認
            If File.Exists(strAplPath & "\" & "sato.bmp") = False Then
                ' The file needed depends on the radio button: bitmap mode needs sato.bmp and the
                ' other mode needs Label.txt. If the file is missing, the handler returns before
                ' any control is disabled.
                MessageBox.Show("ラベル印刷用グラフィックファイルが存在しません。", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
        Else
            'ファイル存在確認
            If File.Exists(strAplPath & "\" & "Label.txt") = False Then
                MessageBox.Show("ラベル印刷用ファイルが存在しません。", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If
        End If

        '操作不能
        btn_label.Enabled = False
        ' Stop is enabled only for the duration of this send and is disabled again once the result
        ' is shown.
        btn_close.Enabled = False
        btn_Cancel.Enabled = False
        btn_stop.Enabled = True

        '再表示
        Refresh()

        '監視タイマー開始
        tmrOutputResult.Enabled = True

        ' The status timer runs from here until outputLabel returns, and its Tick handler writes
        ' the polled state to txtStatus. The &HFF preset is replaced by the value outputLabel
        ' returns.
        objRecieve.Ret = &HFF

        'ラベルデータ取得
        If rdbPrnType1.Checked = True Then
            ' In file mode the bytes of Label.txt are sent exactly as stored, with no encoding or
            ' framing added. In bitmap mode LabelData builds the whole command stream.
            RawData = LabelData()
        Else
            Dim FS As FileStream
            Dim BR As BinaryReader
            Dim sFileName As String

            sFileName = strAplPath & "\" & "Label.txt"

            FS = New FileStream(sFileName, FileMode.Open, FileAccess.Read)
            BR = New BinaryReader(FS)

            RawData = BR.ReadBytes(CInt(FS.Length))
            FS.Close()
            BR.Close()
        End If

        'データ送受信
        objRecieve = PtRs232c.outputLabel(RawData)


        'タイマー停止
        tmrOutputResult.Enabled = False

        '受信結果
        Select Case objRecieve.Ret
            ' Result codes not listed here leave the last text written by the timer in place.
            Case &H1
                txtStatus.Text = "PTS_RINTING"
            Case &H6
                txtStatus.Text = "ラベル印刷完了(ACK)"
            Case &H15
                txtStatus.Text = "ラベル印刷完了(NAK)"
            Case &HFD
                txtStatus.Text = "ラベル印刷中止"
            Case &HFE
                txtStatus.Text = "タイムアウトエラー(要切断)"
            Case &HFF
                txtStatus.Text = "システムエラー"
            Case &HFC
                txtStatus.Text = "未接続"
        End Select

        '操作可能
        btn_label.Enabled = True
        ' Controls are restored for every result code, including the timeout code &HFE.
        btn_close.Enabled = True
        btn_Cancel.Enabled = True
        btn_stop.Enabled = False

        '再表示
        Refresh()
        Activate()
        Focus()
    End Sub

    ''' <summary>
    ''' Builds one byte stream in three parts placed back to back: the command header as Shift_JIS
    ''' text, the raw bytes of sato.bmp, and a trailer. Example: a 300-byte header, a 1000-byte
    ''' bitmap and the 6-byte trailer give a 1306-byte array, with the bitmap at offset 300 and the
    ''' trailer at 1300.
    ''' </summary>
    Private Function LabelData() As Byte()
        'ラベルデータ送信
        Dim StxETxData() As Byte
        Dim BMPData() As Byte
        Dim RawData() As Byte
        Dim ASCIIData() As Byte
        Dim Stx As String
        Dim Esc As String
        Dim Etx As String
        Dim strASCIIData As String

        'ラベルデータセット
        Stx = ChrW(2)
        ' STX opens the stream and ETX closes it, and every command between them starts with ESC.
        Esc = ChrW(27)
        Etx = ChrW(3)

        'SATO BMPファイルのパスを印刷位置とする
        Dim strFile2 As String
        Dim strAplPath As String

        strAplPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        strFile2 = strAplPath & "\" & "sato.bmp"

        ' The last command appended is directly followed by the bitmap bytes that are copied in
        ' below.
        strASCIIData = Stx
        strASCIIData = strASCIIData & Esc & "A"
        strASCIIData = strASCIIData & Esc & "A1V00424H0400"
        strASCIIData = strASCIIData & Esc & "KC1"
        strASCIIData = strASCIIData & Esc & "V0030" & Esc & "H0010"
        strASCIIData = strASCIIData & Esc & "FW0202V0389H0389"
        strASCIIData = strASCIIData & Esc & "V0140" & Esc & "H0040" & Esc & "P00" & Esc & "L0102"
        ' Some text fields contain Japanese characters, which is why the header is encoded as
        ' Shift_JIS. Each of those characters takes two bytes.
        strASCIIData = strASCIIData & Esc & "K9B商品コード"
        strASCIIData = strASCIIData & Esc & "V0140" & Esc & "H0240" & Esc & "P00" & Esc & "L0102"
        strASCIIData = strASCIIData & Esc & "X22,SAT123"
        strASCIIData = strASCIIData & Esc & "V0200" & Esc & "H0040" & Esc & "P00" & Esc & "L0102"
        strASCIIData = strASCIIData & Esc & "K9B商品名"
        strASCIIData = strASCIIData & Esc & "V0200" & Esc & "H0240" & Esc & "P00" & Esc & "L0102"
        strASCIIData = strASCIIData & Esc & "X22,SG408R"
        strASCIIData = strASCIIData & Esc & "V0284" & Esc & "H0100"
        strASCIIData = strASCIIData & Esc & "D102080*SAT123*"
        strASCIIData = strASCIIData & Esc & "%0" & Esc & "V0370" & Esc & "H0100" & Esc & "P00" & Esc & "L0101"   '①
        strASCIIData = strASCIIData & Esc & "X22,*SAT123*"
        strASCIIData = strASCIIData & Esc & "%0" & Esc & "V0060" & Esc & "H0080"
        ' FileLen gives the bitmap size, zero-padded to five digits and followed by a comma, so a
        ' 1234-byte file appends 01234, to the header. This number matches the byte count read
        ' from the same file below.
        strASCIIData = strASCIIData & Esc & "GM" & Format(FileLen(strFile2), "00000") & ","

        ' Only the header goes through the text encoding, so the bitmap bytes read afterwards
        ' reach the stream unchanged.
        ASCIIData = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(strASCIIData)

        'BMPファイルを読む
        Dim fs As FileStream = New FileStream(strFile2, FileMode.Open, FileAccess.Read)
        ' ReDim takes an upper bound, hence Length - 1 for an array of exactly the file size.
        ReDim BMPData(fs.Length - 1)
        fs.Read(BMPData, 0, BMPData.Length)
        fs.Close()

        ' The Stx variable is reused to build the trailer: ESC Q1, ESC Z, then ETX, six characters
        ' in all, encoded the same way.
        Stx = Esc & "Q1"
        Stx = Stx & Esc & "Z"
        Stx = Stx & Etx
        StxETxData = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes(Stx)
        ReDim RawData(ASCIIData.Length + BMPData.Length + StxETxData.Length - 1)
        ' Each copy starts where the previous part ended, so the offsets are running sums of the
        ' earlier lengths.
        Array.Copy(ASCIIData, 0, RawData, 0, ASCIIData.Length)
        Array.Copy(BMPData, 0, RawData, ASCIIData.Length, BMPData.Length)
        Array.Copy(StxETxData, 0, RawData, ASCIIData.Length + BMPData.Length, StxETxData.Length)

        Return RawData

    End Function

    Private Function KanjiConv(ByVal strSiftJis As String) As String
        Const JISLEN As Byte = 2
        Dim hexStr As String
        Dim strConv As String = String.Empty
        Dim HanLow As Byte
        Dim HanHigh As Byte

        For iLoop As Integer = 1 To Len(strSiftJis)
            hexStr = Hex(Asc(Mid(strSiftJis, iLoop, 1)))
            hexStr = hexStr.Substring(4, JISLEN + JISLEN)

            If hexStr = "20" Then
                Exit For
            End If

            HanHigh = CByte(Val("&h" & Mid(hexStr, 1, JISLEN)))
            HanLow = CByte(Val("&h" & Mid(hexStr, 3, JISLEN)))

            If HanHigh >= &HE0 Then
                HanHigh = CByte(HanHigh - &H40)
            End If
            HanHigh = CByte((HanHigh - &H81) * 2 + &H21)

            If HanLow > &H7F Then
                HanLow = CByte(HanLow - 1)
            End If

            If HanLow > &H9D Then
                HanHigh = CByte(HanHigh + 1)
                HanLow = CByte(HanLow - &H7D)
            Else
                HanLow = CByte(HanLow - &H1F)
            End If

            strConv = strConv & Hex(HanHigh) & Hex(HanLow)
        Next

        Return strConv
    End Function

    '*******************************************************
    '処理名 : btn_close_Click
    '機能   : 切断
    '*******************************************************
    Private Sub btn_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_close.Click
        '切断
        Dim ret As Boolean = False

        '操作不能
        btn_open.Enabled = False
        ' Open, Label, Disconnect and Cancel are disabled before close, while End is left as it
        ' was.
        btn_label.Enabled = False
        btn_close.Enabled = False
        btn_Cancel.Enabled = False

        '再表示
        Refresh()

        'クローズ
        ret = PtRs232c.close()

        ' On failure Open and End stay disabled while Label, Cancel and Disconnect return. A new
        ' connection, or exit through End, therefore needs a later successful close.
        If ret Then
            txtStatus.Text = "切断成功"
            btn_open.Enabled = True
            btn_End.Enabled = True
            btn_label.Enabled = False
            btn_close.Enabled = False
            btn_Cancel.Enabled = False
            pnlRs232c.Enabled = True
            Refresh()
        ElseIf Not ret Then
            txtStatus.Text = "切断失敗"
            btn_open.Enabled = False
            btn_End.Enabled = False
            btn_label.Enabled = True
            btn_close.Enabled = True
            btn_Cancel.Enabled = True
            Refresh()
        End If

        Activate()
        Focus()
    End Sub

    '*******************************************************
    '処理名 : tmrOutputResult_Tick
    '機能   : 輸送結果取得タイマー
    '*******************************************************
    Private Sub tmrOutputResult_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrOutputResult.Tick
        '輸送結果取得
        Dim stat As Integer = 0

        'ステータス取得
        stat = PtRs232c.getOutputStatus()

        ' Codes 0 to 3 are progress states and negative codes map to error states such as offline
        ' or paper end. Any other value leaves the text unchanged.
        Select Case stat
            Case 0
                txtStatus.Text = "印刷受付無し"
            Case 1
                txtStatus.Text = "印刷処理中"
            Case 2
                txtStatus.Text = "ラベルデータ送信中"
            Case 3
                txtStatus.Text = "完了待ち"
            Case -1
                txtStatus.Text = "オフライン"
            Case -2
                txtStatus.Text = "ヘッドオープン"
            Case -3
                txtStatus.Text = "ペーパーエンド"
            Case -4
                txtStatus.Text = "リボンエンド"
            Case -5
                txtStatus.Text = "センサエラー"
            Case -6
                txtStatus.Text = "カバーオープン"
        End Select
    End Sub

    '*******************************************************
    '処理名 : btn_Stop_Click
    '機能   : 中止
    '*******************************************************
    Private Sub btn_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_stop.Click
        ' The result of stop is discarded. What happened shows up in the code outputLabel returns
        ' to btn_label_Click, where &HFD is displayed as aborted.
        Call PtRs232c.stop()

        '再表示
        Refresh()
        Activate()
        Focus()
    End Sub

    '*******************************************************
    '処理名 : btn_Cancel_Click
    '機能   : キャンセル送信
    '*******************************************************
    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        'キャンセル送信
        Dim objRecieve As PtReceiveData

        'EOT信号送信
        objRecieve.Ret = &HFF
        ' The &HFF preset is replaced by what sendCancel returns. Unlike the label result, 0 here
        ' means the cancel completed.
        objRecieve = PtRs232c.sendCancel()

        '操作不能
        btn_label.Enabled = False
        btn_Cancel.Enabled = False
        btn_close.Enabled = False

        ' Codes not listed leave the previous status text.
        Select Case objRecieve.Ret
            Case 0
                txtStatus.Text = "キャンセル完了"
            Case &HFC
                txtStatus.Text = "未接続"
            Case &HFD
                txtStatus.Text = "中止"
            Case &HFE
                txtStatus.Text = "タイムアウトエラー(要切断)"
            Case &HFF
                txtStatus.Text = "システムエラー"
        End Select

        '再操作可能
        btn_label.Enabled = True
        btn_Cancel.Enabled = True
        btn_close.Enabled = True

        '再表示
        Refresh()
        Activate()
        Focus()
    End Sub

    ''' <summary>
    ''' The default selections give baud code 2 and parity code 0, and the cursor starts in the port
    ''' box.
    ''' </summary>
    Private Sub frmMainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbRscBaudrate.SelectedIndex = 1
        cmbRscParity.SelectedIndex = 0

        txtRscPort.Focus()
    End Sub

    Private Sub rdbPrnType2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbPrnType2.CheckedChanged

    End Sub

End Class
