using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace Smart1Modbus.Tests
{
    /// <summary>Starts stubs/Smart1Modbus/smart1_modbus_slave.py on its own pty link for the test class, bounded to 10 minutes.</summary>
    public sealed class StandIn : IDisposable
    {
        private readonly Process _process;

        [DllImport("__Internal")]
        private static extern void mono_dllmap_insert(IntPtr assembly, string dll, string func, string tdll, string tfunc);

        public StandIn()
        {
            // Mono's SerialPort sets DTR/RTS on open and fails on a pseudo-terminal, where this kernel answers
            // ENOTTY; the stand-in pty has no modem lines, so the call is answered by isatty(fd) instead.
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", "set_signal", "libMonoPosixHelper.so", "isatty");
            Link = "/tmp/ttyCALRAVEL_t" + Process.GetCurrentProcess().Id + "_" + Guid.NewGuid().ToString("N").Substring(0, 6);
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "CALRAVEL.sln"))) root = Path.GetDirectoryName(root.TrimEnd('/'));
            _process = Process.Start(new ProcessStartInfo("python3",
                "\"" + Path.Combine(root, "stubs", "Smart1Modbus", "smart1_modbus_slave.py") + "\" --die-with-parent --stdin --timeout 600 --link " + Link)
            { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true });
            _process.StandardOutput.ReadLine();   // the ready line
            for (int i = 0; i < 100 && !File.Exists(Link); i++) Thread.Sleep(50);
        }

        public string Link { get; private set; }

        /// <summary>A measured value (input register) of one device changes, as its surroundings do.</summary>
        public void Measure(int address, int register, int value)
        {
            _process.StandardInput.WriteLine(address + " " + register + " " + value);
            _process.StandardInput.Flush();
        }

        public void Dispose()
        {
            if (!_process.HasExited) { _process.Kill(); _process.WaitForExit(5000); }
            File.Delete(Link + ".mono-config");
        }
    }
}
