// Stand-in for ZabutLegacy.Castiddana (outside library, not served by any registry): serial line
// settings, written as "9600, 8, N, 1" into NetConfig.Port.Settings.
using System.IO.Ports;

namespace ZabutLegacy.Castiddana
{
    public class COMMSettings
    {
        public COMMSettings(int baudRate, int dataBits, Parity parity, StopBits stopBits)
        {
            BaudRate = baudRate; DataBits = dataBits; Parity = parity; StopBits = stopBits;
        }
        /// <summary>Parses the ToString form ("9600, 8, N, 1"); an empty text gives 9600, 8, N, 1.</summary>
        public COMMSettings(string settings) : this(9600, 8, Parity.None, StopBits.One)
        {
            var p = (settings ?? "").Split(',');
            int n;
            if (p.Length > 0 && int.TryParse(p[0].Trim(), out n)) BaudRate = n;
            if (p.Length > 1 && int.TryParse(p[1].Trim(), out n)) DataBits = n;
            if (p.Length > 2 && p[2].Trim().Length > 0)
                foreach (Parity v in System.Enum.GetValues(typeof(Parity)))
                    if (v.ToString().Substring(0, 1) == p[2].Trim().Substring(0, 1).ToUpperInvariant()) Parity = v;
            if (p.Length > 3) StopBits = p[3].Trim() == "2" ? StopBits.Two : p[3].Trim() == "1.5" ? StopBits.OnePointFive : StopBits.One;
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
