Imports RS_ST3_VB.RS_ST3_VB

''' <summary>
''' frmMainForm as the program shows it, clicked through its buttons against the stand-in printer
''' on COM1. The tests of this class run one at a time.
''' </summary>
Public Class frmMainFormTests

    ''' <summary>
    ''' Searches the whole control tree and takes the first match, so a wrong name throws
    ''' IndexOutOfRangeException and a control of another type fails the cast.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' PerformClick runs the button's Click handler synchronously on this thread, so the status
    ''' label read afterward holds whatever that handler left there.
    ''' </summary>
    Private Shared Function Click(ByVal form As Form, ByVal button As String) As String
        Find(Of Button)(form, button).PerformClick()
        Return Find(Of Label)(form, "txtStatus").Text
    End Function

    ''' <summary>
    ''' Shared setup for tests that need an open port; it fails the test at once unless connecting
    ''' with the form's starting port text reports success.
    ''' </summary>
    Private Shared Function ShowConnected() As frmMainForm
        Dim form As New frmMainForm()
        form.Show()
        Assert.Equal("接続成功", Click(form, "btn_open"))
        Return form
    End Function

    <Fact>
    Public Sub ConnectOpensThePortOfTheNumberGiven()
        Using printer As New PrinterStandIn()
            Dim form As New frmMainForm()
            form.Show()
            ' PrinterStandIn links only COM1 in the current directory, so port 9 must fail and
            ' port 1 must connect on the same form.
            Find(Of TextBox)(form, "txtRscPort").Text = "9"
            Assert.Equal("接続失敗", Click(form, "btn_open"))
            Find(Of TextBox)(form, "txtRscPort").Text = "1"
            Assert.Equal("接続成功", Click(form, "btn_open"))
            form.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub IssueOfTheFixedLabelSendsTheBitmap()
        Using printer As New PrinterStandIn()
            Dim form As frmMainForm = ShowConnected()
            Assert.Equal("ラベル印刷完了(ACK)", Click(form, "btn_label"))

            ' The expected frame is rebuilt as ESC "GM", the bitmap length padded to five digits,
            ' a comma, the bitmap bytes, then ESC "Q1"; a 1234-byte sato.bmp gives ESC "GM01234,".
            ' Both sides are decoded with Shift_JIS so the bytes compare alike.
            Dim bitmap As Byte() = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sato.bmp"))
            Dim label As String = System.Text.Encoding.GetEncoding("Shift_JIS").GetString(File.ReadAllBytes(printer.Saved))
            Dim graphic As String = ChrW(27) & "GM" & Format(bitmap.Length, "00000") & ","
            Assert.Contains(graphic & System.Text.Encoding.GetEncoding("Shift_JIS").GetString(bitmap) & ChrW(27) & "Q1", label)
            form.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub IssueOfTheLabelFileSendsItAsItIs()
        Using printer As New PrinterStandIn()
            Dim form As frmMainForm = ShowConnected()
            Find(Of RadioButton)(form, "rdbPrnType2").Checked = True
            Assert.Equal("ラベル印刷完了(ACK)", Click(form, "btn_label"))
            Assert.Equal(File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Label.txt")), File.ReadAllBytes(printer.Saved))
            form.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheIssueUnderWay()
        Using printer As New PrinterStandIn("--paper 0"), timer As New Timer()
            Dim form As frmMainForm = ShowConnected()
            Dim shown As String = ""
            timer.Interval = 1500
            ' After 1.5 s the handler stops the timer so it fires once, records the status shown
            ' mid-issue, then presses stop.
            AddHandler timer.Tick, Sub()
                                       timer.Stop()
                                       shown = Find(Of Label)(form, "txtStatus").Text
                                       Find(Of Button)(form, "btn_stop").PerformClick()
                                   End Sub
            timer.Start()
            Assert.Equal("ラベル印刷中止", Click(form, "btn_label"))
            Assert.Equal("ペーパーエンド", shown)
            form.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub CancelIsSent()
        Using printer As New PrinterStandIn()
            Dim form As frmMainForm = ShowConnected()
            Assert.Equal("キャンセル完了", Click(form, "btn_Cancel"))
            form.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectClosesThePort()
        Using printer As New PrinterStandIn()
            Dim form As frmMainForm = ShowConnected()
            Assert.Equal("切断成功", Click(form, "btn_close"))
            ' After disconnecting, btn_open must be enabled again so the port can be reopened.
            Assert.True(Find(Of Button)(form, "btn_open").Enabled)
            form.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheForm()
        Dim form As New frmMainForm()
        form.Show()
        Find(Of Button)(form, "btn_End").PerformClick()
        Assert.False(form.Visible)
    End Sub
End Class
