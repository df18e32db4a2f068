/*
 * Drives a printer over a serial port: open configures and opens a SerialPort from a
 * PtRs232cParam, sendCommand writes bytes and waits for a reply, and outputLabel runs a whole
 * label job on top of these. A job polls the status with getPtStatus until the printer may take
 * data, sends the label, then polls again until printing ends, publishing its progress in
 * grvIntOutputStatus for getOutputStatus. Each exchange passes through sendCommand, sockSend,
 * sockReceive and subSockReceive on the calling thread, pumping Windows messages with
 * Application.DoEvents, so handlers can call stop() or getOutputStatus during a job. Only the
 * receive timeout runs elsewhere, on a timer that sets grvBlnTimeout. open must succeed before any
 * exchange, otherwise sendCommand returns 252, and close is refused while a job runs.
 */
using System;
using System.Collections;
using System.IO.Ports;
using System.Windows.Forms;

namespace ST3CLS_VB
{
    /// <summary>
    /// ＲＳ－２３２Ｃ制御クラス
    /// </summary>
    public class PtRs232c
    {
        /// <summary>
        /// Replaced as a whole by open, even when open then rejects its values; subSockReceive
        /// reads its Timeout for every receive.
        /// </summary>
        private PtRs232cParam grvPrpParam;          //RS232Cの設定
        private System.IO.Ports.SerialPort grvSrpPort; //シリアルポート
        /// <summary>
        /// 0 when idle, 1 while waiting to send, 2 while sending, 3 while printing, and -1 to -6
        /// when a status poll reports one of the error codes -21 to -26.
        /// </summary>
        int grvIntOutputStatus;                     //印刷状況
        /// <summary>
        /// Set by stop() and cleared by PtChkStopFlg, so one request cancels one pending send or
        /// receive wait; if no exchange is running it stays set and cancels the next one.
        /// </summary>
        bool grvBlnStopFlg;                         //中止フラグ
        /// <summary>
        /// Written by timReceiveTimer on a timer thread and polled by subSockReceive; it is reset
        /// only at the start of a receive that has a timeout.
        /// </summary>
        bool grvBlnTimeout;                         //受信タイムアウトフラグ

        /// <summary>
        /// True for the whole body of outputLabel; it makes a second outputLabel call return 1 and
        /// makes close() refuse, both of which can happen from handlers run by DoEvents during a
        /// job.
        /// </summary>
        bool grvBlnPrintingNow;                      //印刷中につき送受信失敗   

        /// <summary>
        /// Holds the SerialPort created by open; close disposes it.
        /// </summary>
        private System.ComponentModel.IContainer components;


        # region 初期設定:コンストラクタ

        /// <summary>
        /// 初期設定
        /// </summary>
        public PtRs232c()
        {
            // No port exists until open, so sendCommand returns 252 before that.
            this.grvSrpPort = null;
            this.grvIntOutputStatus = 0;
            this.grvBlnStopFlg = false;
            this.grvBlnTimeout = false;
            this.grvBlnPrintingNow = false;

            this.components = null;
            // ＲＳ－２３２Ｃ再デフォルト値
            this.grvPrpParam.ComPort = "";
            // Baudrate is a code, not a rate: open maps 1 to 4 onto 9600 to 57600, so 2 here means
            // 19200. Since open overwrites the whole parameter set, these defaults are seen only
            // through getParam before open.
            this.grvPrpParam.Baudrate = 2;
            this.grvPrpParam.Parity = 0;
            // Milliseconds, used both as the port's read and write timeout and as the receive
            // timer in subSockReceive.
            this.grvPrpParam.Timeout = 500;
        }

        # endregion


        # region サブルーチン

