// Stand-in for PeldedorLegacy.Castiddana (outside library, not served by any registry): serial-line
// settings written as "9600, 8, N, 1" into NetConfig.Port.Settings, and this machine's serial ports.
using System.Collections;
using System.Collections.Generic;
using System.IO.Ports;

namespace PeldedorLegacy.Castiddana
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

    public class CommSerial
    {
        public CommSerial(string portName) { PortName = portName; }
        public string PortName { get; private set; }
        /// <summary>The port name; no description is available here.</summary>
        public string PortNameAndDescription { get { return PortName; } }
    }

    /// <summary>The serial ports of this machine, filled by Load (the constructor loads them once).</summary>
    public class CommSerials : IEnumerable<CommSerial>
    {
        private readonly List<CommSerial> _ports = new List<CommSerial>();
        public CommSerials() { Load(); }
        public void Load()
        {
            _ports.Clear();
            foreach (var n in SerialPort.GetPortNames()) _ports.Add(new CommSerial(n));
        }
        public IEnumerator<CommSerial> GetEnumerator() { return _ports.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
