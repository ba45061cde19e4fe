// Stand-in for ZabutLegacy.Castiddana (outside library, not served by any registry): the list of
// this machine's serial ports, and the baud-rate and data-bit names some callers pass to COMMSettings.
using System.Collections;
using System.Collections.Generic;
using System.IO.Ports;

namespace ZabutLegacy.Castiddana
{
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

    public enum BAUD_RATE { CBR_1200 = 1200, CBR_2400 = 2400, CBR_4800 = 4800, CBR_9600 = 9600, CBR_19200 = 19200, CBR_38400 = 38400, CBR_57600 = 57600, CBR_115200 = 115200 }
    public enum DATA_BIT { DB_7BITS = 7, DB_8BITS = 8 }
}

namespace ZabutLegacy.Aprovizionare
{
    public enum BaudRate { Baud2400 = 2400, Baud4800 = 4800, Baud9600 = 9600, Baud19200 = 19200 }
    public enum DataBits { Seven = 7, Eight = 8 }
}