        /// <summary>
        /// 通信割り当て
        /// </summary>
        /// <param name="prpPrm">RS232Cの設定</param>
        /// <returns>戻り値</returns>
        /// <remarks></remarks>
        public int open(PtRs232cParam prpPrm)
        {
            // Returns 0 when the port is open, -1 when the old port can't be closed or any
            // exception occurs, and -2 when the baud rate or parity code is out of range.
            int Ret = 0;

            int intBaudrate = 0;  // ボーレート
            System.IO.Ports.Parity intParity = System.IO.Ports.Parity.None;  // パリティ
            // Set by the default branch of either switch below; when true the port is left
            // untouched and -2 is returned.
            bool flgChkSts = false;    // ステータスチェック完了フラグ
            bool flgPortClose = true; // ポートクローズ完了フラグ

            Common.outputDebugLog("PtRs232c", "open", "====================================開始====================================");

            try
            {
                // ====================================================================
                // 初期化
                // ====================================================================
                this.grvPrpParam = prpPrm;

                // 引数を設定
                switch (this.grvPrpParam.Baudrate - 1)
                {
                    case 0:
                        intBaudrate = 9600;
                        break;
                    case 1:
                        intBaudrate = 19200;
                        break;
                    case 2:
                        intBaudrate = 38400;
                        break;
                    case 3:
                        intBaudrate = 57600;
                        break;
                    default:
                        flgChkSts = true;
                        break;
                }

                // Parity codes are 0 None, 1 Odd and 2 Even; any other value, such as 3, also ends
                // in -2.
                switch (this.grvPrpParam.Parity)
                {
                    case 0:
                        intParity = System.IO.Ports.Parity.None;
                        break;
                    case 1:
                        intParity = System.IO.Ports.Parity.Odd;
                        break;
                    case 2:
                        intParity = System.IO.Ports.Parity.Even;
                        break;
                    default:
                        flgChkSts = true;
                        break;
                }

                // ポートが開いているかのチェック
                if (this.grvSrpPort != null)
                {
                    if (this.grvSrpPort.IsOpen == true)
                    {

                        // close() returns false while a label job is running, and then the port is
                        // kept and open returns -1 below.
                        flgPortClose = close();
                    }
                }

                if (flgPortClose == true)
                {
                    if (flgChkSts == false)
                    {
                        // 通信部品に初期情報を付与
                        this.components = new System.ComponentModel.Container();
                        this.grvSrpPort = new System.IO.Ports.SerialPort(this.components);

                        // ポート名
                        this.grvSrpPort.PortName = this.grvPrpParam.ComPort;
                        // ボーレート
                        this.grvSrpPort.BaudRate = intBaudrate;
                        // パリティ
                        this.grvSrpPort.Parity = intParity;
                        // データビット長
                        this.grvSrpPort.DataBits = 8;
                        // ストップビット長
                        this.grvSrpPort.StopBits = System.IO.Ports.StopBits.One;
                        // 送信バッファサイズ
                        this.grvSrpPort.WriteBufferSize = 20000;

                        Common.outputDebugLog("PtRs232c", "open", "COMポート:" + this.grvSrpPort.PortName);
                        Common.outputDebugLog("PtRs232c", "open", "ボーレート:" + this.grvSrpPort.BaudRate.ToString());
                        Common.outputDebugLog("PtRs232c", "open", "パリティ:" + this.grvPrpParam.Parity);
                        Common.outputDebugLog("PtRs232c", "open", "データビット:" + this.grvSrpPort.DataBits);
                        Common.outputDebugLog("PtRs232c", "open", "ストップビット(:" + (int)this.grvSrpPort.StopBits);
                        Common.outputDebugLog("PtRs232c", "open", "送信バッファサイズ:" + this.grvSrpPort.WriteBufferSize);
                        // With a Timeout of zero or less, SerialPort keeps its default timeouts
                        // and subSockReceive waits without a timer.
                        if (this.grvPrpParam.Timeout > 0)
                        {
                            // 送信のタイムアウト値[mSec]
                            this.grvSrpPort.WriteTimeout = this.grvPrpParam.Timeout;
                            // 受信のタイムアウト値[mSec]
                            this.grvSrpPort.ReadTimeout = this.grvPrpParam.Timeout;
                            Common.outputDebugLog("PtRs232c", "open", "送信タイムアウト設定：" + this.grvSrpPort.WriteTimeout.ToString());
                            Common.outputDebugLog("PtRs232c", "open", "受信タイムアウト設定：" + this.grvSrpPort.ReadTimeout.ToString());
                        }

                        // ポートオープン
                        this.grvSrpPort.Open();

                        Common.outputDebugLog("PtRs232c", "open", "オープン");
                    }
                    else
                    {
                        Ret = -2;
                        Common.outputDebugLog("PtRs232c", "open", "パラメータエラー");
                    }
                }
                else
                {
                    Ret = -1;
                    Common.outputDebugLog("PtRs232c", "open", "送受信中のため接続失敗");
                }
            }
            catch (System.InvalidOperationException ex)
            {
                // Every failure closes whatever was opened and returns -1, so a half-configured
                // port is not left open.
                Common.outputLog("PtRs232c", "open", "指定したポートは開いています\t" + ex.Message);
                close();
                Ret = -1;
            }
            catch (System.ArgumentOutOfRangeException ex)
            {
                Common.outputLog("PtRs232c", "open", "Openパラメータ異常\t" + ex.Message);
                close();
                Ret = -1;
            }
            catch (System.ArgumentException ex)
            {
                Common.outputLog("PtRs232c", "open", "ポート名不正\t" + ex.Message);
                close();
                Ret = -1;
            }
            catch (System.UnauthorizedAccessException ex)
            {
                Common.outputLog("PtRs232c", "open", "ポートアクセス拒否\t" + ex.Message);
                close();
                Ret = -1;
            }
            catch (System.Exception ex)
            {
                Common.outputLog("PtRs232c", "open", ex.Message);
                close();
                Ret = -1;
            }
            Common.outputDebugLog("PtRs232c", "open", "====================================終了====================================");
            return Ret;
        }

        /// <summary>
        /// 通信設定取得
        /// </summary>
        /// <returns>RS232Cの設定</returns>
        public PtRs232cParam getParam()
        {
            Common.outputDebugLog("PtRs232c", "getParam", "RS232Cの設定返答");
            return grvPrpParam;
        }

