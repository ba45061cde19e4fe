// Stand-in for PeldedorLegacy.Castiddana (outside library, not served by any registry): the same
// serial-line settings as ZabutLegacy.Castiddana, reachable under this name too, and this machine's
// serial ports.
using System.Collections;
using System.Collections.Generic;
using System.IO.Ports;

namespace PeldedorLegacy.Castiddana
{
    public class COMMSettings : ZabutLegacy.Castiddana.COMMSettings
    {
        public COMMSettings(int baudRate, int dataBits, Parity parity, StopBits stopBits) : base(baudRate, dataBits, parity, stopBits) { }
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
