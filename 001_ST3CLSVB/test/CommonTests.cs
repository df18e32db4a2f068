/*
 * Runs both status checks in Common over one table of state bytes, each row giving the expected
 * transmission and completion codes. 'C' is the row where the two differ, and 'a', a lowercase
 * letter outside the error switch, shows the fall-through to -99.
 */
using Xunit;

namespace ST3CLS_VB.Tests
{
    public class CommonTests
    {
        // 状態バイトごとの期待値：送信可否判定、印刷完了判定
        [Theory]
        [InlineData('A', 0, 0)]     // 受信待ち
        [InlineData('C', -1, 0)]    // 受信待ち・バッファニアフル
        [InlineData('G', -1, -1)]   // 印刷中
        [InlineData('M', -1, -1)]   // ディスペンス待ち
        [InlineData('S', -1, -1)]   // 解析・編集中
        [InlineData('0', -21, -21)] // オフライン
        [InlineData('b', -22, -22)] // ヘッドオープン
        [InlineData('c', -23, -23)] // ペーパーエンド
        [InlineData('d', -24, -24)] // リボンエンド
        [InlineData('f', -25, -25)] // センサエラー
        [InlineData('h', -26, -26)] // カバーオープン
        [InlineData('a', -99, -99)] // 受信バッファフル（その他）
        public void StatusByteGivesTheProgramsCode(char status, int transmission, int completion)
        {
            Assert.Equal(transmission, Common.chkPrintTransmissionCondition((byte)status));
            Assert.Equal(completion, Common.chkPrintCompletionCondition((byte)status));
        }
    }
}