        /// <summary>
        /// ラベル印刷
        /// </summary>
        /// <param name="bytData">ラベルバイナリデータ</param>
        /// <returns>戻り値</returns>
        public PtOutputResult outputLabel(byte[] bytData)
        {
            // Holds the first byte of the reply to the label data; sockReceive only returns
            // success for replies starting with 6, 21 or 2, so one of these becomes the result.
            byte bytRet;
            PtOutputResult udpOutputLabelResultValue;
            // 255 stays the result if an exception ends the job; 1 means a job is already running,
            // 21 means a status check failed, 252 to 255 are passed up from a failed exchange, and
            // otherwise the label reply's first byte is returned, so a reply of 21 and a failed
            // check give the same value.
            udpOutputLabelResultValue.Ret = 255;
            udpOutputLabelResultValue.Status = 0;
            udpOutputLabelResultValue.StatusData = new byte[11];

            Common.outputDebugLog("PtRs232c", "outputLabel", "====================================開始====================================");

            try
            {
                // DoEvents inside the job can run a handler that calls outputLabel again; this
                // flag turns such a call away with 1 instead of mixing two jobs on one port.
                if (grvBlnPrintingNow == false)
                {
                    grvBlnPrintingNow = true;
                    Common.outputDebugLog("PtRs232c", "outputLabel", "印刷開始");

                    // 印刷開始
                    grvIntOutputStatus = 1; // 印刷開始
                    DoEvent();
                    Common.outputDebugLog("PtRs232c", "outputLabel", "OutputStatus：" + grvIntOutputStatus.ToString());

                    // Returns only once the printer may take data, the status is unclassified
                    // (-99), or an exchange fails; index 3 of its reply is the status byte, and a
                    // reply shorter than four bytes throws into the catch below, giving 255.
                    var receiveData = PtChkPrintTransmissionCondition();

                    if (receiveData.Ret == 0)
                    {
                        // The same byte is checked again because the poll also ends on -99; in
                        // that case the job stops here with 21 and the status reply.
                        if (Common.chkPrintTransmissionCondition(receiveData.ReceiveData[3]) == 0)
                        {
                            // 送信中
                            grvIntOutputStatus = 2;
                            DoEvent();
                            Common.outputDebugLog("PtRs232c", "outputLabel", "OutputStatus：" + grvIntOutputStatus.ToString());

                            // ラベル送信
                            var sentCommandResult = sendCommand(bytData);

                            if (sentCommandResult.Ret == 0)
                            {
                                bytRet = sentCommandResult.ReceiveData[0];

                                // Gives the printer half a second before the completion polling
                                // starts.
                                DoEventSleep(500);

                                // 印刷中
                                grvIntOutputStatus = 3;
                                DoEvent();

                                Common.outputDebugLog("PtRs232c", "outputLabel", "OutputStatus：" + grvIntOutputStatus.ToString());

                                // Polls until the printer no longer reports that it is printing,
                                // setting the status to 3 while it waits.
                                receiveData = PtChkPrintCompletionConditionLabel();

                                if (receiveData.Ret == 0)
                                {
                                    if (Common.chkPrintCompletionCondition(receiveData.ReceiveData[3]) == 0)
                                    {
                                        udpOutputLabelResultValue.Ret = bytRet;
                                        udpOutputLabelResultValue.Status = receiveData.ReceiveData[3];
                                        udpOutputLabelResultValue.StatusData = receiveData.ReceiveData;
                                    }
                                    else
                                    {
                                        udpOutputLabelResultValue.Ret = 21;
                                        udpOutputLabelResultValue.Status = receiveData.ReceiveData[3];
                                        udpOutputLabelResultValue.StatusData = receiveData.ReceiveData;
                                    }
                                    grvIntOutputStatus = 0;
                                    Common.outputDebugLog("PtRs232c", "outputLabel", "OutputStatus：" + grvIntOutputStatus.ToString());
                                }
                                else
                                {
                                    // A failed exchange code is passed up, while Status and
                                    // StatusData keep their defaults of 0 and eleven zero bytes.
                                    udpOutputLabelResultValue.Ret = receiveData.Ret;
                                }
                            }
                            else
                            {
                                udpOutputLabelResultValue.Ret = sentCommandResult.Ret;
                            }
                        }
                        else
                        {
                            // The printer is not ready, so the label is never sent.
                            udpOutputLabelResultValue.Ret = 21;
                            udpOutputLabelResultValue.Status = receiveData.ReceiveData[3];
                            udpOutputLabelResultValue.StatusData = receiveData.ReceiveData;
                        }
                    }
                    else
                    {
                        udpOutputLabelResultValue.Ret = receiveData.Ret;
                    }
                    // The job has ended, whatever its result; the catch below does the same after
                    // an exception.
                    grvIntOutputStatus = 0;
                    grvBlnPrintingNow = false;
                    Common.outputDebugLog("PtRs232c", "outputLabel", "印刷終了");
                }
                else
                {
                    // Status and StatusData keep their defaults when the call is refused.
                    udpOutputLabelResultValue.Ret = 1;
                    Common.outputDebugLog("PtRs232c", "outputLabel", "印刷中につき、受付不可");
                }
            }
            catch (System.Exception ex)
            {
                // Both flags are reset here too, so a failed job does not block later jobs or
                // close().
                Common.outputLog("PtRs232c", "outputLabel", ex.Message);
                udpOutputLabelResultValue.Ret = 255;
                grvIntOutputStatus = 0;
                grvBlnPrintingNow = false;
            }            

            Common.outputDebugLog("PtRs232c", "outputLabel", "戻り値：" + udpOutputLabelResultValue.Ret);
            // Logs the status byte as a character; it is 0 when no status reply was stored.
            Common.outputDebugLog("PtRs232c", "outputLabel", "戻り値(ステータス)：" + Microsoft.VisualBasic.Strings.Chr(udpOutputLabelResultValue.Status));
            string tmpStr = "";
            // StatusData is either the eleven default bytes or the whole status reply, logged one
            // character per byte.
            for (int i = 0; i <= udpOutputLabelResultValue.StatusData.Length - 1; i++)
            {
                tmpStr += Microsoft.VisualBasic.Strings.Chr(udpOutputLabelResultValue.StatusData[i]);
            }
            Common.outputDebugLog("PtRs232c", "outputLabel", "戻り値(データ)：" + tmpStr);
            Common.outputDebugLog("PtRs232c", "outputLabel", "====================================終了====================================");
            return udpOutputLabelResultValue;
        }


