using System.Diagnostics;

namespace DocumentExport
{
    /// <summary>
    /// Sets a printer queue's duplex mode through CUPS (the queue's sides option). The method is a
    /// System.Drawing.Printing.Duplex number: 1 one-sided, 2 long edge, 3 short edge.
    /// </summary>
    class DuplexHelper
    {
        public bool setPrinterDuplexMethodToObjectByNameV2(string printerName, int duplexMethod, out string message)
        {
            string[] sides = { null, "one-sided", "two-sided-long-edge", "two-sided-short-edge" };
            if (duplexMethod < 1 || duplexMethod > 3)
            {
                message = "Unknown duplex method " + duplexMethod;
                return false;
            }
            var start = new ProcessStartInfo("lpoptions", "-p \"" + printerName + "\" -o sides=" + sides[duplexMethod])
            {
                UseShellExecute = false,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            using (Process lpoptions = Process.Start(start))
            {
                lpoptions.StandardOutput.ReadToEnd();
                message = lpoptions.StandardError.ReadToEnd();
                lpoptions.WaitForExit();
                return lpoptions.ExitCode == 0;
            }
        }

        public bool setDoubleSide(string printerName, int duplexMethod, out string message)
        {
            return setPrinterDuplexMethodToObjectByNameV2(printerName, duplexMethod, out message);
        }
    }
}
