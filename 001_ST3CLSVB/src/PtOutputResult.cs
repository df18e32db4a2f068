namespace ST3CLS_VB
{
    /// <summary>
    /// ラベル印刷結果
    /// </summary>
    public struct PtOutputResult
    {
        public byte Ret;            // 戻り値
        public byte Status;         // ステータス
        public byte[] StatusData;   // ステータス応答
    }
}