        /// <summary>
        /// 印刷状況取得
        /// </summary>
        /// <returns>印刷状況返答</returns>
        public int getOutputStatus()
        {
            // During a job this can be read from handlers run by the DoEvents calls, showing the
            // progress values set in outputLabel and the polling methods.
            Common.outputDebugLog("PtRs232c", "getOutputStatus", "印刷状況返答");
            return this.grvIntOutputStatus;
        }

        /// <summary>
        /// 中止要求
        /// </summary>
        public void stop()
        {
            Common.outputDebugLog("PtRs232c", "stop", "送信、受信処理を中止");
            // Only sockSend and subSockReceive read the flag, so a status poll that is waiting
            // between requests keeps going until its next exchange reaches one of them.
            this.grvBlnStopFlg = true;
        }

        /// <summary>
        /// プリンタ状態確認（専用電文）
        /// </summary>
        /// <returns>プリンタ状態</returns>
        /// <remarks></remarks>
        public PtReceiveData getPtStatus()
        {
            byte[] bytCommand = new byte[1];
            // A one-byte status request; the status byte is expected at index 3 of the reply.
            bytCommand[0] = 5;
            Common.outputDebugLog("PtRs232c", "getPtStatus", "コマンド:" + bytCommand[0]);

            return sendCommand(bytCommand);
        }

        /// <summary>
        /// 送信データ送信／受信
        /// </summary>
        /// <param name="bytCommand">送信BINデータ</param>
        /// <returns>受信データ</returns>
        /// <remarks></remarks>
        public PtReceiveData sendCommand(byte[] bytCommand)
        {
            // ReceiveData starts as a single zero byte with ReceiveLen 0, which is what callers
            // get on every failure, so they must check Ret before reading the data.
            PtReceiveData udpReceiveDataValue;
            udpReceiveDataValue.ReceiveLen = 0;
            udpReceiveDataValue.ReceiveData = new byte[1];
            udpReceiveDataValue.Ret = 0;

            Common.outputDebugLog("PtRs232c", "sendCommand", "====================================開始====================================");

            try
            {
                // ポートが開いているかのチェック
                if (this.grvSrpPort != null)
                {
                    if (this.grvSrpPort.IsOpen == true)
                    {
                        // 送信処理
                        Common.outputDebugLog("PtRs232c", "sendCommand", "送信");
                        // sockSend returns 0, 253 for a stop request, 254 for a write timeout or
                        // 255 for other errors; only 0 goes on to the receive.
                        udpReceiveDataValue.Ret = sockSend(bytCommand);

                        if (udpReceiveDataValue.Ret == 0)
                        {
                            // 受信処理
                            Common.outputDebugLog("PtRs232c", "sendCommand", "受信");
                            // The whole struct is replaced, so Ret, length and data all come from
                            // sockReceive.
                            udpReceiveDataValue = sockReceive();
                        }
                    }
                    else
                    {
                        Common.outputDebugLog("PtRs232c", "sendCommand", "未接続につき、受付不可");
                        // 252 means no usable port; the same code comes from both a missing and a
                        // closed port.
                        udpReceiveDataValue.Ret = 252;
                    }
                }
                else
                {
                    Common.outputDebugLog("PtRs232c", "sendCommand", "未接続につき、受付不可");
                    udpReceiveDataValue.Ret = 252;
                }
            }
            catch (System.Exception ex)
            {
                Common.outputLog("PtRs232c", "sendCommand", ex.Message);
                udpReceiveDataValue.Ret = 255;
                // Returns early, so the result logs below are skipped on an exception.
                return udpReceiveDataValue;
            }
            Common.outputDebugLog("PtRs232c", "sendCommand", "戻り値：" + udpReceiveDataValue.Ret);
            string strData = "";

            // Uses ReceiveLen, so on failure nothing is logged instead of the placeholder byte.
            for (int i = 0; i <= udpReceiveDataValue.ReceiveLen - 1; i++)
            {
                strData += Microsoft.VisualBasic.Strings.Chr(udpReceiveDataValue.ReceiveData[i]);

            }
            Common.outputDebugLog("PtRs232c", "sendCommand", "戻り値(データ)：" + strData);
            Common.outputDebugLog("PtRs232c", "sendCommand", "====================================終了====================================");
            return udpReceiveDataValue;
        }

        /// <summary>
        /// 送信取消要求
        /// </summary>
        /// <returns>プリンタ状態</returns>
        /// <remarks></remarks>
        public PtReceiveData sendCancel()
        {
            byte[] bytCommand = new byte[1];
            // A one-byte cancel request sent through the same send and receive path, so its reply
            // is read like any other.
            bytCommand[0] = 24;
            Common.outputDebugLog("PtRs232c", "sendCancel", "コマンド:" + bytCommand[0]);

            return sendCommand(bytCommand);
        }

