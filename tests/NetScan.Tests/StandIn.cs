using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace NetScan.Tests
{
    /// <summary>Starts stubs/Smart1Modbus/smart1_modbus_slave.py with C901 devices at 2 and 4 and PD1000 devices at 11
    /// and 12 on its own pty link, bounded to 10 minutes; the windows keep their .ini settings in a new folder.</summary>
    public sealed class StandIn : IDisposable
    {
        private readonly Process _process;
        private readonly string _oldDirectory = Environment.CurrentDirectory;

        [DllImport("__Internal")]
        private static extern void mono_dllmap_insert(IntPtr assembly, string dll, string func, string tdll, string tfunc);

        public StandIn()
        {
            // Mono's SerialPort sets DTR/RTS on open and fails on a pseudo-terminal (ENOTTY); the stand-in pty has
            // no modem lines, so that call is answered by isatty(fd) instead.
            mono_dllmap_insert(IntPtr.Zero, "MonoPosixHelper", "set_signal", "libMonoPosixHelper.so", "isatty");
            string name = "NetScan_t" + Process.GetCurrentProcess().Id + "_" + Guid.NewGuid().ToString("N").Substring(0, 6);
            Link = "/tmp/tty" + name;
            Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name)).FullName;
            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "CALRAVEL.sln"))) root = Path.GetDirectoryName(root.TrimEnd('/'));
            _process = Process.Start(new ProcessStartInfo("python3", "\"" + Path.Combine(root, "stubs", "Smart1Modbus", "smart1_modbus_slave.py") +
                "\" --die-with-parent --timeout 600 --link " + Link + " --device 2:C901 --device 4:C901 --device 11:PD1000 --device 12:PD1000")
            { UseShellExecute = false, RedirectStandardOutput = true });
            _process.StandardOutput.ReadLine();   // the ready line
            for (int i = 0; i < 100 && !File.Exists(Link); i++) Thread.Sleep(50);
        }

        public string Link { get; private set; }

        public void Dispose()
        {
            if (!_process.HasExited) { _process.Kill(); _process.WaitForExit(5000); }
            string settings = Environment.CurrentDirectory;
            Environment.CurrentDirectory = _oldDirectory;
            Directory.Delete(settings, true);
        }
    }
}
