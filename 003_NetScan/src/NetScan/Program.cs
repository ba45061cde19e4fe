// The start of NetScan (absent from the first commit): "NetScan.exe PD1000" opens the PD1000 window,
// anything else the C901 window.
using System;
using System.Windows.Forms;

namespace NetScan
{
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            Application.Run(args.Length > 0 && args[0].ToUpper() == "PD1000" ? (Form)new fPD1000NetScan() : new fC901NetScan());
        }
    }
}