        /// <summary>
        /// 解放処理
        /// </summary>
        /// <returns>戻り値</returns>
        /// <remarks></remarks>
        public bool close()
        {
            // true when the port was released or was never created, false when a job is running or
            // releasing fails.
            bool Ret = true;

            Common.outputDebugLog("PtRs232c", "close", "====================================開始====================================");

            try
            {
                // While outputLabel holds the port it is left open; open relies on this false
                // result to report -1.
                if (this.grvBlnPrintingNow == false)
                {
                    if (this.grvSrpPort != null)
                    {
                        Common.outputDebugLog("PtRs232c", "close", "ポートクローズ");
                        // The fields keep their references after this, so a later open or
                        // sendCommand sees the closed port rather than null.
                        this.grvSrpPort.Close();
                    }

                    if (this.grvSrpPort != null)
                    {
                        this.grvSrpPort.Dispose();
                        Common.outputDebugLog("PtRs232c", "close", "SerialPort解放");
                    }

                    // The port was added to this container in open, so disposing the container
                    // covers it as well.
                    if (this.components != null)
                    {
                        this.components.Dispose();
                        Common.outputDebugLog("PtRs232c", "close", "System.ComponentModel.IContainer解放");
                    }

                }
                else
                {
                    Common.outputDebugLog("PtRs232c", "close", "印刷中なので、クローズ不可");
                    Ret = false;
                }

            }
            catch (System.InvalidOperationException ex)
            {
                // This exception is only logged, and close still returns true.
                Common.outputLog("PtRs232c", "close", "ポートが閉じています\t" + ex.Message);
            }
            catch (System.Exception ex)
            {
                Common.outputLog("PtRs232c", "close", ex.Message);
                Ret = false;
            }

            Common.outputDebugLog("PtRs232c", "close", "====================================終了====================================");
            return Ret;
        }
        #endregion


        # region 共有サブルーチン

        /// <summary>
        /// 送信処理
        /// </summary>
        /// <param name="prmBytSendData">送信BINデータ</param>
        /// <returns>戻り値</returns>
        /// <remarks></remarks>
        private byte sockSend(byte[] prmBytSendData)
        {
            // Only 0, 253, 254 or 255 come back from this method.
            byte bytRet = 0;

            Common.outputDebugLog("PtRs232c", "sockSend", "====================================開始====================================");

            try
            {
                // Lets a pending stop() from a handler run before the flag is checked.
                DoEvent();


                // PtChkStopFlg clears the flag as it reports it, so this stop request is used up
                // here.
                if (PtChkStopFlg() == true)
                {
                    Common.outputDebugLog("PtRs232c", "sockSend", "送信前にユーザより中止受付");
                    bytRet = 253;
                }
                else
                {
                    if (bytRet == 0)
                    {
                        // 送受信バッファを初期化
                        this.grvSrpPort.DiscardInBuffer();
                        this.grvSrpPort.DiscardOutBuffer();

                        // 送信
                        Common.outputDebugLog("PtRs232c", "sockSend", "送信開始");
                        // Can block up to WriteTimeout; a timeout becomes 254 below.
                        grvSrpPort.Write(prmBytSendData, 0, prmBytSendData.Length);
                        Common.outputDebugLog("PtRs232c", "sockSend", "送信完了");
                    }
                }
            }
            catch (System.ArgumentNullException ex)
            {
                Common.outputLog("PtRs232c", "sockSend", "送信バッファがNULL参照です\t" + ex.Message);
                this.grvSrpPort.DiscardOutBuffer();
                bytRet = 255;
            }
            catch (System.InvalidOperationException ex)
            {
                // No discard here, because the port is closed and discarding would throw again.
                Common.outputLog("PtRs232c", "sockSend", "ポートが閉じています\t" + ex.Message);
                bytRet = 255;
            }
            catch (System.ArgumentOutOfRangeException ex)
            {
                // Caught before ArgumentException because it derives from it.
                Common.outputLog("PtRs232c", "sockSend", "offset、count指定ミス\t" + ex.Message);
                this.grvSrpPort.DiscardOutBuffer();
                bytRet = 255;
            }
            catch (System.ArgumentException ex)
            {
                Common.outputLog("PtRs232c", "sockSend", "バッファオーバー\t" + ex.Message);
                this.grvSrpPort.DiscardOutBuffer();
                bytRet = 255;
            }
            catch (System.TimeoutException ex)
            {
                Common.outputLog("PtRs232c", "sockSend", "送信タイムアウト発生\t" + ex.Message);
                this.grvSrpPort.DiscardOutBuffer();
                bytRet = 254;
            }
            catch (System.Exception ex)
            {
                Common.outputLog("PtRs232c", "sockSend", ex.Message);
                this.grvSrpPort.DiscardOutBuffer();
                bytRet = 255;
            }
            Common.outputDebugLog("PtRs232c", "sockSend", "====================================終了====================================");
            return bytRet;
        }


