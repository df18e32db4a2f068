namespace ST3CLS_VB
{
    /// <summary>
    /// ＲＳ－２３２Ｃの設定
    /// </summary>
    public struct PtRs232cParam
    {
        public string ComPort;  // ポート名
        public int Baudrate;    // ボーレート(1:9600 2:19200 3:38400 4:57600)
        public int Parity;      // パリティ(0:無し 1:奇数 2:偶数)
        public int Timeout;     // 受信タイムアウト[mSec]
    }
}
