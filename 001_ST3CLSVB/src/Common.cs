/*
 * Maps the printer's one-byte status state to the library's result codes and appends tab-separated
 * lines to ST3CLS_VB.log beside the assembly. Both public checks settle the receive-ready letters
 * themselves and pass every other byte to chkPrinterState, which sorts busy letters, offline
 * digits and lowercase error letters.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace ST3CLS_VB
{
    /// <summary>
    /// 共通処理（ログ出力、ステータス判定）
    /// </summary>
    public static class Common
    {
        // ログファイルはライブラリと同じフォルダに置く
        private static readonly string logPath = Path.Combine(
            Path.GetDirectoryName(typeof(Common).Assembly.Location), "ST3CLS_VB.log");

        /// <summary>
        /// ログ出力（日時、クラス名、メソッド名、メッセージを１行で追記）
        /// </summary>
        public static void outputLog(string className, string methodName, string message)
        {
            // Opens, appends and closes the file on each call, creating it if missing; the time
            // carries milliseconds.
            File.AppendAllText(logPath, DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss.fff") + "\t" +
                className + "\t" + methodName + "\t" + message + Environment.NewLine);
        }

        /// <summary>
        /// デバッグログ出力（Debugビルドのみ）
        /// </summary>
        [Conditional("DEBUG")]
        public static void outputDebugLog(string className, string methodName, string message)
        {
            // Callers compiled without the DEBUG symbol drop the whole call, arguments included,
            // so this runs only in their Debug builds.
            outputLog(className, methodName, message);
        }

        /// <summary>
        /// 送信可否判定：0 送信可、-1 印刷中・ビジー、-21～-26 エラー、-99 その他
        /// </summary>
        /// <param name="status">ステータス応答の状態バイト</param>
        public static int chkPrintTransmissionCondition(byte status)
        {
            if ((status == 'A') || (status == 'B'))
            {
                return 0;   // オンライン・受信待ち
            }
            // 'C' and 'D' part the two checks: here they give -1, while
            // chkPrintCompletionCondition returns 0 for them.
            if ((status == 'C') || (status == 'D'))
            {
                return -1;  // オンライン・受信バッファニアフル
            }
            return chkPrinterState(status);
        }

        /// <summary>
        /// 印刷完了判定：0 印刷完了、-1 印刷中、-21～-26 エラー、-99 その他
        /// </summary>
        /// <param name="status">ステータス応答の状態バイト</param>
        public static int chkPrintCompletionCondition(byte status)
        {
            if ((status >= 'A') && (status <= 'D'))
            {
                return 0;   // オンライン・受信待ち
            }
            return chkPrinterState(status);
        }

        /// <summary>
        /// 受信待ち以外の状態判定
        /// </summary>
        private static int chkPrinterState(byte status)
        {
            // 印刷中、ディスペンス待ち、解析・編集中
            if (((status >= 'G') && (status <= 'J')) || ((status >= 'M') && (status <= 'P')) ||
                ((status >= 'S') && (status <= 'V')))
            {
                // Three letter runs count as busy, e.g. 'H' or 'U'; 'K', 'L', 'Q' and 'R', lying
                // between those runs, are not.
                return -1;
            }
            if ((status >= '0') && (status <= '3'))
            {
                return -21; // オフライン
            }
            switch ((char)status)
            {
                case 'b':
                    return -22; // ヘッドオープン
                case 'c':
                    return -23; // ペーパーエンド
                case 'd':
                    return -24; // リボンエンド
                case 'f':
                    return -25; // センサエラー
                case 'h':
                    return -26; // カバーオープン
                // Bytes matched nowhere above, such as 'E', 'a' or '4', end here at -99.
                default:
                    return -99;
            }
        }
    }
}
