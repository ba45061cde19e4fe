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
