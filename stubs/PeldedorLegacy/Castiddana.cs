// Stand-in for PeldedorLegacy.Castiddana (outside library, not served by any registry): the same
// serial-line settings and port list as ZabutLegacy.Castiddana, under this library's name.
using System.Collections;
using System.Collections.Generic;
using System.IO.Ports;

namespace PeldedorLegacy.Castiddana
{
    public class COMMSettings : ZabutLegacy.Castiddana.COMMSettings
    {
        public COMMSettings(int baudRate, int dataBits, Parity parity, StopBits stopBits) : base(baudRate, dataBits, parity, stopBits) { }
        public COMMSettings(string settings) : base(settings) { }
    }

    public class CommSerial
    {
        public CommSerial(string portName) { PortName = portName; }
        public string PortName { get; private set; }
        public string PortNameAndDescription { get { return PortName; } }
    }

    public class CommSerials : IEnumerable<CommSerial>
    {
        private readonly List<CommSerial> _ports = new List<CommSerial>();
        public CommSerials() { Load(); }
        public void Load()
        {
            _ports.Clear();
            foreach (var p in new ZabutLegacy.Castiddana.CommSerials()) _ports.Add(new CommSerial(p.PortName));
        }
        public IEnumerator<CommSerial> GetEnumerator() { return _ports.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
