/*
 * Reads and writes registers over a Modbus RTU serial line for devices whose model string is
 * DM_URT, DM_PT100, DM_RTD_BB_L or DM_URT_BB_L, turning each task command into register reads or
 * writes. Init builds the serial port and RTU master from the net configuration, but only when the
 * assembly's friendly name is URTBB. Connect then opens the port under the configured address.
 * NetRequest applies the command's timeouts, picks one of two device methods by model string, and
 * restarts a pacing timer when that method returns. The device methods map each variable enum to
 * fixed register addresses and convert floats, strings and word arrays to and from 16-bit
 * registers through the helper converters, placing results in the command's RtnArgs. Simulation
 * mode bypasses the port entirely, and an optional trace file records selected steps.
 */
using System;
using System.IO;
using System.Text;
using System.Reflection;
using System.Diagnostics;
using System.Threading;
using System.Linq;

using System.Runtime.InteropServices;

//
using ZabutLegacy.Calcara;
using ZabutLegacy.Castiddana;
using CALRAVEL;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Globals;
using CALRAVEL.Tasks;
using CALRAVEL.Exceptions;
using CALRAVEL.Modbus.Device;
using CALRAVEL.Modbus;
using System.IO.Ports;

using static CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB
    ;

using TaskCommand = CALRAVEL.Tasks.TaskCommand;

namespace CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Drivers
{
	//
	public class DriverSmart1Modbus : CALRAVEL.Nodes.Drivers.Driver
	{
		/// <summary>
		/// Serial port created in Init_URTBB with the baud rate, data bits, parity and stop bits
		/// from the configuration. Its PortName is assigned later, in Connect.
		/// </summary>
		private System.IO.Ports.SerialPort _serial;
		/// <summary>
		/// RTU master bound to _serial. Every register read and write in the device methods goes
		/// through it, and NetRequest sets its retry count again for each command.
		/// </summary>
		private ModbusSerialMaster _master;

		/// <summary>
		/// True once Connect has copied the configured address into PortName. Disconnect clears it,
		/// so the next Connect picks up the address again.
		/// </summary>
		bool _portInitialized = false;

		// Timer used to wait between consecutive requests
		private TimerTimeout _tmrBetweenRequests = new TimerTimeout();

        /// <summary>
        ///for custom tracing in NetScan.exe
        /// </summary>
        bool isTraceForNetScan = false;


        //---------
        #region IDriver
        public override bool		Connect()
		{
			// In simulation mode the port is never opened, as NetRequest never touches it.
			if ( _config.Simulating == true )
				return true;

			// Any exception from closing, renaming or opening the port falls to the catch. Connect
			// therefore reports failure through its return value and _errNumber instead of
			// throwing.
			try
			{
				// Check if port is open
				if ( _serial.IsOpen == true )
					_serial.Close();

				// Connect
				// Update port name if required
				if ( _portInitialized == false )
				{
					// SerialPort refuses a name change while open, and the close just above
					// guarantees it is closed. The name is taken from the configuration only on
					// the first Connect after Init or Disconnect.
					_serial.PortName = _config.Port.Address;
					_portInitialized = true;
				}

				// Connect serial port
				_serial.Open();

				// Networking, no more...
				_netWorking = false;
				// Returns true only after Open succeeds. A missing or busy port makes Open throw,
				// which lands in the catch below.
				return true;
			}
			catch
			{
				// Generic communication error
				_errNumber = CALRAVEL_ERR.ERR_COMM;
				
				// Make sure we disconnect
				Disconnect();

				// Disconnect has already reset _portInitialized and _netWorking here, so a later
				// Connect starts from a closed port and reassigns the port name.
				return false;
			}
		}

		/// <summary>
		/// Closes the port if it is open and resets the connection flags. Connect calls it on
		/// failure and Terminate calls it when the node ends.
		/// </summary>
		public override void Disconnect()
		{
			// A failure while closing is recorded in _errNumber and _errDescr rather than thrown.
			// The finally block still clears both flags, so callers see a disconnected state
			// afterwards.
			try
			{
				// Check if connected
				if ( _serial.IsOpen == true )
					_serial.Close();
			}
			catch ( System.Exception ex )
			{
				// Generic communication error
				_errNumber = CALRAVEL_ERR.ERR_COMM;

				// Log error
				_errDescr = ex.Message;
			}
			finally
			{
				// Update port flag
				_portInitialized = false;
				_netWorking = false;
			}
		}
		#endregion

		#region Network
		/// <summary>
		/// Runs one task command against the device. It sets serial timeouts and Modbus retries
		/// from the command's protocol configuration, resolves the slave address, hands off to the
		/// device method for the model, then restarts the pacing timer. Results travel back only
		/// through cmd.RtnArgs, so a command that sends nothing, or whose failure is swallowed,
		/// returns an empty list.
		/// </summary>
		protected override void	NetRequest( TaskCommandEventArgs args )
		{
			TaskCommand cmd = null;
			// In simulation mode nothing is sent and RtnArgs is left as the caller built it.
			// Connect also skips opening the port, so _serial may still be closed here.
			if ( _config.Simulating == true ) 
			{
				return;
			}

			cmd = (TaskCommand)args.Command;

			// Clearing first means values from an earlier run of the same command object never
			// reach this result.
			cmd.RtnArgs.Clear();


			// Connect timeout
			ProtocolConfigTimeouts tos = cmd.ProtocolConfig.Timeouts;
			// Timeouts are applied on every request because each command carries its own protocol
			// configuration. Different operations can therefore use different limits on the same
			// port.
			_serial.ReadTimeout		= tos.ReadTimeoutMsecs;
			_serial.WriteTimeout	= tos.WriteTimeoutMsecs;

			// The retry count is cast to int. Init_URTBB's defaults set it to 0, so a failed
			// exchange is not repeated unless the command's configuration says otherwise.
			_master.Transport.Retries = (int)tos.Retry;
			// For an address value that does not fit a byte, Convert.ToByte throws before any
			// traffic is sent. That exception leaves NetRequest before the pacing timer is
			// restarted.
			byte deviceAddress = Convert.ToByte(cmd.Var.Address.DeviceAddress);

			// Dispatch uses the exact model string. DM_URT and DM_PT100 use the wired register
			// map, and DM_RTD_BB_L and DM_URT_BB_L use the LoRaWAN map.
			switch (((CALRAVEL.Tasks.TaskCommand)args.Command).Device.DeviceModel)
            {
				case "DM_URT":
				case "DM_PT100":
                    URTBB_Devices(cmd.Action, cmd, deviceAddress);
                    break;
				case "DM_RTD_BB_L":
				case "DM_URT_BB_L":
					URTBB_Devices_LoRaWAN(cmd.Action, cmd, deviceAddress);
					break;
                // Any other model sends nothing, and RtnArgs stays empty; the timer below is still
                // restarted.
                default:
					break;
            }

			// The timer starts only after the device method returns. The 1.5 s sleeps after
			// calibration writes therefore come before the between-requests interval, not instead
			// of it. An exception thrown by a device method skips this restart.
			_tmrBetweenRequests.Start(tos.BetweenRequestsMsecs);
		}


