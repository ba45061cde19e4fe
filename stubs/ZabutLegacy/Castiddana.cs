// Stand-in for ZabutLegacy.Castiddana (outside library): COMMSettings, a serial line setting kept as the
// text that NetConfig.Port.Settings holds ("baud,databits,parity,stopbits", e.g. "9600,8,None,One").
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

        /// <summary>Parses ToString's text; fields left out keep 9600, 8, None, One (a lone number is the baud rate).</summary>
        public COMMSettings(string settings) : this(9600, 8, Parity.None, StopBits.One)
        {
            string[] f = (settings ?? "").Split(',');
            if (f[0].Trim() != "") BaudRate = int.Parse(f[0]);
            if (f.Length > 1) DataBits = int.Parse(f[1]);
            if (f.Length > 2) Parity = (Parity)Enum.Parse(typeof(Parity), f[2], true);
            if (f.Length > 3) StopBits = (StopBits)Enum.Parse(typeof(StopBits), f[3], true);
        }

        public int BaudRate { get; set; }
        public int DataBits { get; set; }
        public Parity Parity { get; set; }
        public StopBits StopBits { get; set; }

        public override string ToString()
        {
            return string.Format("{0},{1},{2},{3}", BaudRate, DataBits, Parity, StopBits);
        }
    }
}
