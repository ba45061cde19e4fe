// Stand-in for the outside Modbus RTU master library (CALRAVEL.Modbus.Device), which no registry serves.
// A small real RTU master over a System.IO.Ports.SerialPort: frames, CRC-16, exception replies,
// timeouts and retries. Only the members that the driver (008) and NetScan (003) call.
using System;
using System.IO;
using System.IO.Ports;

namespace CALRAVEL.Modbus.Device
{
    /// <summary>
    /// Runs Modbus RTU requests over a serial port. Each public read or write builds a function 3,
    /// 4, 6 or 16 body, and Request wraps it in slave address, function and CRC-16, sends it, and
    /// reads a reply whose length ReadReply works out from the reply's function byte. A timeout, or
    /// an IOException from a wrong CRC, slave or function, leads to a resend, up to
    /// Transport.Retries further attempts. A slave's exception reply is thrown as SlaveException at
    /// once. CreateRtu gives a port left with infinite timeouts a 1-second read and write timeout,
    /// so a silent slave ends in a TimeoutException.
    /// </summary>
    public class ModbusSerialTransport
    {
        internal ModbusSerialTransport(SerialPort port) { Port = port; }
        internal SerialPort Port { get; private set; }

        /// <summary>Further attempts after a request that got no valid reply in time.</summary>
        public int Retries { get; set; } = 3;
    }

    public class ModbusSerialMaster
    {
        private ModbusSerialMaster(SerialPort port) { Transport = new ModbusSerialTransport(port); }

        public ModbusSerialTransport Transport { get; private set; }

        /// <summary>An RTU master on the port; a port left with no timeouts waits 1 s for a reply.</summary>
        public static ModbusSerialMaster CreateRtu(SerialPort serialPort)
        {
            if (serialPort.ReadTimeout == SerialPort.InfiniteTimeout) serialPort.ReadTimeout = 1000;
            if (serialPort.WriteTimeout == SerialPort.InfiniteTimeout) serialPort.WriteTimeout = 1000;
            return new ModbusSerialMaster(serialPort);
        }

        public ushort[] ReadHoldingRegisters(byte slaveAddress, ushort startAddress, ushort numberOfPoints)
        {
            return ReadRegisters(slaveAddress, 3, startAddress, numberOfPoints);
        }

        public ushort[] ReadInputRegisters(byte slaveAddress, ushort startAddress, ushort numberOfPoints)
        {
            return ReadRegisters(slaveAddress, 4, startAddress, numberOfPoints);
        }

        public void WriteSingleRegister(byte slaveAddress, ushort registerAddress, ushort value)
        {
            Request(slaveAddress, 6, new byte[] { Hi(registerAddress), Lo(registerAddress), Hi(value), Lo(value) });
        }

        public void WriteMultipleRegisters(byte slaveAddress, ushort startAddress, ushort[] data)
        {
            WriteMultipleRegistersWithResponse(slaveAddress, startAddress, data);
        }

        /// <summary>Function 16; returns the reply frame without its CRC (slave, function, start, count).</summary>
        public byte[] WriteMultipleRegistersWithResponse(byte slaveAddress, ushort startAddress, ushort[] data)
        {
            byte[] pdu = new byte[5 + data.Length * 2];
            pdu[0] = Hi(startAddress); pdu[1] = Lo(startAddress);
            pdu[2] = Hi((ushort)data.Length); pdu[3] = Lo((ushort)data.Length);
            pdu[4] = (byte)(data.Length * 2);
            for (int i = 0; i < data.Length; i++) { pdu[5 + i * 2] = Hi(data[i]); pdu[6 + i * 2] = Lo(data[i]); }
            return Request(slaveAddress, 16, pdu);
        }

        private ushort[] ReadRegisters(byte slaveAddress, byte function, ushort startAddress, ushort numberOfPoints)
        {
            byte[] reply = Request(slaveAddress, function, new byte[] { Hi(startAddress), Lo(startAddress), Hi(numberOfPoints), Lo(numberOfPoints) });
            if (reply[2] != numberOfPoints * 2)
                throw new IOException(string.Format("Modbus reply holds {0} bytes, {1} asked", reply[2], numberOfPoints * 2));
            ushort[] values = new ushort[numberOfPoints];
            for (int i = 0; i < numberOfPoints; i++)
                values[i] = (ushort)((reply[3 + i * 2] << 8) | reply[4 + i * 2]);
            return values;
        }

        /// <summary>Sends one request frame and returns the reply frame without its CRC.
        /// A timeout, a bad CRC or another slave's reply is retried; an exception reply is thrown at once.</summary>
        private byte[] Request(byte slaveAddress, byte function, byte[] pdu)
        {
            byte[] frame = new byte[pdu.Length + 4];
            frame[0] = slaveAddress; frame[1] = function;
            Array.Copy(pdu, 0, frame, 2, pdu.Length);
            ushort crc = Crc16(frame, frame.Length - 2);
            frame[frame.Length - 2] = Lo(crc); frame[frame.Length - 1] = Hi(crc);

            SerialPort port = Transport.Port;
            for (int attempt = 0; ; attempt++)
            {
                try
                {
                    port.DiscardInBuffer();
                    port.Write(frame, 0, frame.Length);
                    byte[] reply = ReadReply(port, function);
                    if (reply[0] != slaveAddress)
                        throw new IOException("Modbus reply from slave " + reply[0] + ", " + slaveAddress + " asked");
                    if (reply[1] == (function | 0x80))
                        throw new SlaveException(function, reply[2]);
                    return reply;
                }
                catch (SlaveException) { throw; }
                catch (Exception ex) when (ex is TimeoutException || ex is IOException)
                {
                    if (attempt >= Transport.Retries) throw;
                }
            }
        }

        private static byte[] ReadReply(SerialPort port, byte function)
        {
            byte[] head = ReadExactly(port, 3);
            int rest;
            if ((head[1] & 0x80) != 0) rest = 2;                      // code + CRC
            else if (head[1] == 3 || head[1] == 4) rest = head[2] + 2; // data + CRC
            else rest = 5;                                            // address/value or count + CRC
            byte[] tail = ReadExactly(port, rest);
            byte[] reply = new byte[3 + rest];
            Array.Copy(head, reply, 3);
            Array.Copy(tail, 0, reply, 3, rest);
            ushort crc = Crc16(reply, reply.Length - 2);
            if (reply[reply.Length - 2] != Lo(crc) || reply[reply.Length - 1] != Hi(crc))
                throw new IOException("Modbus reply with a wrong CRC");
            if ((head[1] & 0x7F) != function)
                throw new IOException("Modbus reply to function " + (head[1] & 0x7F) + ", " + function + " asked");
            Array.Resize(ref reply, reply.Length - 2);
            return reply;
        }

        private static byte[] ReadExactly(SerialPort port, int count)
        {
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
                read += port.Read(buffer, read, count - read);
            return buffer;
        }

        /// <summary>Modbus CRC-16 (polynomial 0xA001, start 0xFFFF); sent low byte first.</summary>
        public static ushort Crc16(byte[] data, int length)
        {
            ushort crc = 0xFFFF;
            for (int i = 0; i < length; i++)
            {
                crc ^= data[i];
                for (int b = 0; b < 8; b++)
                    crc = (crc & 1) != 0 ? (ushort)((crc >> 1) ^ 0xA001) : (ushort)(crc >> 1);
            }
            return crc;
        }

        private static byte Hi(ushort v) { return (byte)(v >> 8); }
        private static byte Lo(ushort v) { return (byte)(v & 0xFF); }
    }
}