		/// <summary>
		/// Handles one command for the wired models. For SET, the variable's enum picks a register
		/// and cmd.Args[1] supplies the value. For any other action, cmd.Args[0] must be a
		/// PRITAVIKActions collection and the read result is added to cmd.RtnArgs. Enum values
		/// missing from the SET switch send nothing.
		/// </summary>
		private void URTBB_Devices(TASK_ACTION taskAction, TaskCommand cmd, byte address)
		{
			// These locals are shared by every case: Data holds the unboxed float, dataToSetSingle
			// the truncated register value, UtilData the words read or written, and res the raw
			// response bytes of block writes.
			float Data = 0;
			ushort[] UtilData = null;
			ushort OutData = default(ushort);
			ushort dataToSetSingle = default(ushort);
			byte[] res;
			string TextData = null;
            // Tracing is switched off at the start of each call. TraceNetScanWithTimeStamp writes
            // nothing while this flag is false.
            isTraceForNetScan = false;

            // Only TASK_ACTION.SET writes. Every other action value takes the read branch below.
            if (taskAction == TASK_ACTION.SET)
			{
				// EnumID is reinterpreted as VARS_MODBUS_URTBB, so the same numeric ID may name a
				// different register in the LoRaWAN method.
				switch ((CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB)cmd.Var.Address.EnumID)
				{
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
						// (float)cmd.Args[1] is an unboxing cast, so the argument must be a boxed
						// float; a boxed double or int throws InvalidCastException. The ushort
						// cast then drops the fraction, so 2.9 becomes 2.
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						// Single-value settings go out through WriteSingleRegister at a register
						// number fixed for each enum case, here 1000 for the sensor type.
						_master.WriteSingleRegister(address, 1000, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
						// The serial number is written one character per register from 1001
						// upward, so "AB" puts 'A' in 1001 and 'B' in 1002. The read path fetches
						// 20 registers from 1001.
						ushort StartModbusAddress = 1001;
						TextData = (string)cmd.Args[1];
						foreach (char TextDataChar in TextData)
						{
							// Each character becomes one UTF-16 code-unit word.
							// WriteStringRegUnicodeRTU catches its own errors and returns false,
							// and its result is ignored here, so later characters are still sent
							// after one fails.
							WriteStringRegUnicodeRTU(address, StartModbusAddress, System.Convert.ToString(TextDataChar), 1);
							// A 600 ms pause separates consecutive character writes, so a
							// 20-character serial number keeps the request busy for at least 12 s.
							System.Threading.Thread.Sleep(600);
							// The unchecked addition wraps from 65535 to 0 instead of throwing.
							StartModbusAddress = unchecked((ushort)(StartModbusAddress + 1));
						}
						break;
					// The RS485 settings occupy consecutive holding registers 100 to 105: slave
					// address, baud rate, data bits, parity, stop bits, termination.
					// VARS_FD_SETTINGS_WRITE writes the same block in one request.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 100, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 101, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 102, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 103, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 104, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 105, dataToSetSingle);
						break;
					// Loop 1 settings sit at 200 to 203 and loop 2 settings at 204 to 207, in the
					// same order: type, low, high, break. The block writes
					// VARS_FD_SETUP_LOOP1_WRITE and LOOP2_WRITE start at 200 and 204.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 200, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 201, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 202, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 203, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 204, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 205, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 206, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 207, dataToSetSingle);
						break;
					// Output 1 uses 300 to 302 and output 2 uses 304 to 306. Register 303 is not
					// written singly, but it lies inside the seven-register VARS_FD_SETUP_OUTPUT
					// read from 300.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 300, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 301, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 302, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 304, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 305, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 306, dataToSetSingle);
						break;
					// The password value goes to holding register 1998 with the same
					// float-to-ushort truncation as other settings. The trace lines mask the value
					// with asterisks.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
                        TraceNetScanWithTimeStamp("DriverSmart1Modbus.NetRequest - case VARS_MODBUS_URTBB.VAR_PASSWORD_SET");
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_SET - OutData: ***");
                        dataToSetSingle = (ushort)Data;
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_SET - dataToSetSingle: ***");
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_SET - address: " + address.ToString());
                        _master.WriteSingleRegister(address, 1998, dataToSetSingle);
						break;
					// Sends the password control word to register 2000 through
					// WriteMultipleRegistersWithResponse and hands the raw response bytes back in
					// RtnArgs.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL:
                        TraceNetScanWithTimeStamp("DriverSmart1Modbus.NetRequest - case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL");
                        ushort[] MultiByteList = new ushort[1];
						// Convert.ToUInt16 accepts any convertible argument, unlike the unboxing
						// casts elsewhere. A float 1.5 rounds to the even integer 2, and a value
						// outside 0 to 65535 throws OverflowException.
						MultiByteList[0] = System.Convert.ToUInt16(cmd.Args[1]);
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - MultiByteList[0]: ***");
                        try
						{
							res = _master.WriteMultipleRegistersWithResponse(address, 2000, MultiByteList);									//OK
							// RtnArgs is cleared again so its only entry is the byte array. The
							// trace branches below distinguish a null array from an empty one.
							cmd.RtnArgs.Clear();
							cmd.RtnArgs.Add(res);
                            TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse --> After Modbus command");
                            if (res != null)
							{
                                if (res.Length != 0)
                                {
                                    foreach (Byte xByte in res)
                                    {
                                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse - xByte: " + xByte.ToString());
                                    }
                                }
                                else
                                {
                                    TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse - res.Length = 0");
                                }
                            }
							else
							{
                                TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse - res is null");
                            }
                        }
                        catch (SlaveException excp)
                        {
                            // A Modbus exception reply from the slave arrives as SlaveException.
                            // Only exception code 2, illegal data address in the Modbus standard,
                            // becomes a CALRAVELException for the caller.
                            byte excode = excp.SlaveExceptionCode;
                            TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse error - excode: " + excode.ToString());
                            // Any other slave exception code is caught and dropped here: the case
                            // ends normally with RtnArgs empty and no error raised.
                            if (excode == 2)
                            {
                                TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse error: PWD Manufactorer Errata");
                                // Throwing leaves NetRequest before the pacing timer is restarted,
                                // and the caller receives ERR_MOD_PWD_MANUFACTURER_ERRATA.
                                throw new CALRAVELException(CALRAVEL_ERR.ERR_MOD_PWD_MANUFACTURER_ERRATA, "PWD Manufactorer Errata");
                            }
                        }
                        break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						// Loop enable is register 1112, just past the calibration block that ends
						// at 1111.
						_master.WriteSingleRegister(address, 1112, dataToSetSingle);
						break;
					// Gains and offsets are IEEE 754 floats stored in two consecutive registers.
					// ConvertSingle2DWord puts the low word first on a little-endian host, so 1.0f
					// is sent to 1108 and 1109 as 0x0000 and 0x3F80.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
                        Data = (float)cmd.Args[1];
                        _master.WriteMultipleRegisters(address, 1108, ConvertSingle2DWord(Data));
                        break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
                        Data = (float)cmd.Args[1];
                        _master.WriteMultipleRegisters(address, 1110, ConvertSingle2DWord(Data));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_UR_GAIN - address: " + address.ToString());
                        // The UR and T gain and offset pairs start at 1100, 1102, 1104 and 1106,
                        // each two registers wide. Together they form the eight-register
                        // VARS_FD_CAL_URT block.
                        _master.WriteMultipleRegisters(address, 1100, ConvertSingle2DWord(Data)); //OK
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_UR_GAIN - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
                        // The thread blocks for 1.5 s after each of these four calibration writes,
                        // and the call does not return until then.
                        Thread.Sleep(1500);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_UR_OFFSET - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1102, ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_UR_OFFSET - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
                        Thread.Sleep(1500);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_T_GAIN - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1104, 
                            ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_T_GAIN - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
						Thread.Sleep(1500);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_T_OFFSET - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1106, ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_URTBB.VAR_T_OFFSET - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
						Thread.Sleep(1500);
						break;
					// Block writes take a ready-made ushort[] from cmd.Args[1] and start at the
					// first register of the group; the array length decides how many registers are
					// written. The response bytes in res are not passed back to the caller.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT1_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 300, UtilData);									//OK
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT2_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 304, UtilData);									//OK
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP1_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 200, UtilData);									//OK
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP2_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 204, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT_WRITE:				//OK
						// Expects at least four floats in the order UR gain, UR offset, T gain, T
						// offset. Fewer elements throw IndexOutOfRangeException before anything is
						// sent.
						float[] val = (float[])cmd.Args[1];
						ushort[] val1 = ConvertSingle2DWord(val[0]);
						ushort[] val2 = ConvertSingle2DWord(val[1]);
						ushort[] val3 = ConvertSingle2DWord(val[2]);
						ushort[] val4 = ConvertSingle2DWord(val[3]);
						UtilData = null;
						// The eight words keep each float's own low-then-high order, so val[1]
						// lands in 1102 and 1103, the same registers a VAR_UR_OFFSET write uses.
						UtilData = new ushort[8];
						UtilData[0] = val1[0];
						UtilData[1] = val1[1];
						UtilData[2] = val2[0];
						UtilData[3] = val2[1];
						UtilData[4] = val3[0];
						UtilData[5] = val3[1];
						UtilData[6] = val4[0];
						UtilData[7] = val4[1];
						_master.WriteMultipleRegisters(address, 1100, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100_WRITE:			//OK
						// PT100 gain and offset become four words written from 1108, matching the
						// single VAR_PT100_GAIN and VAR_PT100_OFFSET writes at 1108 and 1110.
						float[] val5 = (float[])cmd.Args[1];
						ushort[] val6 = ConvertSingle2DWord(val5[0]);
						ushort[] val7 = ConvertSingle2DWord(val5[1]);
						UtilData = null;
						UtilData = new ushort[4];
						UtilData[0] = val6[0];
						UtilData[1] = val6[1];
						UtilData[2] = val7[0];
						UtilData[3] = val7[1];
						_master.WriteMultipleRegisters(address, 1108, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						// Writes the caller's word array from register 100 upward. Six words cover
						// the RS485 block that VARS_FD_SETTINGS reads back.
						_master.WriteMultipleRegisters(address, 100, UtilData);										//OK
						break;
				}
			}
			else
			{
				// Read commands carry their action collection in Args[0]. The cast runs before the
				// switch, so even a named read throws InvalidCastException when Args[0] holds a
				// value of another type.
				PRITAVIKActions TheActions = (PRITAVIKActions)cmd.Args[0];
				
				switch ((CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB)cmd.Var.Address.EnumID)
				{
					// Pt100
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PT100_GAIN:
						// Two holding registers are recombined by ConvertDWord2Single with the
						// first register as the low word, so 0x0000 then 0x3F80 yields 1.0f.
						UtilData = _master.ReadHoldingRegisters(address, 1108, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
                        break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PT100_OFFSET:
						UtilData = _master.ReadHoldingRegisters(address, 1110, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
                        break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_TERM_EN:
						UtilData = _master.ReadHoldingRegisters(address, 105, 1);
						OutData = UtilData[0];
						// Single-register settings are returned as a boxed float holding the raw
						// register value, so 9600 stays 9600.0f.
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_STOPBIT:
						UtilData = _master.ReadHoldingRegisters(address, 104, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_SLAVE_ADDR:
						UtilData = _master.ReadHoldingRegisters(address, 100, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_BAUDRATE:
						UtilData = _master.ReadHoldingRegisters(address, 101, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_DATABITS:
						UtilData = _master.ReadHoldingRegisters(address, 102, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_RS485_PARITY:
						UtilData = _master.ReadHoldingRegisters(address, 103, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_SN:
						// Reads twenty registers, one character each, so characters written beyond
						// register 1020 are not returned. The string keeps any NUL padding from
						// unused registers.
						UtilData = _master.ReadHoldingRegisters(address,1001,20);
                        TextData = ConvertiWords2UnicodeString(UtilData);
						cmd.RtnArgs.Add(TextData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_FW_REVISION:
						// Firmware revision, hardware revision, model and UUID come from input
						// registers through ReadInputRegisters. Settings and calibration are read
						// from holding registers.
						UtilData = _master.ReadInputRegisters(address, 0, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_HW_UUID:
						UtilData = _master.ReadInputRegisters(address, 25, 8);
						// The UUID is returned as the raw eight-word array without conversion.
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_OVERVIEW:
						// VARS_FD_* reads add the raw ushort[] block to RtnArgs and leave decoding
						// to the caller.
						UtilData = _master.ReadInputRegisters(address, 0, 24);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME1:
						UtilData = _master.ReadInputRegisters(address, 103, 12);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME2:
						UtilData = _master.ReadHoldingRegisters(address, 300, 5);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME3:
						UtilData = _master.ReadHoldingRegisters(address, 200, 5);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_REALTIME4:
						UtilData = _master.ReadInputRegisters(address, 111, 2);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_OUTPUT:
						UtilData = _master.ReadHoldingRegisters(address, 300, 7);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETUP_LOOP:
						UtilData = _master.ReadHoldingRegisters(address, 200, 8);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_PT100:
						UtilData = _master.ReadHoldingRegisters(address, 1108, 4);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_CAL_URT:
						UtilData = _master.ReadHoldingRegisters(address, 1100, 8);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VARS_FD_SETTINGS:
						UtilData = _master.ReadHoldingRegisters(address, 100, 6);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_MA:
						UtilData =_master.ReadInputRegisters(address, 111, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_MA:
						UtilData = _master.ReadInputRegisters(address, 112, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_STATUS:
						UtilData = _master.ReadInputRegisters(address, 113, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_STATUS:
						UtilData = _master.ReadInputRegisters(address, 114, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_LOW:
						// The loop low and high reads and PT100_RAW add a boxed ushort, not a
						// float. A caller that unboxes these results as float gets
						// InvalidCastException.
						UtilData = _master.ReadHoldingRegisters(address, 205, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_HIGH:
						UtilData = _master.ReadHoldingRegisters(address, 202, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_LOW:
						UtilData = _master.ReadHoldingRegisters(address, 201, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_HIGH:
						UtilData = _master.ReadHoldingRegisters(address, 206, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_BREAK:
						UtilData = _master.ReadHoldingRegisters(address, 203, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_BREAK:
						UtilData = _master.ReadHoldingRegisters(address, 207, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PT100_RAW:
						// Register 109 is read from the holding area, while the neighbouring
						// measurement words 103 to 110 are read as input registers.
						UtilData =_master.ReadHoldingRegisters(address, 109, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP_ENABLED:
						UtilData = _master.ReadHoldingRegisters(address, 1112, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_UR_OUT:
						// Measured outputs come from input registers 103, 107, 108 and 110 as raw
						// unsigned words and are cast to float with no scaling.
						UtilData = _master.ReadInputRegisters(address, 103, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_T_OUT:
						UtilData = _master.ReadInputRegisters(address, 107, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DP_OUT:
						UtilData = _master.ReadInputRegisters(address, 108, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PT100_OUT:
						UtilData =_master.ReadInputRegisters(address, 110, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_HW_REVISION:
						UtilData = _master.ReadInputRegisters(address, 4, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;

					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 300, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 304, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_THRESHOLD:
						UtilData = _master.ReadHoldingRegisters(address, 301, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_THRESHOLD:
						UtilData = _master.ReadHoldingRegisters(address, 305, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO1_HYSTERESIS:
						UtilData = _master.ReadHoldingRegisters(address, 302, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_DO2_HYSTERESIS:
						UtilData = _master.ReadHoldingRegisters(address, 306, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_HW_MODEL:
						// The model string is 18 input registers from 5, one character per word,
						// decoded the same way as the serial number.
						UtilData = _master.ReadInputRegisters(address, 5, 18);
                        TextData = ConvertiWords2UnicodeString(UtilData);
                        cmd.RtnArgs.Add(TextData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_SENSOR_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 1000, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP1_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 200, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_LOOP2_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 204, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_PASSWORD_SET:
						UtilData = _master.ReadHoldingRegisters(address, 1998, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_UR_GAIN:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1100, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_UR_OFFSET:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1102, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_T_GAIN:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1104, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_URTBB.VAR_T_OFFSET:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1106, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					// Any read enum not listed above falls to the action collection. For each
					// action the code waits for the pacing timer, pauses 500 ms and reads 24 input
					// registers from 0. An exception on any of these reads returns at once with
					// RtnArgs still empty.
					default://Use Action Collection
						foreach (PRITAVIKAction ThisAction in TheActions)
						{
							// Polls every millisecond until the interval started by the previous
							// NetRequest has elapsed, writing the Debug line on each pass.
							while (_tmrBetweenRequests.Timeout == false)
							{
								Thread.Sleep(1);
								Debug.WriteLine("WAIT BETWEEN REQUESTS");
							}

							// Connection and Modbus address checking: Start case
							System.Threading.Thread.Sleep(500);
							try
							{
								// Each iteration replaces UtilData, so only the last action's read
								// feeds the conversion below. The contents of the actions
								// themselves are not used.
								UtilData = _master.ReadInputRegisters(address, 0, 24);
							}
							catch
							{
								return;
							}
							//... Connection and Modbus address checking: End case
						}

						//sensor type, percentual OK, diagnostic
						OutData = 0;
						dataToSetSingle = 0;
						int cnt = 0;

						// Cleared again so the list holds only the decoded floats.
						cmd.RtnArgs.Clear();
						// Registers are taken in pairs, so 24 registers give 12 floats. An odd
						// trailing register would never complete a pair and adds nothing.
						for (int i = 0; i < UtilData.Length; i++)
						{
							if (cnt == 0) OutData = (ushort)UtilData.GetValue(i);
							if (cnt == 1) dataToSetSingle = (ushort)UtilData.GetValue(i);
							cnt++;
							if (cnt > 1)
							{
								cnt = 0;
								// The pair is passed second register first, so the device's high
								// word comes first here. Registers 0x3F80, 0x0000 give
								// ConvertiDWord2Single(0x0000, 0x3F80) = 1.0f, the opposite word
								// order from the named gain and offset reads.
								cmd.RtnArgs.Add((float)ConvertiDWord2Single(dataToSetSingle, OutData));
							}
						}

						break;
				}
			}
		}

		/// <summary>
		/// Follows the same SET-or-read shape as URTBB_Devices but reads EnumID as
		/// VARS_MODBUS_LoRaWAN. It has a single loop at 204 to 207 and adds LoRa, RTC, reset and
		/// transmit-enable registers.
		/// </summary>
		private void URTBB_Devices_LoRaWAN(TASK_ACTION taskAction, TaskCommand cmd, byte address)
		{
			float Data = 0;
			ushort[] UtilData = null;
			ushort OutData = default(ushort);
			ushort dataToSetSingle = default(ushort);
			byte[] res;
			string TextData = null;
            // As in the wired method, tracing is off for the whole call unless the flag is set
            // again later.
            isTraceForNetScan = false;

            if (taskAction == TASK_ACTION.SET)
			{
				switch ((CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN)cmd.Var.Address.EnumID)
				{
					// The password control case matches the wired one: register 2000, raw response
					// bytes returned, and only slave exception code 2 raised as an error.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL:
                        TraceNetScanWithTimeStamp("DriverSmart1Modbus.NetRequest - case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL");
                        ushort[] MultiByteList = new ushort[1];
						MultiByteList[0] = System.Convert.ToUInt16(cmd.Args[1]);
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - MultiByteList[0]: ***");
                        try
						{
							res = _master.WriteMultipleRegistersWithResponse(address, 2000, MultiByteList);									//OK
							cmd.RtnArgs.Clear();
							cmd.RtnArgs.Add(res);
                            TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse --> After Modbus command");
                            if (res != null)
							{
                                if (res.Length != 0)
                                {
                                    foreach (Byte xByte in res)
                                    {
                                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse - xByte: " + xByte.ToString());
                                    }
                                }
                                else
                                {
                                    TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse - res.Length = 0");
                                }
                            }
							else
							{
                                TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse - res is null");
                            }
                        }
                        catch (SlaveException excp)
                        {
                            byte excode = excp.SlaveExceptionCode;
                            TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse error - excode: " + excode.ToString());
                            if (excode == 2)
                            {
                                TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_CTRL - WriteMultipleRegistersWithResponse error: PWD Manufactorer Errata");
                                throw new CALRAVELException(CALRAVEL_ERR.ERR_MOD_PWD_MANUFACTURER_ERRATA, "PWD Manufactorer Errata");
                            }
                        }
                        break;
					// The only loop block write here starts at 204, the loop 2 position of the
					// wired map.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 204, UtilData);
						break;
					// Same packing as the wired calibration write: four floats, eight words,
					// written from 1100.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT_WRITE:             //OK
						float[] val = (float[])cmd.Args[1];
						ushort[] val1 = ConvertSingle2DWord(val[0]);
						ushort[] val2 = ConvertSingle2DWord(val[1]);
						ushort[] val3 = ConvertSingle2DWord(val[2]);
						ushort[] val4 = ConvertSingle2DWord(val[3]);
						UtilData = null;
						UtilData = new ushort[8];
						UtilData[0] = val1[0];
						UtilData[1] = val1[1];
						UtilData[2] = val2[0];
						UtilData[3] = val2[1];
						UtilData[4] = val3[0];
						UtilData[5] = val3[1];
						UtilData[6] = val4[0];
						UtilData[7] = val4[1];
						_master.WriteMultipleRegisters(address, 1100, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100_WRITE:          //OK
						float[] val5 = (float[])cmd.Args[1];
						ushort[] val6 = ConvertSingle2DWord(val5[0]);
						ushort[] val7 = ConvertSingle2DWord(val5[1]);
						UtilData = null;
						UtilData = new ushort[4];
						UtilData[0] = val6[0];
						UtilData[1] = val6[1];
						UtilData[2] = val7[0];
						UtilData[3] = val7[1];
						_master.WriteMultipleRegisters(address, 1108, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 1000, dataToSetSingle);
						break;
					// LoRa type is register 1113, next to loop enable at 1112.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 1113, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
						ushort StartModbusAddress = 1001;
						TextData = (string)cmd.Args[1];
						foreach (char TextDataChar in TextData)
						{
							WriteStringRegUnicodeRTU(address, StartModbusAddress, System.Convert.ToString(TextDataChar), 1);
							System.Threading.Thread.Sleep(600);
							StartModbusAddress = unchecked((ushort)(StartModbusAddress + 1));
						}
						break;
					// The sampling and transmission block starts at 352. VAR_LORA_SAMPLING_TIME
					// and VAR_LORA_TX_TIME write 352 and 353 singly, and
					// VARS_FD_SAMPLING_TRANSMISSION reads the pair back.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 352, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						_master.WriteMultipleRegisters(address, 100, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT1_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 300, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT2_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 304, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						// The digital input/output block starts at 379, and the read side fetches
						// 12 registers from there.
						res = _master.WriteMultipleRegistersWithResponse(address, 379, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						// RTC words go to register 500, and VAR_LORA_RTC reads two registers back
						// from the same address.
						res = _master.WriteMultipleRegistersWithResponse(address, 500, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE:
						UtilData = (ushort[])cmd.Args[1];
						// LoRa module settings are written in three areas: a block from 400, a
						// single word at 411 and a block from 416. These match the 9-, 1- and
						// 2-register reads below.
						res = _master.WriteMultipleRegistersWithResponse(address, 400, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE2:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 411, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE_WRITE3:
						UtilData = (ushort[])cmd.Args[1];
						res = _master.WriteMultipleRegistersWithResponse(address, 416, UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 100, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 101, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 102, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 103, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 104, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 105, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 300, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 301, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 302, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE:
						// This case unboxes Args[1] directly as ushort, so the caller must supply
						// a boxed ushort. VAR_URT_TX_ENABLE_WRITE instead expects a boxed float;
						// both cases write register 360.
						OutData = (ushort)cmd.Args[1];
						_master.WriteSingleRegister(address, 360, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SEND_DATA:
						// Command registers get a constant 1 and ignore Args: send data 450, LoRa
						// reset 451, LoRa factory reset 452, delete stored data 505, device reset
						// 600, device factory reset 601.
						OutData = (ushort)1;
						_master.WriteSingleRegister(address, 450, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DELETE_STORED_DATA:
						OutData = (ushort)1;
						_master.WriteSingleRegister(address, 505, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_RESET:
						OutData = (ushort)1;
						_master.WriteSingleRegister(address, 600, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DEVICE_FACTORY_RESET:
						OutData = (ushort)1;
						_master.WriteSingleRegister(address, 601, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RESET:
						OutData = (ushort)1;
						_master.WriteSingleRegister(address, 451, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_FACTORY_RESET:
						OutData = (ushort)1;
						_master.WriteSingleRegister(address, 452, OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 304, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 305, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 306, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
                        TraceNetScanWithTimeStamp("DriverSmart1Modbus.NetRequest - case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET");
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET - OutData: ***");
                        dataToSetSingle = (ushort)Data;
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET - dataToSetSingle: ***");
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET - address: " + address.ToString());
                        _master.WriteSingleRegister(address, 1998, dataToSetSingle);
						break;
					// LoRa acknowledge and retries are registers 354 and 419, and their reads
					// return the raw one-element array.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 354, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 419, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_URT_TX_ENABLE_WRITE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 360, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_TX_ENABLE_WRITE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 363, dataToSetSingle);
						break;
					// Both enum values write the same register, 365.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE:
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_TX_ENABLE_WRITE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 365, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 1112, dataToSetSingle);
						break;
					// VAR_LOOP_TYPE to VAR_LOOP_BREAK map onto 204 to 207, the registers named
					// LOOP2 in the wired map.
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 204, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_LOW:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 205, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_HIGH:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 206, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_BREAK:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 207, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_SAMPLING_TIME:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 352, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_TX_TIME:
						Data = (float)cmd.Args[1];
						dataToSetSingle = (ushort)Data;
						_master.WriteSingleRegister(address, 353, dataToSetSingle);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
						Data = (float)cmd.Args[1];
						_master.WriteMultipleRegisters(address, 1108, ConvertSingle2DWord(Data));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
						Data = (float)cmd.Args[1];
						_master.WriteMultipleRegisters(address, 1110, ConvertSingle2DWord(Data));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_UR_GAIN - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1100, ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_UR_GAIN - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
						// As in the wired method, each calibration write here holds the thread for
						// 1.5 s.
						Thread.Sleep(1500);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1102, ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
						Thread.Sleep(1500);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_T_GAIN - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1104, ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_T_GAIN - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
						Thread.Sleep(1500);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:
                        Data = (float)cmd.Args[1];
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_T_OFFSET - address: " + address.ToString());
                        _master.WriteMultipleRegisters(address, 1106, ConvertSingle2DWord(Data));
                        TraceNetScanWithTimeStamp("Case VARS_MODBUS_LoRaWAN.VAR_T_OFFSET - ConvertSingle2DWord(OutData): " + ConvertSingle2DWord(Data).ToString());
						Thread.Sleep(1500);
						break;
				}
			}
			else
			{
				// The same Args[0] cast as the wired read path, applied before any case is chosen.
				PRITAVIKActions TheActions = (PRITAVIKActions)cmd.Args[0];
				
				switch ((CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN)cmd.Var.Address.EnumID)
				{
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_LOOP:
						// Reads four loop registers from 204, where the wired map reads eight from
						// 200.
						UtilData = _master.ReadHoldingRegisters(address, 204, 4);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_PT100:
						UtilData = _master.ReadHoldingRegisters(address, 1108, 4);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_CAL_URT:
						UtilData = _master.ReadHoldingRegisters(address, 1100, 8);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETTINGS:
						UtilData = _master.ReadHoldingRegisters(address, 100, 6);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_ACK:
						// LORA_ACK and LORA_RETRIES return the one-element ushort[] itself, not a
						// scalar.
						UtilData = _master.ReadHoldingRegisters(address, 354, 1);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RETRIES:
						UtilData = _master.ReadHoldingRegisters(address, 419, 1);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SAMPLING_TRANSMISSION:
						UtilData = _master.ReadHoldingRegisters(address, 352, 2);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_ANALOG_INPUT:
						// The six-register analog input block from 360 includes the
						// transmit-enable registers 360, 363 and 365 written above.
						UtilData = _master.ReadHoldingRegisters(address, 360, 6);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE:
						// Nine registers from 400 cover the area written by
						// VARS_FD_LORA_MODULE_WRITE.
						UtilData = _master.ReadHoldingRegisters(address, 400, 9);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE2:
						UtilData = _master.ReadHoldingRegisters(address, 411, 1);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_LORA_MODULE3:
						UtilData = _master.ReadHoldingRegisters(address, 416, 2);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_DIGITAL_INPUT_OUTPUT:
						UtilData = _master.ReadHoldingRegisters(address, 379, 12);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME1:
						// Reads 14 input registers from 103, up to the DI2 status at 116: two more
						// than the wired REALTIME1 read.
						UtilData = _master.ReadInputRegisters(address, 103, 14);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_REALTIME2:
						UtilData = _master.ReadHoldingRegisters(address, 300, 5);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_OVERVIEW:
						UtilData = _master.ReadInputRegisters(address, 0, 24);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_LORA_INFORMATION:
						// LoRa information is 19 input registers from 50, returned raw.
						UtilData = _master.ReadInputRegisters(address, 50, 19);
						cmd.RtnArgs.Add(UtilData);
						break;

					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_ST_RTD:
						// Input registers 113 to 116 hold the DO1, DO2, DI1 and DI2 states, each
						// returned as a float.
						UtilData = _master.ReadInputRegisters(address, 113, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DI1_ST_URT:
						UtilData = _master.ReadInputRegisters(address, 115, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_ST_RTD:
						UtilData = _master.ReadInputRegisters(address, 114, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DI2_ST_URT:
						UtilData = _master.ReadInputRegisters(address, 116, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_UUID:
						UtilData = _master.ReadInputRegisters(address, 25, 8);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VARS_FD_SETUP_OUTPUT:
						UtilData = _master.ReadHoldingRegisters(address, 300, 7);
						cmd.RtnArgs.Add(UtilData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_GAIN:
						UtilData = _master.ReadHoldingRegisters(address, 1108, 2);
						// Same low-word-first recombination as the wired PT100 gain read.
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OFFSET:
						UtilData = _master.ReadHoldingRegisters(address, 1110, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_TERM_EN:
						UtilData = _master.ReadHoldingRegisters(address, 105, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_STOPBIT:
						UtilData = _master.ReadHoldingRegisters(address, 104, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_SLAVE_ADDR:
						UtilData = _master.ReadHoldingRegisters(address, 100, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_BAUDRATE:
						UtilData = _master.ReadHoldingRegisters(address, 101, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_DATABITS:
						UtilData = _master.ReadHoldingRegisters(address, 102, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_RS485_PARITY:
						UtilData = _master.ReadHoldingRegisters(address, 103, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_SN:
						UtilData = _master.ReadHoldingRegisters(address, 1001, 20);
						TextData = ConvertiWords2UnicodeString(UtilData);
						cmd.RtnArgs.Add(TextData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_FW_REVISION:
						UtilData = _master.ReadInputRegisters(address, 0, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP1_MA:
						UtilData = _master.ReadInputRegisters(address, 111, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 204, 1);
						OutData = UtilData[0];
						// LOOP_TYPE and PT100_RAW are boxed as ushort here, unlike the other
						// single reads.
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_RAW:
						UtilData = _master.ReadHoldingRegisters(address, 109, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add(OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LOOP_ENABLED:
						UtilData = _master.ReadHoldingRegisters(address, 1112, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OUT_URT:
						UtilData = _master.ReadInputRegisters(address, 103, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OUT_URT:
						UtilData = _master.ReadInputRegisters(address, 107, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DP_OUT_URT:
						UtilData = _master.ReadInputRegisters(address, 108, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PT100_OUT_RTD:
						UtilData = _master.ReadInputRegisters(address, 110, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_REVISION:
						UtilData = _master.ReadInputRegisters(address, 4, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 300, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 304, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_THRESHOLD:
						UtilData = _master.ReadHoldingRegisters(address, 301, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_THRESHOLD:
						UtilData = _master.ReadHoldingRegisters(address, 305, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO1_HYSTERESIS:
						UtilData = _master.ReadHoldingRegisters(address, 302, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_DO2_HYSTERESIS:
						UtilData = _master.ReadHoldingRegisters(address, 306, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_HW_MODEL:
						UtilData = _master.ReadInputRegisters(address, 5, 18);
						TextData = ConvertiWords2UnicodeString(UtilData);
						cmd.RtnArgs.Add(TextData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_SENSOR_TYPE:
						UtilData = _master.ReadHoldingRegisters(address, 1000, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_PASSWORD_SET:
						UtilData = _master.ReadHoldingRegisters(address, 1998, 1);
						OutData = UtilData[0];
						cmd.RtnArgs.Add((float)OutData);
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_GAIN:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1100, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_UR_OFFSET:					//OK
						UtilData = _master.ReadHoldingRegisters(address, 1102, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_T_GAIN:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1104, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_T_OFFSET:						//OK
						UtilData = _master.ReadHoldingRegisters(address, 1106, 2);
						cmd.RtnArgs.Add(ConvertDWord2Single(UtilData[0], UtilData[1]));
						break;
					case CALRAVEL.Smart1.Modbus.WrapperLib.Nodes.Devices.URTBB.VARS_MODBUS_LoRaWAN.VAR_LORA_RTC:                 //OK
						UtilData = _master.ReadHoldingRegisters(address, 500, 2);
						cmd.RtnArgs.Add(UtilData);
						break;
					// Same path as the wired method for unlisted reads: pacing wait, 500 ms pause,
					// 24 input registers from 0, decoded as 12 high-word-first floats.
					default://Use Action Collection
						foreach (PRITAVIKAction ThisAction in TheActions)
						{
							while (_tmrBetweenRequests.Timeout == false)
							{
								Thread.Sleep(1);
								Debug.WriteLine("WAIT BETWEEN REQUESTS");
							}

							// Connection and Modbus address checking: Start case
							System.Threading.Thread.Sleep(500);
							try
							{
								UtilData = _master.ReadInputRegisters(address, 0, 24);
							}
							catch
							{
								return;
							}
							//... Connection and Modbus address checking: End case
						}

						//sensor type, percentual OK, diagnostic
						OutData = 0;
						dataToSetSingle = 0;
						int cnt = 0;

						cmd.RtnArgs.Clear();
						for (int i = 0; i < UtilData.Length; i++)
						{
							if (cnt == 0) OutData = (ushort)UtilData.GetValue(i);
							if (cnt == 1) dataToSetSingle = (ushort)UtilData.GetValue(i);
							cnt++;
							if (cnt > 1)
							{
								cnt = 0;
								// Second register passed first, exactly as in the wired method's
								// loop.
								cmd.RtnArgs.Add((float)ConvertiDWord2Single(dataToSetSingle, OutData));
							}
						}

						break;
				}
			}
		}

		//Convert the words of text data from an unicode text
		private string ConvertiWords2UnicodeString(ushort[] Data)
		{
			// Each word becomes one UTF-16 character, so the result has as many characters as the
			// array has words. An empty array gives an empty string.
			string res = string.Empty;
			int d = Data.Length;
			if (Data.Length > 0)
			{
				UnicodeEncoding uni = new UnicodeEncoding();
				byte[] Chiphered = new byte[(d * 2) - 1 + 1];
				for (int i = 0; i <= d - 1; i++)
				{
					// BitConverter gives the word's bytes in host order, low byte first on
					// little-endian machines. That matches UnicodeEncoding's default little-endian
					// decoding: 0x0041 gives 41 00, which decodes to 'A'.
					byte[] valBytes = BitConverter.GetBytes(Data[i]);
					// A zero word decodes to U+0000 and is kept, so unused padding registers stay
					// in the returned string.
					res += uni.GetString(valBytes, 0, 2);
				}
			}

			return res;
		}

		/// <summary>
		/// Rebuilds a float from two registers: Data1 supplies bytes 0 and 1 and Data2 bytes 2 and
		/// 3, so on a little-endian host Data1 is the low word. For example, (0x0000, 0x3F80) gives
		/// bytes 00 00 80 3F, which is 1.0f. It reverses ConvertSingle2DWord.
		/// </summary>
		private float ConvertDWord2Single(ushort Data1, ushort Data2)
		{
			byte[] BytesArray1 = BitConverter.GetBytes(Data1);
			byte[] BytesArray2 = BitConverter.GetBytes(Data2);
			byte[] BytesArray = new byte[4];
			float ByteSingle;

			for (int i = 0; i < 2; i++)
			{
				BytesArray[i] = BytesArray1[i];
				BytesArray[i + 2] = BytesArray2[i];
			}

			ByteSingle = BitConverter.ToSingle(BytesArray, 0);

			return ByteSingle;
		}

		/// <summary>
		/// Splits a float into two words in the order ConvertDWord2Single expects. On a
		/// little-endian host 2.5f has bits 0x40200000, giving Data[0] = 0x0000 and Data[1] =
		/// 0x4020.
		/// </summary>
		private ushort[] ConvertSingle2DWord(float val)
		{
			byte[] BytesArray = BitConverter.GetBytes(val);
			ushort[] Data = new ushort[2];
			Data[0] = BitConverter.ToUInt16(BytesArray, 0);
			Data[1] = BitConverter.ToUInt16(BytesArray, 2);
			return Data;
		}

		/// <summary>
		/// Writes the first UTF-16 word of res to a single register and returns whether it
		/// succeeded. Modbus and conversion errors are caught and return false. Only the first word
		/// is sent, whatever nWord says.
		/// </summary>
		private bool WriteStringRegUnicodeRTU(byte devID, ushort Addr, string res, byte nWord)
		{
			try
			{
				ushort[] UtilOperation = new ushort[nWord - 1 + 1];
				// For a one-character string and nWord 1 this yields one word holding that
				// character's code unit, so "7" gives 0x0037.
				ushort[] dataToSetMult = ConvertiUnicodeString2Words(res, nWord);
				_master.WriteSingleRegister(devID, Addr, dataToSetMult[0]);
				return true;
			}
			catch
			{
				return false;
			}
		}
		/// <summary>
		/// Encodes Data as UTF-16 and returns its first nWord code units. A null string, or one
		/// shorter than nWord characters, makes the conversion throw, and null is returned. An
		/// empty string returns a two-element array of zeros.
		/// </summary>
		private ushort[] ConvertiUnicodeString2Words(string Data, int nWord)
		{
			ushort[] Words = new ushort[0];
			Array.Resize(ref Words, 2);

			try
			{
				if (Data.Length > 0)
				{
                    byte[] UnicodeBytes = new byte[(nWord * 2) - 1 + 1];
					Array.Resize(ref Words, nWord);
					UnicodeEncoding uni = new UnicodeEncoding();
					// GetBytes emits no byte-order mark, so word i is built from bytes 2i and 2i+1
					// of the encoded text.
					UnicodeBytes = uni.GetBytes(Data);

					for (int i = 0; i <= nWord - 1; i++)
					{
						Words[i] = System.BitConverter.ToUInt16(UnicodeBytes, i * 2);
					}
				}

				return Words;
			}
			catch
			{
				return null;
			}
		}

		#endregion //Network

		#region GOF Standard Interface
		/// <summary>
		/// Initialises the common driver state, then builds the serial transport only for the URTBB
		/// friendly name. For any other name _serial and _master stay unset, so Connect and
		/// NetRequest depend on Init_URTBB having run.
		/// </summary>
		public override void Init(Node TheParent, NetConfig TheNetConfig)
		{
			// For sure we need to know our parent 
			InitBase(TheParent, TheNetConfig);

			// Check if need to specialization
			var friendlyName = TheNetConfig.Assembly.FriendlyName;
			if (friendlyName != "URTBB") return;

			Init_URTBB(TheNetConfig);
		}

		/// <summary>
		/// Sets this driver's default timeouts for short and long operations and creates the serial
		/// port and RTU master. It must run before Connect, which renames and opens _serial.
		/// </summary>
		private void Init_URTBB(NetConfig TheNetConfig)
		{
			// Adjust timeout because of the nature of the device
			_defaultShortOperation.Timeouts.ReadTimeoutMsecs			= 1000;	// Max time to wait for getting the last character from a response
			_defaultShortOperation.Timeouts.WriteTimeoutMsecs			= 1000;	// Max time to wait for the last character transmission
			_defaultShortOperation.Timeouts.Retry						= 0;	// No retries
			_defaultShortOperation.Timeouts.WriteCompleteMsecs			= 0;	// 0 = No waiting 
			// Interval for the default operations. NetRequest restarts _tmrBetweenRequests with
			// the value from each command's own timeouts.
			_defaultShortOperation.Timeouts.BetweenRequestsMsecs		= 200;

			_defaultLongOperation.Timeouts.ReadTimeoutMsecs				= 1000;	// Max time to wait for getting the last character from a response
			_defaultLongOperation.Timeouts.WriteTimeoutMsecs			= 1000;	// Max time to wait for the last character transmission
			_defaultLongOperation.Timeouts.Retry						= 0;	// No retries
			_defaultLongOperation.Timeouts.WriteCompleteMsecs			= 0;	// 0 = No waiting
			_defaultLongOperation.Timeouts.BetweenRequestsMsecs			= 200;

			//New SERIAL port with specific settings
			COMMSettings cs = new COMMSettings(TheNetConfig.Port.Settings);
			// Line settings come from the configuration's port settings. The port name is left for
			// Connect to assign.
			_serial = new System.IO.Ports.SerialPort();
			_serial.BaudRate = cs.BaudRate;
			_serial.DataBits = cs.DataBits;
			// Parity is cast straight from the settings value, so its numbers must line up with
			// System.IO.Ports.Parity: None 0, Odd 1, Even 2, Mark 3, Space 4.
			_serial.Parity = (System.IO.Ports.Parity)cs.Parity;
			_serial.StopBits = cs.StopBits;

			// CreateRtu binds the master to this port object, so later changes to its name and
			// timeouts apply to the same master.
			_master = ModbusSerialMaster.CreateRtu(this._serial);

			// Starting the timer with 1 ms lets the first fallback read go ahead almost at once
			// instead of waiting a full interval.
			_tmrBetweenRequests.Start(1);
		}

		/// <summary>
		/// Called when the node ends. It closes the port through Disconnect, which records a close
		/// failure instead of throwing.
		/// </summary>
		protected override void Terminate()
		{
			// Demand to disconnect
			Disconnect();
		}

		/// <summary>
		/// Same byte layout as ConvertDWord2Single, with Data1 as the low word. The fallback reads
		/// pass the second register as Data1.
		/// </summary>
		protected float ConvertiDWord2Single(ushort Data1, ushort Data2)
		{
			byte[] BytesArray1 = BitConverter.GetBytes(Data1);
			byte[] BytesArray2 = BitConverter.GetBytes(Data2);
			byte[] BytesArray = new byte[4];
			float ByteSingle;

			for (int i = 0; i <= 2 - 1; i++)
			{
				BytesArray[i] = BytesArray1[i];
				BytesArray[i + 2] = BytesArray2[i];
			}

			ByteSingle = BitConverter.ToSingle(BytesArray, 0);
			return ByteSingle;
		}

		/// <summary>
		/// Appends text to a per-node log file only when Log is set. The file sits in the assembly
		/// directory and is named after the parent's address with à, colon and slash replaced, so
		/// "COM3:1/2" becomes COM3-1$2.txt.
		/// </summary>
		protected void LogWithTimeStamp(string text)
		{
			if (Log)
			{
				string backConvertedFilePath = GlobalFunctions.GetAssemblyDirectory() + "\\" + this._parent.Address.Replace("à", "_").Replace(":", "-").Replace("/", "$") + ".txt";
				GlobalFunctions.LogWithSizeControlTimeCR(backConvertedFilePath, text);
			}
		}

		/// <summary>
		/// Appends a time-stamped line to NsTrace\NetScanLog.txt under the application base
		/// directory while isTraceForNetScan is true. Once the file exists, I/O failures are
		/// swallowed. The directory and first-file creation steps are outside any try, so errors
		/// there reach the caller.
		/// </summary>
		private void TraceNetScanWithTimeStamp(string textToTrace) 
		{
			if (this.isTraceForNetScan == true)
			{
				System.IO.StreamWriter sw = null;
				System.IO.FileStream lockStream = null;

				// Create folder
				if (!System.IO.Directory.Exists(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace"))
					System.IO.Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace");

				// The first call creates the file and writes the line with a StreamWriter. Later
				// calls take the append path below.
				if (!System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog.txt"))
				{
					sw = System.IO.File.CreateText(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog.txt");
					sw.WriteLine(System.DateTime.Now + " - " + textToTrace);
					sw.Close();
					sw = null;
				}
				else
				{
					try
					{
						System.IO.FileInfo fi = new System.IO.FileInfo(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog.txt");
						// If another handle has the file open, this message is dropped rather than
						// waited for.
						if (IsFileLocked(fi) == true)
						{
							fi = null;
							return;
						}
						// Once the log exceeds 19532000 bytes it is rotated: any previous
						// NetScanLog_old.txt is deleted and the current file is renamed to it. The
						// message that triggered the rotation is not written, and the next call
						// recreates the file.
						if (fi.Length > 19532000)
						{
							try
							{
								if (System.IO.File.Exists(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog_old.txt"))
									System.IO.File.Delete(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog_old.txt");
							}
							catch
							{ fi = null; return; }
							try
							{
								System.IO.File.Move(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog.txt", AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog_old.txt");
							}
							catch
							{ fi = null; return; }
							fi = null;
							return;
						}
						fi = null;

						// FileMode.Append positions the stream at the end of the existing file.
						lockStream = new System.IO.FileStream(AppDomain.CurrentDomain.BaseDirectory + "\\NsTrace\\NetScanLog.txt", System.IO.FileMode.Append);
						try
						{
							try
							{
								// Unlock and Lock cover the current file length. Failures of
								// either are ignored, so the write goes ahead even without a
								// region lock.
								lockStream.Unlock(0, lockStream.Length);
							}
							catch
							{
							}
						}
						finally
						{
						}

						try
						{
							try
							{
								try
								{
									lockStream.Lock(0, lockStream.Length);
								}
								catch
								{
								}
							}
							finally
							{
							}

							// Each line is the local DateTime.Now text, a dash and the message,
							// written as UTF-8. GetBytes does not add a byte-order mark.
							string dataToWrite = System.DateTime.Now.ToString() + " - " + textToTrace + Environment.NewLine;
							byte[] utf8String = new System.Text.UTF8Encoding(true).GetBytes(dataToWrite);
							lockStream.Write(utf8String, 0, utf8String.Length);
						}
						catch
						{
						}
						finally
						{
						}

						try
						{
							try
							{
								// Closing the stream also releases any region lock taken above.
								lockStream.Close();
							}
							catch
							{
							}
						}
						finally
						{
						}

						lockStream = null;
					}
					catch
					{
						// If anything earlier in the append path throws, the stream is closed if
						// it was opened. With a null lockStream the Close call throws inside the
						// inner try and is ignored.
						try
						{
							try
							{
								lockStream.Close();
							}
							catch
							{
							}
						}
						finally
						{
						}
						lockStream = null;
					}
				}
			}
		}

		/// <summary>
		/// Returns true when the file cannot be opened exclusively, whether another handle holds it
		/// or the file no longer exists, since FileNotFoundException is an IOException. Other
		/// exceptions, such as an access denial, propagate to the caller.
		/// </summary>
		private static bool IsFileLocked(System.IO.FileInfo file)
		{
			try
			{
				// FileShare.None makes the open fail while any other handle is open on the file,
				// and the stream is closed at once when it succeeds.
				using (System.IO.FileStream stream = file.Open(System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None))
				{
					stream.Close();
				}
			}
			catch (IOException)
			{
				//the file is unavailable because it is:
				//still being written to
				//or being processed by another thread
				//or does not exist (has already been processed)
				return true;
			}

			//file is not locked
			return false;
		}
#endregion		
	}

}
