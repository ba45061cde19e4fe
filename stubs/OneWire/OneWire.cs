// Stand-in for the 1-Wire library the C308 driver calls (CALRAVEL.OneWire.*). The adapter and the
// buttons are devices, so they are simulated here in memory: each serial port ("COMn") holds one
// simulated 1-Wire bus whose buttons keep their clock, mission settings, alarms and temperature log
// for as long as the process runs.
//
// Which buttons sit on a port: the environment variable ONEWIRE_BUTTONS_<PORT> (for example
// ONEWIRE_BUTTONS_COM3), a comma-separated list of ROM ids written as the driver prints them
// (16 hex digits, family code last: ...21 is a DS1921 "B21", ...41 a DS1922 "B22"); a trailing
// "!" sets that button's battery flag. Unset, a port holds one DS1922, DEFAULT_BUTTONS.
// ONEWIRE_TIMESCALE (default 1) makes the buttons' clocks run that many times faster than real time.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using CALRAVEL.OneWire.Adapter;
using CALRAVEL.OneWire.Container;
using CALRAVEL.OneWire.Utils;

namespace CALRAVEL.OneWire
{
    public static class AccessProvider
    {
        public const string DEFAULT_BUTTONS = "00000000C3082241";

        private static readonly Dictionary<string, SimulatedBus> _buses = new Dictionary<string, SimulatedBus>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Opens the named adapter on the port; only the DS9097U serial adapter exists.</summary>
        public static PortAdapter GetAdapter(string adapterName, string portName)
        {
            if (!string.Equals(adapterName, "DS9097U", StringComparison.OrdinalIgnoreCase))
                throw new ArgumentException("Unknown 1-Wire adapter " + adapterName);
            if (string.IsNullOrEmpty(portName) || !portName.StartsWith("COM", StringComparison.OrdinalIgnoreCase))
                throw new ArgumentException("Not a serial port: " + portName);
            SimulatedBus bus;
            lock (_buses)
            {
                if (!_buses.TryGetValue(portName, out bus))
                {
                    bus = new SimulatedBus(Environment.GetEnvironmentVariable("ONEWIRE_BUTTONS_" + portName.ToUpperInvariant()) ?? DEFAULT_BUTTONS);
                    _buses.Add(portName, bus);
                }
            }
            return new PortAdapter(portName, bus);
        }
    }

    /// <summary>The buttons on one port, and the lock that gives one adapter exclusive use of it.</summary>
    internal class SimulatedBus
    {
        internal readonly List<OneWireContainer> Devices = new List<OneWireContainer>();
        internal readonly object ExclusiveLock = new object();

        internal SimulatedBus(string buttons)
        {
            foreach (string item in buttons.Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                bool battery = item.EndsWith("!");
                byte[] rom = Address.ToByteArray(battery ? item.Substring(0, item.Length - 1) : item);
                OneWireContainer c;
                switch (rom[0])
                {
                    case 0x21: c = new OneWireContainer21(rom); break;
                    case 0x41: c = new OneWireContainer41(rom, battery); break;
                    default: throw new ArgumentException("No simulated 1-Wire family " + rom[0].ToString("X2"));
                }
                Devices.Add(c);
            }
        }
    }
}

namespace CALRAVEL.OneWire.Adapter
{
    public enum OWSpeed
    {
        SPEED_REGULAR = 0
    }

    /// <summary>The serial adapter on one port: search and device access on its simulated bus.</summary>
    public class PortAdapter : IDisposable
    {
        private readonly string _portName;
        private readonly SimulatedBus _bus;
        private bool _portOpen = true;
        private int _exclusiveDepth;
        private int _searchIndex = -1;

        internal PortAdapter(string portName, SimulatedBus bus)
        {
            _portName = portName;
            _bus = bus;
        }

        public OWSpeed Speed { get; set; }

        private void CheckOpen()
        {
            if (!_portOpen) throw new InvalidOperationException("Port " + _portName + " is not open");
        }

        /// <summary>Takes the bus for this adapter; without blocking it fails at once when another holds it.</summary>
        public bool BeginExclusive(bool blocking)
        {
            CheckOpen();
            if (blocking) Monitor.Enter(_bus.ExclusiveLock);
            else if (!Monitor.TryEnter(_bus.ExclusiveLock)) return false;
            _exclusiveDepth++;
            return true;
        }

        public void EndExclusive()
        {
            if (_exclusiveDepth == 0) return;
            _exclusiveDepth--;
            Monitor.Exit(_bus.ExclusiveLock);
        }

        /// <summary>The search finds every device, of every family.</summary>
        public void SetSearchAllDevices() { CheckOpen(); }

        public void TargetAllFamilies() { CheckOpen(); }

        /// <summary>Copies the ROM id of the first device into address at offset; False on an empty bus.</summary>
        public bool GetFirstDevice(byte[] address, int offset)
        {
            CheckOpen();
            _searchIndex = -1;
            return GetNextDevice(address, offset);
        }

        public bool GetNextDevice(byte[] address, int offset)
        {
            CheckOpen();
            if (_searchIndex + 1 >= _bus.Devices.Count) return false;
            _searchIndex++;
            Array.Copy(_bus.Devices[_searchIndex].Rom, 0, address, offset, 8);
            return true;
        }

        public OneWireContainer GetDeviceContainer(byte[] address)
        {
            CheckOpen();
            foreach (OneWireContainer c in _bus.Devices)
                if (c.HasRom(address)) return c;
            throw new InvalidOperationException("1-Wire device " + Address.ToString(address) + " is not present on " + _portName);
        }

        public void FreePort()
        {
            while (_exclusiveDepth > 0) EndExclusive();
            _portOpen = false;
        }

        public void Dispose() { FreePort(); }
    }
}

namespace CALRAVEL.OneWire.Utils
{
    /// <summary>ROM ids as text: 16 hex digits from byte 7 down to byte 0, so the family code comes last.</summary>
    public static class Address
    {
        public static byte[] ToByteArray(string address)
        {
            string s = address.Trim();
            if (s.Length != 16) throw new FormatException("A 1-Wire address has 16 hex digits: " + address);
            byte[] rom = new byte[8];
            for (int i = 0; i < 8; i++)
                rom[7 - i] = byte.Parse(s.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            return rom;
        }

        internal static string ToString(byte[] rom)
        {
            var sb = new System.Text.StringBuilder(16);
            for (int i = 7; i >= 0; i--) sb.Append(rom[i].ToString("X2"));
            return sb.ToString();
        }
    }
}
