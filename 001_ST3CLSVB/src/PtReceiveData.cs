namespace ST3CLS_VB
{
    /// <summary>
    /// 受信データ
    /// </summary>
    public struct PtReceiveData
    {
        public byte Ret;            // 戻り値
        public int ReceiveLen;      // 受信バイト数
        public byte[] ReceiveData;  // 受信データ
    }
}