        /// <summary>
        /// 受信処理(副)
        /// </summary>
        /// <returns>受信データ</returns>
        /// <remarks></remarks>
        private PtReceiveData subSockReceive()
        {
            // Returns one chunk: 0 with at least one byte, 253 after stop, 254 on timeout, or 255
            // on other errors.
            int intBytes;
            PtReceiveData udpReceiveDataValue;
            udpReceiveDataValue.ReceiveLen = 0;
            udpReceiveDataValue.ReceiveData = new byte[1];
            udpReceiveDataValue.Ret = 0;
            System.Threading.TimerCallback timCallback = null;
            System.Threading.Timer timTimer = null;

            Common.outputDebugLog("PtRs232c", "subSockReceive", "====================================開始====================================");

            try
            {
                if (this.grvPrpParam.Timeout > 0)
                {
                    // Cleared before the timer starts so a timeout left over from an earlier
                    // receive doesn't end this one at once.
                    this.grvBlnTimeout = false;

                    timCallback = new System.Threading.TimerCallback(timReceiveTimer);
                    // A period of -1 makes the timer fire once, Timeout milliseconds from now, on
                    // a thread-pool thread.
                    timTimer = new System.Threading.Timer(timCallback, null, this.grvPrpParam.Timeout, -1);

                    Common.outputDebugLog("PtRs232c", "subSockReceive", "タイマーセット：" + this.grvPrpParam.Timeout);
                }

                while (true)
                {
                    // Each pass pumps messages and then sleeps 100 ms, so with Timeout 500 the
                    // flag is set after about five empty passes and noticed on the next empty
                    // pass.
                    DoEventSleep(100);

                    // A count of bytes already buffered, so the ReadByte calls below find data
                    // waiting.
                    intBytes = this.grvSrpPort.BytesToRead;
                    Common.outputDebugLog("PtRs232c", "subSockReceive", "受信バイト数：" + intBytes);
                    if (intBytes > 0)
                    {
                        udpReceiveDataValue.ReceiveLen = intBytes;
                        // Only the bytes counted at this moment are read, so any bytes that arrive
                        // during the loop are left for the next call.
                        udpReceiveDataValue.ReceiveData = new byte[intBytes];
                        for (int intCnt = 0; intCnt <= intBytes - 1; intCnt++)
                        {
                            udpReceiveDataValue.ReceiveData[intCnt] = Convert.ToByte(this.grvSrpPort.ReadByte());
                            Common.outputDebugLog("PtRs232c", "subSockReceive", "受信データ：" + Microsoft.VisualBasic.Strings.Chr(udpReceiveDataValue.ReceiveData[intCnt]));
                        }
                        break;
                    }
                    else
                    {
                        DoEvent();
                        // The stop request is checked before the timeout, so when both are pending
                        // the result is 253.
                        if (PtChkStopFlg() == true)
                        {
                            Common.outputDebugLog("PtRs232c", "subSockReceive", "ユーザより中止受付");
                            udpReceiveDataValue.Ret = 253;
                            break ;
                        }
                        // With no timer there is no timeout, and the loop waits until data arrives
                        // or stop() is called.
                        if (this.grvPrpParam.Timeout > 0)
                        {
                            DoEvent();
                            if (this.grvBlnTimeout == true)
                            {
                                Common.outputDebugLog("PtRs232c", "subSockReceive", "受信ﾀｲﾑｱｳﾄ発生");
                                udpReceiveDataValue.Ret = 254;
                                break ;
                            }
                        }
                    }
                }
            }
            catch (System.InvalidOperationException ex)
            {
                Common.outputLog("PtRs232c", "subSockReceive", "ポートが閉じています\t" + ex.Message);
                udpReceiveDataValue.Ret = 255;
            }
            catch (System.TimeoutException ex)
            {
                Common.outputLog("PtRs232c", "subSockReceive", "受信タイムアウト発生\t" + ex.Message);
                // Unread input is dropped so it is not taken as the next reply.
                this.grvSrpPort.DiscardInBuffer();
                udpReceiveDataValue.Ret = 254;
            }
            catch (System.Exception ex)
            {
                Common.outputLog("PtRs232c", "subSockReceive", ex.Message);
                this.grvSrpPort.DiscardInBuffer();
                udpReceiveDataValue.Ret = 255;
            }
            finally
            {
                // Runs on every exit, including the breaks and the catches, so each receive
                // releases its own timer.
                if (timTimer != null)
                {
                    Common.outputDebugLog("PtRs232c", "subSockReceive", "タイマー監視終了");
                    timTimer.Dispose();
                }
            }
            Common.outputDebugLog("PtRs232c", "subSockReceive", "====================================終了====================================");
            return udpReceiveDataValue;
        }


