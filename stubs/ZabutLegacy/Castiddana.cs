// Stand-in for ZabutLegacy.Castiddana (outside library): COMMSettings, a serial line setting kept as the
// text that NetConfig.Port.Settings holds ("9600, 8, N, 1": baud, data bits, parity letter, stop bits).
using System;
using System.IO.Ports;

namespace ZabutLegacy.Castiddana
{
    public class COMMSettings
    {
        private static readonly string[] StopBitsText = { "0", "1", "2", "1.5" };   // by StopBits value

        public COMMSettings(int baudRate, int dataBits, Parity parity, StopBits stopBits)
        {
            BaudRate = baudRate; DataBits = dataBits; Parity = parity; StopBits = stopBits;
        }

        /// <summary>Parses ToString's text; fields left out keep 9600, 8, N, 1 (a lone number is the baud rate).</summary>
        public COMMSettings(string settings) : this(9600, 8, Parity.None, StopBits.One)
        {
            string[] f = (settings ?? "").Split(',');
            if (f[0].Trim() != "") BaudRate = int.Parse(f[0]);
            if (f.Length > 1) DataBits = int.Parse(f[1]);
            if (f.Length > 2) Parity = (Parity)"NOEMS".IndexOf(char.ToUpperInvariant(f[2].Trim()[0]));
            if (f.Length > 3) StopBits = (StopBits)Array.IndexOf(StopBitsText, f[3].Trim());
        }

        public int BaudRate { get; set; }
        public int DataBits { get; set; }
        public Parity Parity { get; set; }
        public StopBits StopBits { get; set; }

        public override string ToString()
        {
            return string.Format("{0}, {1}, {2}, {3}", BaudRate, DataBits, "NOEMS"[(int)Parity], StopBitsText[(int)StopBits]);
        }
    }
}
