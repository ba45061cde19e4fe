using System.IO.Ports;
using CALRAVEL.Modbus;
using CALRAVEL.Modbus.Device;
using Xunit;

namespace Smart1Modbus.Tests
{
    /// <summary>The RTU master stand-in against the device stand-in, over Mono's SerialPort on the pty link.</summary>
    public class MasterTests : IClassFixture<StandIn>
    {
        private readonly StandIn _standIn;
        public MasterTests(StandIn standIn) { _standIn = standIn; }

        [Fact]
        public void ReadsWritesAndReportsSlaveExceptions()
        {
            using (var port = new SerialPort(_standIn.Link, 9600, Parity.None, 8, StopBits.One))
            {
                port.Open();
                var master = ModbusSerialMaster.CreateRtu(port);
                master.WriteSingleRegister(1, 301, 555);
                Assert.Equal(new ushort[] { 1, 555, 20 }, master.ReadHoldingRegisters(1, 300, 3));
                master.WriteMultipleRegisters(1, 200, new ushort[] { 3, 4 });
                Assert.Equal(new ushort[] { 3, 4 }, master.ReadHoldingRegisters(1, 200, 2));
                var ex = Assert.Throws<SlaveException>(() => master.WriteMultipleRegistersWithResponse(1, 2000, new ushort[] { 9999 }));
                Assert.Equal(2, ex.SlaveExceptionCode);
                Assert.Equal(new byte[] { 1, 16, 0x07, 0xD0, 0, 1 }, master.WriteMultipleRegistersWithResponse(1, 2000, new ushort[] { 1234 }));
            }
        }

        [Fact]
        public void AnAbsentSlaveTimesOutAfterTheRetries()
        {
            using (var port = new SerialPort(_standIn.Link, 9600, Parity.None, 8, StopBits.One))
            {
                port.ReadTimeout = 200;
                port.Open();
                var master = ModbusSerialMaster.CreateRtu(port);
                master.Transport.Retries = 1;
                Assert.Throws<System.TimeoutException>(() => master.ReadInputRegisters(77, 0, 1));
                Assert.Equal(new ushort[] { 105 }, master.ReadInputRegisters(1, 0, 1));
            }
        }

        [Fact]
        public void Crc16MatchesTheModbusCheckValue()
        {
            // Read holding registers 0..1 of slave 1: the frame 01 03 00 00 00 01 ends in CRC 84 0A.
            ushort crc = ModbusSerialMaster.Crc16(new byte[] { 1, 3, 0, 0, 0, 1 }, 6);
            Assert.Equal(0x0A84, crc);
        }
    }
}
