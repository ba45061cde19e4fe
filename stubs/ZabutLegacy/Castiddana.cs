// Stand-in for ZabutLegacy.Castiddana (outside library, not served by any registry): serial line
// settings, written as "9600, 8, N, 1" into NetConfig.Port.Settings and read back from that text.
using System;
using System.IO.Ports;

namespace ZabutLegacy.Castiddana
{
    public class COMMSettings
    {
        public COMMSettings(int baudRate, int dataBits, Parity parity, StopBits stopBits)
        {
            BaudRate = baudRate; DataBits = dataBits; Parity = parity; StopBits = stopBits;
        }

        /// <summary>Parses ToString's text; fields left out keep 9600, 8, N, 1 (a lone number is the baud rate).
        /// Parity and stop bits may also be written by name (None, Even, One, Two...).</summary>
        public COMMSettings(string settings) : this(9600, 8, Parity.None, StopBits.One)
        {
            string[] f = (settings ?? "").Split(',');
            if (f[0].Trim() != "") BaudRate = int.Parse(f[0]);
            if (f.Length > 1) DataBits = int.Parse(f[1]);
            if (f.Length > 2)
            {
                string p = f[2].Trim().ToUpperInvariant();
                Parity = p.StartsWith("E") ? Parity.Even : p.StartsWith("O") ? Parity.Odd : p.StartsWith("M") ? Parity.Mark : p.StartsWith("S") ? Parity.Space : Parity.None;
            }
            if (f.Length > 3)
            {
                string s = f[3].Trim().ToUpperInvariant();
                StopBits = s == "2" || s == "TWO" ? StopBits.Two : s == "1.5" || s == "ONEPOINTFIVE" ? StopBits.OnePointFive : s == "0" || s == "NONE" ? StopBits.None : StopBits.One;
            }
        }

        public int BaudRate { get; set; }
        public int DataBits { get; set; }
        public Parity Parity { get; set; }
        public StopBits StopBits { get; set; }

        public override string ToString()
        {
            string stop = StopBits == StopBits.Two ? "2" : StopBits == StopBits.OnePointFive ? "1.5" : "1";
            return BaudRate + ", " + DataBits + ", " + Parity.ToString().Substring(0, 1) + ", " + stop;
        }
    }
}
