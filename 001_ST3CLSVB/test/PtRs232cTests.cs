/*
 * Drives PtRs232c through open, status requests, raw commands, label output, cancel, stop and
 * close against the python printer that PrinterStandIn starts, asserting the return code of each
 * call. Each test that starts a printer closes the port inside its using block, so the process is
 * killed only after the port is released.
 */
using System.Text;
using System.Windows.Forms;
using Xunit;

namespace ST3CLS_VB.Tests
{
    /// <summary>
    /// PtRs232c as the form uses it, against the stand-in printer of stubs/.
    /// </summary>
    public class PtRs232cTests
    {
        private static readonly byte[] TwoLabels = Encoding.ASCII.GetBytes("\u0002\u001bA\u001bH0100\u001bV0100\u001bL0202\u001bXMTEST\u001bQ2\u001bZ\u0003");

        private static PtRs232c Open(PrinterStandIn printer, int timeout = 3000)
        {
            // Baud code 2 and parity 0 fall in the ranges listed in PtRs232cParam; open must
            // return 0.
            var param = new PtRs232cParam { ComPort = printer.Port, Baudrate = 2, Parity = 0, Timeout = timeout };
            var port = new PtRs232c();
            Assert.Equal(0, port.open(param));
            return port;
        }

        [Fact]
        public void OpenConnectsAndKeepsTheParameters()
        {
            using (var printer = new PrinterStandIn())
            {
                var param = new PtRs232cParam { ComPort = printer.Port, Baudrate = 3, Parity = 2, Timeout = 1000 };
                var port = new PtRs232c();
                Assert.Equal(0, port.open(param));
                // Struct equality compares field by field, so all four values must come back as
                // passed.
                Assert.Equal(param, port.getParam());
                port.close();
            }
        }

        [Fact]
        public void OpenRefusesABadBaudCodeAndAPortWithNothingBehindIt()
        {
            var port = new PtRs232c();
            // Baud code 5 lies outside the listed 1–4 and is expected to give -2; a path with
            // nothing behind it gives -1.
            Assert.Equal(-2, port.open(new PtRs232cParam { ComPort = "COM1", Baudrate = 5, Timeout = 500 }));
            Assert.Equal(-1, port.open(new PtRs232cParam { ComPort = "/nonexistent/COM9", Baudrate = 2, Timeout = 500 }));
        }

        [Fact]
        public void StatusRequestGetsTheStatusFrame()
        {
            using (var printer = new PrinterStandIn())
            {
                var port = Open(printer);
                var status = port.getPtStatus();
                Assert.Equal(0, status.Ret);
                // The state byte sits at index 3 of this frame, after STX and two spaces; 'A' is
                // receive-ready in Common.
                Assert.Equal(Encoding.ASCII.GetBytes("\u0002  A000000\u0003"), status.ReceiveData);
                Assert.Equal(status.ReceiveData, port.sendCommand(new byte[] { 5 }).ReceiveData);
                port.close();
            }
        }

        [Fact]
        public void OutputLabelPrintsTheJobAndReportsARefusal()
        {
            using (var printer = new PrinterStandIn())
            {
                var port = Open(printer);
                var result = port.outputLabel(TwoLabels);
                Assert.Equal(6, result.Ret);
                Assert.Equal((byte)'A', result.Status);
                Assert.Equal(0, port.getOutputStatus());

                Assert.Equal(21, port.outputLabel(Encoding.ASCII.GetBytes("NOT LABEL DATA")).Ret);
                port.close();
            }
        }

        [Fact]
        public void AStatusReplyTooShortToReadFailsThePrintButFreesThePort()
        {
            using (var printer = new PrinterStandIn("--no-status"))
            {
                var port = Open(printer);
                // --no-status leaves the reply unreadable; a second call also giving 255, then
                // close returning true, shows the port is not left busy.
                Assert.Equal(255, port.outputLabel(TwoLabels).Ret);
                Assert.Equal(255, port.outputLabel(TwoLabels).Ret);
                Assert.True(port.close());
            }
        }

        [Fact]
        public void CancelDuringPrintingEndsTheJob()
        {
            using (var printer = new PrinterStandIn())
            {
                var port = Open(printer);
                Assert.Equal(6, port.sendCommand(TwoLabels).ReceiveData[0]);
                // The job went out through sendCommand, so status is read while printing; 'G' at
                // index 3 is a busy state, -1 in Common.
                Assert.Equal((byte)'G', port.getPtStatus().ReceiveData[3]);
                Assert.Equal(0, port.sendCancel().Ret);
                Assert.Equal((byte)'A', port.getPtStatus().ReceiveData[3]);
                port.close();
            }
        }

        [Fact]
        public void AfterCloseEveryCallIsRefused()
        {
            using (var printer = new PrinterStandIn())
            {
                var port = Open(printer);
                Assert.True(port.close());
                // Once closed, every call is expected to return 252.
                Assert.Equal(252, port.getPtStatus().Ret);
                Assert.Equal(252, port.sendCommand(new byte[] { 5 }).Ret);
                Assert.Equal(252, port.sendCancel().Ret);
                Assert.Equal(252, port.outputLabel(TwoLabels).Ret);
            }
        }

        [Fact]
        public void StopEndsAnOutputLabelThatWaitsOnPaperEnd()
        {
            using (var printer = new PrinterStandIn("--paper 0"))
            using (var timer = new Timer { Interval = 1500 })
            {
                var port = Open(printer);
                int statusWhileWaiting = 0;
                // This timer raises Tick on the thread's message loop, so the handler runs only if
                // outputLabel lets messages be processed while it waits.
                timer.Tick += (sender, e) =>
                {
                    timer.Stop();
                    statusWhileWaiting = port.getOutputStatus();
                    port.stop();
                };
                timer.Start();
                // With --paper 0 the job cannot finish; stop from the handler should end
                // outputLabel with 253, and the status read before stop be -3.
                Assert.Equal(253, port.outputLabel(TwoLabels).Ret);
                Assert.Equal(-3, statusWhileWaiting);
                port.close();
            }
        }

        [Fact]
        public void NoAnswerWithinTheTimeoutGives254()
        {
            using (var printer = new PrinterStandIn())
            {
                var port = Open(printer, 500);
                // A job cut short under a 500 ms timeout; 254 is expected when no answer arrives
                // in time.
                Assert.Equal(254, port.outputLabel(Encoding.ASCII.GetBytes("\u0002\u001bA\u001bQ1")).Ret);
                port.close();
            }
        }
    }
}