        /// <summary>
        /// 受信処理
        /// </summary>
        /// <returns>受信データ</returns>
        private PtReceiveData sockReceive()
        {
            // Collects the bytes of a multi-chunk reply that starts with 2, across several
            // subSockReceive calls.
            ArrayList aryDatarcv = new ArrayList();
            byte bytETBorETX ;
            PtReceiveData udpReceiveDataValue;
            udpReceiveDataValue.ReceiveLen = 0;
            udpReceiveDataValue.ReceiveData = new byte[1];
            udpReceiveDataValue.Ret = 0;

            Common.outputDebugLog("PtRs232c", "sockReceive", "====================================開始====================================");

            try
            {
                while (true)
                {
                    // Adds 100 ms before each chunk, on top of subSockReceive's own 100 ms
                    // polling.
                    DoEventSleep(100);
                    // 受信処理(副)
                    PtReceiveData udbSubSockReceiveDataValue = subSockReceive();

                    // Ret 0 from subSockReceive means at least one byte was read, so index 0
                    // exists.
                    if (udbSubSockReceiveDataValue.Ret == 0)
                    {
                        // A reply starting with 6 or 21 is returned as the whole chunk, including
                        // any bytes that follow the first.
                        if ((udbSubSockReceiveDataValue.ReceiveData[0] == 6) ||
                            (udbSubSockReceiveDataValue.ReceiveData[0] == 21))
                        {
                            udpReceiveDataValue = udbSubSockReceiveDataValue;
                            break;
                        }
                        else if (udbSubSockReceiveDataValue.ReceiveData[0] == 2)
                        {
                            bytETBorETX = 0;
                            // For example chunks 2,'A','B' and then 'C',3 collect to the five
                            // bytes 2,'A','B','C',3; bytes after the 3 in the same chunk are kept
                            // too.
                            for (int i = 0;i <= udbSubSockReceiveDataValue.ReceiveLen - 1; i++)
                            {
                                aryDatarcv.Add(udbSubSockReceiveDataValue.ReceiveData[i]);
                                if (udbSubSockReceiveDataValue.ReceiveData[i] == 3)
                                {
                                    bytETBorETX = udbSubSockReceiveDataValue.ReceiveData[i];
                                }
                            }
                            // 受信処理(副)
                            while (bytETBorETX != 3)
                            {
                                udbSubSockReceiveDataValue = subSockReceive();
                                if (udbSubSockReceiveDataValue.Ret == 0)
                                {
                                    bytETBorETX = 0;
                                    for (int i = 0; i <= udbSubSockReceiveDataValue.ReceiveLen - 1; i++)
                                    {
                                        aryDatarcv.Add(udbSubSockReceiveDataValue.ReceiveData[i]);
                                        if (udbSubSockReceiveDataValue.ReceiveData[i] == 3)
                                        {
                                            bytETBorETX = udbSubSockReceiveDataValue.ReceiveData[i];
                                        }
                                    }
                                }
                                else
                                {
                                    // The failure code is returned and the bytes collected so far
                                    // are dropped, because the 3 was never seen.
                                    udpReceiveDataValue = udbSubSockReceiveDataValue;
                                    break;
                                }
                            }
                            if (bytETBorETX == 3)
                            {
                                Common.outputDebugLog("PtRs232c", "sockReceive", "受信データ完了");
                                if (udbSubSockReceiveDataValue.Ret == 0)
                                {
                                    // Ret stays 0 from the start, so a complete reply returns with
                                    // code 0 and the collected bytes.
                                    udpReceiveDataValue.ReceiveLen = aryDatarcv.Count;
                                    udpReceiveDataValue.ReceiveData = new byte[udpReceiveDataValue.ReceiveLen];
                                    for (int intCnt = 0; intCnt <= udpReceiveDataValue.ReceiveLen - 1; intCnt++)
                                    {
                                        udpReceiveDataValue.ReceiveData[intCnt] = Convert.ToByte(aryDatarcv[intCnt]);
                                    }
                                }
                            }
                            // The loop ends after a reply starting with 2 whether it completed or
                            // failed.
                            break;
                        }
                        else
                        {
                            // Any other first byte is dropped and reading goes on, so a stream of
                            // such bytes holds this loop until a 6, 21 or 2 chunk, a stop request
                            // or a timeout.
                            Common.outputDebugLog("PtRs232c", "sockReceive", "規定外応答:" + udbSubSockReceiveDataValue.ReceiveData[0]);
                        }
                    }
                    else
                    {
                        udpReceiveDataValue = udbSubSockReceiveDataValue;
                        break;
                    }
                }
            }
            catch (System.Exception ex)
            {
                Common.outputLog("PtRs232c", "sockReceive", ex.Message);
                // An exception keeps the data collected so far out of the result and returns 255.
                udpReceiveDataValue.Ret = 255;
            }
            finally
            {
                // The list is emptied on every exit, success or failure.
                aryDatarcv.Clear();
            }
            Common.outputDebugLog("PtRs232c", "sockReceive", "====================================終了====================================");
            return udpReceiveDataValue;
        }


        /// <summary>
        /// プリンタ状態確認（送信可否判定用）
        /// ※　ステータス応答が”印刷中”以外の場合にst_RuleCheckに格納し返却する
        /// </summary>
        /// <returns>戻り値</returns>
        /// <remarks></remarks>
        private PtReceiveData PtChkPrintTransmissionCondition()
        {
            // Polls the status with getPtStatus and repeats while
            // Common.chkPrintTransmissionCondition gives a nonzero code other than -99. While busy
            // (-1) it waits 500 ms per retry. The error codes -21 to -26 are shown as -1 to -6,
            // and polling also continues on these, so the method only returns
            // on 0, -99 or a failed exchange. stop() ends it only through the 253 raised inside
            // sendCommand.
            int intChkSts = -99;
            // Holds the last exchange, which is returned as is, including a failed one whose Ret
            // is nonzero.
            PtReceiveData udpChkPtStatusResult;

            Common.outputDebugLog("PtRs232c", "PtChkPrintTransmissionCondition", "====================================開始====================================");

            while (true)
            {
                Common.outputDebugLog("PtRs232c", "PtChkPrintTransmissionCondition", "プリンタ状態確認開始");
                udpChkPtStatusResult = getPtStatus();
                Common.outputDebugLog("PtRs232c", "PtChkPrintTransmissionCondition", "プリンタ状態確認完了：" + udpChkPtStatusResult.Ret);

                if (udpChkPtStatusResult.Ret == 0)
                {
                    intChkSts = Common.chkPrintTransmissionCondition(udpChkPtStatusResult.ReceiveData[3]);
                    Common.outputDebugLog("PtRs232c", "PtChkPrintTransmissionCondition", "ステータス解析：" + intChkSts);

                    switch (intChkSts)
                    {
                        case 0:  // ステータス(正常)
                            break;

                        case -1: // ステータス(印刷中)
                            grvIntOutputStatus = 1;
                            DoEventSleep(500);
                            break;

                        // Unlike the busy case, these error codes poll again without the 500 ms
                        // pause, so each retry is spaced only by the waits inside the exchange.
                        case -21:
                            grvIntOutputStatus = -1;
                            DoEvent();

                            break;

                        case -22:
                            grvIntOutputStatus = -2;
                            DoEvent();

                            break;

                        case -23:
                            grvIntOutputStatus = -3;
                            DoEvent();

                            break;

                        case -24:
                            grvIntOutputStatus = -4;
                            DoEvent();

                            break;

                        case -25:
                            grvIntOutputStatus = -5;
                            DoEvent();

                            break;

                        case -26:
                            grvIntOutputStatus = -6;
                            DoEvent();

                            break;

                        // The loop ends here and outputLabel, checking the same byte, gets -99
                        // rather than 0 and stops the job with 21.
                        case -99:
                            // 印刷状況は前回のまま
                            break;

                    }
                    Common.outputDebugLog("PtRs232c", "PtChkPrintTransmissionCondition", "OutputStatus：" + grvIntOutputStatus.ToString());
                }
                else
                {
                    break;
                }
                if ((intChkSts == 0) || (intChkSts == -99))
                {
                    break;
                }
            }

            Common.outputDebugLog("PtRs232c", "PtChkPrintTransmissionCondition", "====================================終了====================================");
            return udpChkPtStatusResult;
        }


