/*
 * Runs stubs/printer.py under python3 for one test, passing it a fresh port path and optional
 * flags, and on Dispose kills it and deletes that path.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace ST3CLS_VB.Tests
{
    /// <summary>
    /// The stand-in printer of stubs/printer.py, linked at Port for one test.
    /// </summary>
    public sealed class PrinterStandIn : IDisposable
    {
        private readonly Process process;
        public readonly string Port;

        public PrinterStandIn(string options = "")
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            // Walks up from the test output folder until one holding stubs/printer.py is found.
            while (!File.Exists(Path.Combine(folder, "stubs", "printer.py")))
            {
                folder = Path.GetDirectoryName(folder);
            }
            Port = Path.Combine(Path.GetTempPath(), "st3-" + Guid.NewGuid().ToString("N"));
            var start = new ProcessStartInfo("python3",
                "\"" + Path.Combine(folder, "stubs", "printer.py") + "\" \"" + Port + "\" " + options)
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
            };
            process = Process.Start(start);
            // Blocks until the script prints its first line, so no test opens the port before the
            // script reports ready.
            process.StandardOutput.ReadLine();  // "printer ready on ..."
        }

        public void Dispose()
        {
            process.Kill();
            process.WaitForExit();
            File.Delete(Port);
        }
    }
}