        /// <summary>
        /// プリンタ状態確認（印刷可否判定用）
        /// ※　ステータス応答が”印刷中”の場合にst_RuleCheckに格納し返却する
        /// </summary>
        /// <returns>戻り値</returns>
        /// <remarks></remarks>
        private PtReceiveData PtChkPrintCompletionConditionLabel()
        {
            // Polls the status like PtChkPrintTransmissionCondition but judges it with
            // Common.chkPrintCompletionCondition: -1 sets the status to 3 and waits 500 ms, -21 to
            // -26 become -1 to -6 and poll again at once, and any other nonzero code except -99
            // also repeats. Only 0, -99 or a failed exchange end it, and the last exchange is
            // returned for outputLabel to check again.
            int intChkSts = -99;
            PtReceiveData udpChkPtStatusResult;

            Common.outputDebugLog("PtRs232c", "PtChkPrintCompletionConditionLabel", "====================================開始====================================");

            while (true)
            {
                Common.outputDebugLog("PtRs232c", "PtChkPrintCompletionConditionLabel", "プリンタ状態確認開始");
                udpChkPtStatusResult = getPtStatus();
                Common.outputDebugLog("PtRs232c", "PtChkPrintCompletionConditionLabel", "プリンタ状態確認完了：" + udpChkPtStatusResult.Ret);


                if (udpChkPtStatusResult.Ret == 0)
                {
                    intChkSts = Common.chkPrintCompletionCondition(udpChkPtStatusResult.ReceiveData[3]);
                    Common.outputDebugLog("PtRs232c", "PtChkPrintCompletionConditionLabel", "ステータス解析：" + intChkSts);

                    switch (intChkSts)
                    {
                        case 0: // ステータス(正常、印刷中以外)
                            break;

                        case -1: // ステータス(印刷中)
                            grvIntOutputStatus = 3;
                            DoEventSleep(500);
                            break;

                        case -21:
                            grvIntOutputStatus = -1;
                            DoEvent();

                            break;

                        case -22:
                            grvIntOutputStatus = -2;
                            DoEvent();

                            break;

                        case -23:
                            grvIntOutputStatus = -3;
                            DoEvent();

                            break;

                        case -24:
                            grvIntOutputStatus = -4;
                            DoEvent();

                            break;

                        case -25:
                            grvIntOutputStatus = -5;
                            DoEvent();

                            break;

                        case -26:
                            grvIntOutputStatus = -6;
                            DoEvent();

                            break;

                        case -99:
                            // 印刷状況は前回のまま
                            break;

                    }
                    Common.outputDebugLog("PtRs232c", "PtChkPrintCompletionConditionLabel", "OutputStatus：" + grvIntOutputStatus.ToString());
                }
                else
                {
                    break;
                }
                if ((intChkSts == 0) || (intChkSts == -99))
                {
                    break;
                }
            }
            Common.outputDebugLog("PtRs232c", "PtChkPrintCompletionConditionLabel", "====================================終了====================================");
            return udpChkPtStatusResult;
        }


        /// <summary>
        /// 中止フラグ判定
        /// </summary>
        /// <returns>戻り値</returns>
        /// <remarks></remarks>
        private bool PtChkStopFlg()
        {
            // Test and clear in one step: each stop() request makes exactly one caller see true.
            bool Ret = false;

            if (this.grvBlnStopFlg == true)
            {
                this.grvBlnStopFlg = false;
                Ret = true;   //中止フラグを立て、呼出し元に戻りを返す
            }
            return Ret;
        }

        /// <summary>
        /// 受信処理(副)用タイマーコールバック関数
        /// </summary>
        /// <param name="stateInfo">タイマー状態オブジェクト</param>
        /// <remarks></remarks>
        private void timReceiveTimer(object stateInfo)
        {
            // Runs on a timer thread and only sets the flag; subSockReceive notices it on its next
            // pass without data.
            this.grvBlnTimeout = true;
        }


        /// <summary>
        /// Processes pending Windows messages on the calling thread, which keeps the window
        /// responsive and lets handlers such as stop() or getOutputStatus run while a job blocks
        /// that thread.
        /// </summary>
        private void DoEvent()
        {
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// Messages arriving during the sleep wait until the next pump, so a stop request can take
        /// up to intMs longer to be seen.
        /// </summary>
        private void DoEventSleep(int intMs)
        {
            DoEvent();
            System.Threading.Thread.Sleep(intMs);
        }
        #endregion

    }
}
