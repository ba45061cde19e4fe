/*
 * Runs a device discovery scan on a background task. StartScan checks the public configuration
 * fields, builds a NetConfig and a ScanSettings for the chosen device family, and hands them to an
 * EmbeddedCommandTask whose DoWork, Progress and Complete callbacks are ScanTaskDoWork,
 * ScanTaskProgress and ScanTaskComplete. ScanTaskDoWork probes addresses, IP addresses or a single
 * serial setting, depending on family and port. For each probe it reads one identifying variable
 * through a new Nodes container and turns every successful reply into a display name and a
 * VarAddress, using ModelDecoding, ModelDecodingLoRa or inline switches. Results, status text,
 * progress and completion go out only through the public events. The _scanning and _stoppingScan
 * flags are shared by StartScan, StopScan and ScanTaskComplete to toggle and guard the scan.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.IO.Ports;
using System.Threading;
using CALRAVEL.Vars;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Drivers;
using ZabutLegacy.Calcara;
using ZabutLegacy.Castiddana;


namespace CALRAVEL.NetScanLibrary
{
	/// <summary>
	/// Keeps the scan configuration in public fields, which StartScan and ScanTaskDoWork read.
	/// _scanning tracks the one background scan an instance runs at a time.
	/// </summary>
	public class Scan
	{
		/// <summary>
		/// These are the device families a scan can target. StartScan maps five of them to a
		/// wrapper assembly. It rejects NONE with its own message, and C901_ASCII and C901 by
		/// throwing in the default case of its assembly switch.
		/// </summary>
		public enum DEVTYPE_ENUM
		{
			NONE,
			SMART1_WIRED,
			SMART1_TCP,
			C901_ASCII,
			C901,
			C308,
			SMART1_HTTP,
			SMART1_MODBUS
		}
		public delegate void InfoTextHandler (string text);

        public delegate void ScanCompleteHandler();

        /// <summary>
        /// friendlyModel is the display name chosen by the decoders and deviceAddress is the probed
        /// address (the serial number for HTTP entries). sr carries the VarAddress, retry and
        /// timeout needed to reach the found device.
        /// </summary>
        public delegate void AddScanResultHandler(string friendlyModel, string deviceAddress, ScanResults sr);

        public delegate void LabelStatusHandler(string text);

        /// <summary>
        /// Receives the task's ProgressCountLow, ProgressCountHigh and PercentComplete values, each
        /// cast to int, from ScanTaskProgress.
        /// </summary>
        public delegate void ProgressBarHandler(int minimum, int maximum, int value);

        /// <summary>
        /// Raised through RaiseScanComplete when the task completes, unless _unloading is set.
        /// </summary>
        public event ScanCompleteHandler ScanComplete;

        public event InfoTextHandler InfoText;

        /// <summary>
        /// Invoked directly from the task callbacks, so a subscriber has to be attached before
        /// StartScan; without one the invocation throws and the scan ends in the error path.
        /// </summary>
        public event AddScanResultHandler AddScanResult;

        /// <summary>
        /// Receives "Ready" at the end of every ScanTaskDoWork run, on the error path as well.
        /// </summary>
        public event LabelStatusHandler  LabelStatus;

        public event ProgressBarHandler ProgressBar;

		/// <summary>
		/// Starts scanning for the selected device type in a background task,
		/// or stops the scan that is already running.
		/// </summary>
		/// <returns>
		///  true if scanning started (or was stopped) successfully, or
		///  false if it did not; the reason is stored in myEx.
		/// </returns>
		public bool StartScan()
		{
			// This returns false without setting myEx, so myEx still holds whatever an earlier
			// call left there. Refusing while _stoppingScan is set means no new task can start
			// until ScanTaskComplete of the cancelled one has cleared the flag.
			if (_unloading || _stoppingScan)
				return false;

			if (deviceType == DEVTYPE_ENUM.NONE)
			{
				myEx = new Exception("Select a Device Type");
				return false;
			}

			try
			{
				// The same call toggles. With no scan running it builds and starts one; otherwise
				// it cancels the running task.
				if (!_scanning)
				{
					NetConfig nc = new NetConfig();
										   
					// An empty filePath falls back to the current working directory with a
					// trailing backslash appended. A non-empty filePath is used exactly as given.
					if (filePath == String.Empty)
					{
						nc.Assembly.FilePath = Directory.GetCurrentDirectory() + "\\";
					}
					else
					{
						nc.Assembly.FilePath = filePath;
					}
					

					//Now settings idle parameters for fastest possible scan
					nc.Idle.IdleAfterErrorSecs  = 0;
					nc.Idle.IdleSecs = 0;
					nc.Idle.Allowed = false;


					// Picks the wrapper assembly file for the family. C901 and C901_ASCII reach
					// the default and throw; the catch below turns that into a false return with
					// the message in myEx.
					switch (deviceType)
					{
					
						case DEVTYPE_ENUM.SMART1_WIRED:
							nc.Assembly.FileName = "CALRAVEL.Smart1.Wired.WrapperLib.dll";
							break;
						case DEVTYPE_ENUM.C308:
							nc.Assembly.FileName = "CALRAVEL.C308.WrapperLib.dll";
							break;
						case DEVTYPE_ENUM.SMART1_TCP:
							nc.Assembly.FileName = "CALRAVEL.Smart1.TCP.WrapperLib.dll";
							break;
						case DEVTYPE_ENUM.SMART1_HTTP:
							nc.Assembly.FileName = "CALRAVEL.Smart1.HTTP.WrapperLib.dll";
							break;
						case DEVTYPE_ENUM.SMART1_MODBUS:
							nc.Assembly.FileName = "CALRAVEL.Smart1.Modbus.WrapperLib.dll";
							break;

						default:
							throw new System.Exception("Feature not implemented");
					}



					nc.Port.Type = portType;					
					// Asymmetric serial and RS-485 ports need a named port, so a blank or
					// whitespace-only address throws. TCP/IP addresses are not checked here.
					if (portType == PORT_TYPE.ASYMETRIC_SERIAL_PORT || portType == PORT_TYPE.RS485_PORT)
					{						
						if (address.Trim() == String.Empty)
						{
							throw new System.Exception("Please, select a serial port.");
						}
					}
					nc.Port.Address = address;

					// The baud rate is stored as decimal text, e.g. 9600 becomes "9600".
					// ScanTaskDoWork parses it back with int.TryParse in its serial and Modbus
					// paths.
					nc.Port.Settings = baudRate.ToString();
					nc.Simulating = demoMode;

					// simulatingSettings is only copied in demo mode and is ignored otherwise.
					if (demoMode)
					{
						nc.SimulatingSettings = simulatingSettings;
					}
				    
					// ScanTaskDoWork later reads the port type, port settings, assembly and
					// simulation values back through ss.TheVarAddress.NetConfig.
					ScanSettings ss = new ScanSettings(nc);
					ss.FromAddress = this.fromAddress;
					ss.ToAddress = this.toAddress;
					ss.Retry = this.retry;

					// Only TCP/IP scans carry the base IP. For example, with baseIP "192.168.1"
					// the SMART1_TCP loop probes "192.168.1.<address>".
					if (portType == PORT_TYPE.TCPIP_PORT)
					{
						ss.BaseIPAddress = this.baseIP;
					}
					// Non-positive retry and timeout fall back to 3 tries and 1000 ms. The field
					// defaults (retry 1, timeout 3000) are positive and pass through unchanged.
					if(ss.Retry <= 0)
					{
						ss.Retry = 3;
					}

					ss.Timeout = this.timeout;
					if(ss.Timeout <= 0)
					{
						ss.Timeout = 1000;
					}

					// A new task is created for every start. Its Command is kept in _scanCmd, and
					// the ScanSettings goes to Args[0], which is where ScanTaskDoWork reads it.
					_scanTask = new EmbeddedCommandTask();
					_scanCmd = _scanTask.Command;
					_scanTask.Command.Args.Add(ss);
					_scanTask.DoWork += new d_TaskDoWork(this.ScanTaskDoWork);
					_scanTask.Progress += new d_TaskProgress(this.ScanTaskProgress);
					_scanTask.Complete += new d_TaskComplete(this.ScanTaskComplete);
					// _scanning is set before RunAsync, so a completion callback that fires at
					// once still clears it afterwards instead of being overwritten.
					_scanning = true;
					_scanTask.RunAsync();
				}
				else
				{
					// _stoppingScan stays true until ScanTaskComplete runs, and StartScan returns
					// false until then. _scanning drops at once, so the next successful call
					// starts a new scan.
					_stoppingScan = true;

					_scanTask.Cancel();

					_scanning = false;
				}
				// true means either a scan was started or a running one was asked to cancel; the
				// caller tells them apart by what it asked for.
				return true;
			}
			catch (Exception ex)
			{
				myEx = ex;
				return false;
			}
		}


		/// <summary>
		/// Stopping only ever stops, never starts. Cancel is called on whatever task exists, even
		/// one that has already finished, and _scanning is cleared in every case.
		/// </summary>
		public void StopScan()
		{
			// Only a running scan's completion clears the stop flag.
			if (_scanning)
				_stoppingScan = true;
			// A null _scanTask means no scan has been started on this instance yet.
			if(_scanTask != null)
			{
				_scanTask.Cancel();
			}
			_scanning = false;
		}


		//--------------------------------------------------------------------------
		private void ScanTaskDoWork(TaskCommandEventArgs args, ref bool success)
		{
			// nodes is replaced before every probe: each attempt takes the previous container
			// offline, disposes it and builds a new one, so every probe starts from a fresh Nodes.
			// If the address range is empty, this first container is never used and the finally
			// block disposes it.
			Nodes.Nodes nodes = new Nodes.Nodes();
            try
            {
				// success starts true and only the catch sets it false. A probe that gets no reply
				// is not an error; the loop just moves on.
				success = true;

				//effettuo la scansione
				DEVTYPE_ENUM deviceType = this.deviceType;

				TaskAsyncResult ar = null;

				TimerTimeout readTimeout = new TimerTimeout();

                // This is the ScanSettings StartScan placed at Args[0]. Its TheVarAddress is
                // changed in place for each probe, so values set for one probe carry over to the
                // next unless overwritten.
                ScanSettings ss = (ScanSettings)args.Command.Args[0];

				if (deviceType == DEVTYPE_ENUM.SMART1_MODBUS)
				{
					readTimeout.SetEx(1000, true);
				}
				else
				{
					readTimeout.SetEx(5000, true);
				}


				// Each branch that uses this list adds exactly one COMMSettings, built from the
				// configured baud rate or 2400 for C308. The inner foreach loops therefore run at
				// most once per address.
				List<COMMSettings> commSettingsList = new List<COMMSettings>();

				// {0} is always the timestamp. The branches below replace or extend this text so
				// that {1} and {2} match the arguments they pass.
				string infotext = "{0} Scanning at baudrate {1}";
				switch (deviceType)
				{
					case DEVTYPE_ENUM.SMART1_WIRED:

						// SMART1_WIRED splits on port type. TCP/IP probes node addresses over one
						// IP endpoint, an asymmetric serial port probes once without any address
						// loop, and every other port type probes each address from FromAddress to
						// ToAddress.
						if (ss.TheVarAddress.NetConfig.Port.Type == PORT_TYPE.TCPIP_PORT)
						{
							infotext = "{0} Scanning at IP {1}, address {2}";

							// Reports FromAddress once before the loop, so the bar shows the
							// starting position before the first probe.
							args.Command.Progress(new TaskProgressEventArgs("progress", ss.FromAddress, ss.FromAddress, ss.ToAddress));
							for (int addressNode = ss.FromAddress; addressNode <= ss.ToAddress; addressNode++)
							{
								args.Command.Progress(new TaskProgressEventArgs("progress", addressNode, ss.FromAddress, ss.ToAddress));

								Var var = null;

								// The previous container is disposed before the cancel check. A
								// cancelled scan therefore leaves nodes null, and the finally
								// block has nothing left to dispose.
								nodes.Online = false;
								nodes.Dispose();
								nodes = null;

								// WaitOne(0) polls the cancel handle without blocking. A set
								// handle ends the whole address loop, not only this address.
								if (args.Command.Cancel.WaitOne(0, false))
								{
									break;
								}
								nodes = new Nodes.Nodes();
								nodes.Online = true;

								SetInfoText(String.Format(infotext, DateTime.Now.ToString(), ss.BaseIPAddress, addressNode));
								NetConfig nc = ss.TheVarAddress.NetConfig;
								nc.Port.Address = ss.BaseIPAddress + ":1001";
								ss.TheVarAddress.NetConfigWOSFA = nc;
								ss.TheVarAddress.DeviceAddress = addressNode.ToString();

								// The Var is built from the current TheVarAddress, which is passed
								// by ref so that Add may update it.
								var = nodes.Add ( ref ss.TheVarAddress );
								var.Interval = 1;

								var.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
								var.ProtocolConfig.Timeouts.Retry = ss.Retry;
								
								// Three Parent hops up reach the object that holds the Driver. The
								// driver's IsAlsoServer is always set to the opposite of
								// IsNetScan.
								var.VarMon = VAR_MON.NOT_POLLED;
								var.Parent.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;
								ArrayList readArgs = new ArrayList();


								// Read starts asynchronously and WaitForComplete blocks until it
								// finishes, so probes run strictly one after another.
								ar = var.Read(readArgs);


								TaskAsyncResult.WaitForComplete(ar);

								// A null result or a failed read means nothing answered. The loop
								// sleeps WaitBetweenDifferentBaudRateMsecs and moves to the next
								// address; any successful read is treated as a found device.
								if (ar == null || ar.Success == false)
								{
									System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
									continue;
								}

								// The reply is trimmed and everything from the first NUL on is
								// dropped, e.g. "C116" followed by NUL padding reaches the decoder
								// as "C116". When the NUL search returns 0, nothing is cut.
								string model = var.Value.ToString().Trim();
								int index = model.IndexOf("\0");
								if (index > 0)
								{
									model = model.Substring(0, index);
								}

								// The result gets its own NetConfig, copied from the scan's but
								// with idle allowed and 5 seconds for IdleSecs and
								// IdleAfterErrorSecs, instead of the zero-idle values StartScan
								// used for scanning.
								NetConfig netconfig = new NetConfig();
								netconfig.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
								netconfig.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
								netconfig.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
								netconfig.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
								netconfig.Idle.IdleAfterErrorSecs = 5;
								netconfig.Idle.Allowed = true;
								netconfig.Idle.IdleSecs = 5;
								netconfig.Simulating = ss.TheVarAddress.NetConfig.Simulating;
								netconfig.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
								VarAddress va = new VarAddress();
								va.NetConfigWOSFA = netconfig;

								string ArrayModelString = String.Empty;

								// ModelDecoding fills in the display name and the model and ID
								// fields of va. An unknown model still produces a reported result,
								// with DM_UNKNOWN.
								ModelDecoding(model, ref ArrayModelString, ref va);

								// This is set after ModelDecoding, which never touches
								// DeviceAddress, so the result keeps the node number that was
								// probed.
								va.DeviceAddress = addressNode.ToString();

								AddScanResult.Invoke(ArrayModelString, var.Address.DeviceAddress, new ScanResults(va, ss.Retry, ss.Timeout));

								Console.WriteLine("OK device: " + var.Address.DeviceAddress + " " + var.Value);


							}
						}
						else if (ss.TheVarAddress.NetConfig.Port.Type == PORT_TYPE.ASYMETRIC_SERIAL_PORT)
						{
							// This path has no address loop, so it reports the fixed values 50, 1
							// and 100 once.
							args.Command.Progress(new TaskProgressEventArgs("progress", 50, 1, 100));
							// 4800 is only the starting value, because int.TryParse always
							// overwrites its out argument. "9600" gives 9600, but text that does
							// not parse gives 0.
							int baudRate = 4800;
							int.TryParse(ss.TheVarAddress.NetConfig.Port.Settings, out baudRate);

							commSettingsList.Add(new COMMSettings(baudRate, 8, Parity.None, StopBits.One));

							// Runs once for the single setting. A successful read reports and
							// breaks; a failed one sleeps and ends the loop.
							foreach (COMMSettings cs in commSettingsList)
							{
								Var var = null;

								nodes.Online = false;
								nodes.Dispose();
								nodes = null;
								// This path and the C308 path force a garbage collection between
								// disposing the old container and creating the new one.
								System.GC.Collect();

								if (args.Command.Cancel.WaitOne(0, false))
								{
									break;
								}



								nodes = new Nodes.Nodes();
								nodes.Online = true;

								SetInfoText(DateTime.Now.ToString() + " Scanning at baudrate: " + cs.BaudRate);
								NetConfig netconfig = ss.TheVarAddress.NetConfig;
								// cs.ToString() replaces the plain baud text from StartScan with
								// the COMMSettings text form. The NetConfig is then assigned back
								// through NetConfig rather than NetConfigWOSFA.
								netconfig.Port.Settings = cs.ToString();
								ss.TheVarAddress.NetConfig = netconfig;
								var = nodes.Add(ref ss.TheVarAddress);
								// This 3 is overwritten two statements later by ss.Retry, so the
								// scan setting is what takes effect.
								var.ProtocolConfig.Timeouts.Retry = 3;

								var.Interval = 1;

								var.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
								var.ProtocolConfig.Timeouts.Retry = ss.Retry;
								
								var.VarMon = VAR_MON.NOT_POLLED;
								var.Parent.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;
								ArrayList readArgs = new ArrayList();
								ar = var.Read(readArgs);
								TaskAsyncResult.WaitForComplete(ar);

								if (ar == null || ar.Success == false)
								{
									System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
									continue;
								}

								string ArrayModelString = String.Empty;
								string smart1Model = var.Value.ToString().Trim();
								int index = smart1Model.IndexOf("\0");
								if (index > 0)
								{
									smart1Model = smart1Model.Substring(0, index);
								}

							    // netconfig now points to a new object, so the C312 edits below
							    // change only the result's configuration, not the scan's.
							    netconfig= new NetConfig();
								netconfig.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
								netconfig.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
								netconfig.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
								netconfig.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
								netconfig.Idle.IdleAfterErrorSecs = 5;
								netconfig.Idle.Allowed = true;
								netconfig.Idle.IdleSecs = 5;
								netconfig.Simulating = ss.TheVarAddress.NetConfig.Simulating;
								netconfig.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
								VarAddress va = new VarAddress();

								va.NetConfigWOSFA = netconfig;

								// Unlike ModelDecoding, known models here set DeviceAddressWOSFA
								// to "0". The first five cases set ID rather than IDWOSFA, and the
								// default sets DeviceModel rather than DeviceModelWOSFA.
								switch (smart1Model)
								{
									case "RT":
										ArrayModelString = "Smart1 URT Probe";
										va.DeviceModelWOSFA = "DM_URT_232";
										va.DeviceAddressWOSFA = "0";
										va.ID = "VAR_URT_TEMPERATURE";
										break;

									case "C116":
										ArrayModelString = "Smart1 C116 Pressure Transmitter";
										va.DeviceModelWOSFA = "DM_C116_232";
										va.DeviceAddressWOSFA = "0";							
										va.ID = "VAR_PRESSURE";							
										break;

									case "C825":
										ArrayModelString = "Smart1 C825/C826 Transmitter";
										va.DeviceModelWOSFA = "DM_C825";
										va.DeviceAddressWOSFA = "0";							
										va.ID = "VAR_REALTIME_PARAMS";							
										break;

									case "C309":
										ArrayModelString = "Smart1 C309 Datalogger";
										va.DeviceModelWOSFA = "DM_C309";
										va.DeviceAddressWOSFA = "0";							
										va.ID = "VAR_SETUP_PARAMS";							
										break;

									case "C306":
										ArrayModelString = "Smart1 C306 Datalogger";
										va.DeviceModelWOSFA = "DM_C306";
										va.DeviceAddressWOSFA = "0";							
										va.ID = "VAR_SETUP_PARAMS";							
										break;

									case "C312":
										ArrayModelString = "Smart1 C312";
										va.DeviceModelWOSFA = "DM_C312";
										va.DeviceAddressWOSFA = "0";							
										va.IDWOSFA = "VAR_DL_TIME";		
										// C312 and C312RT results keep idle off, and the changed
										// netconfig is assigned to va again after the edit.
										netconfig.Idle.Allowed = false;
										va.NetConfigWOSFA = netconfig;
										break;

									case "C312RT":
										ArrayModelString = "Smart1 C312 Radio Test";
										va.DeviceModelWOSFA = "DM_C312_RADIO_TEST";
										va.DeviceAddressWOSFA = "0";							
										va.IDWOSFA = "VAR_DL_TIME";	
										netconfig.Idle.Allowed = false;
										va.NetConfigWOSFA = netconfig;
										break;

									case "C118":
										ArrayModelString = "Smart1 C118";
										va.DeviceModelWOSFA = "DM_C118";
										va.DeviceAddressWOSFA = "0";							
										va.IDWOSFA = "VAR_SYSTEM_INFO";	
										break;	

									default:
										ArrayModelString = "Unknown Smart1 Model";
										va.DeviceModel = "DM_UNKNOWN";
										break;
								}

								AddScanResult.Invoke(ArrayModelString, var.Address.DeviceAddress, new ScanResults(va, ss.Retry, ss.Timeout));


								Console.WriteLine("OK device: " + var.Address.DeviceAddress + " " + var.Value);

								break; //no more comm->break

							}
						}
						else
						{
							// Ports other than TCP/IP and asymmetric serial add the address to the
							// status text, giving e.g. "<time> Scanning at baudrate 9600, address
							// 7".
							infotext = infotext + ", address {2}";

							// As above, Settings that do not parse leave 0 here, not 9600.
							int baudRate = 9600;
							int.TryParse(ss.TheVarAddress.NetConfig.Port.Settings, out baudRate);

							commSettingsList.Add(new COMMSettings(baudRate, 8, Parity.None, StopBits.One));

							args.Command.Progress ( new TaskProgressEventArgs ( "progress", ss.FromAddress, ss.FromAddress, ss.ToAddress ) );
							for ( int addressNode = ss.FromAddress; addressNode <= ss.ToAddress; addressNode++ )
							{
								args.Command.Progress ( new TaskProgressEventArgs ( "progress", addressNode, ss.FromAddress, ss.ToAddress ) );
								
								// A successful read reports the device and breaks, so no further
								// settings are tried for this address.
								foreach ( COMMSettings cs in commSettingsList )
								{
									Var var = null;

									nodes.Online = false;
									nodes.Dispose();
									nodes = null;

									if (args.Command.Cancel.WaitOne(0, false))
									{
										break;
									}										
									nodes = new Nodes.Nodes();
									nodes.Online = true;

									
									SetInfoText(String.Format(infotext, DateTime.Now.ToString(), cs.BaudRate, addressNode));
									NetConfig netconfig = ss.TheVarAddress.NetConfig;
									netconfig.Port.Settings = cs.ToString();									
									// The port settings and DeviceAddress are written to the
									// shared TheVarAddress before Add, so the new Var targets node
									// addressNode at this setting.
									ss.TheVarAddress.NetConfigWOSFA = netconfig;

									ss.TheVarAddress.DeviceAddress = addressNode.ToString();

									var = nodes.Add(ref ss.TheVarAddress);


									var.Interval = 1;

									var.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
									var.ProtocolConfig.Timeouts.Retry = ss.Retry;
									
									var.VarMon = VAR_MON.NOT_POLLED;
									var.Parent.IsNetScan = IsNetScan;
									var.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
									var.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;
									ArrayList readArgs = new ArrayList();

									ar = var.Read(readArgs);

									TaskAsyncResult.WaitForComplete(ar);

									if (ar == null || ar.Success == false)
									{
										System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
										continue;
									}

									string model = var.Value.ToString().Trim();
									int index = model.IndexOf("\0");
									if (index > 0)
									{
										model = model.Substring(0, index);
									}

									NetConfig netconfig2 = new NetConfig();
									netconfig2.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
									netconfig2.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
									netconfig2.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
									netconfig2.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
									netconfig2.Port.Settings = ss.TheVarAddress.NetConfig.Port.Settings;

									// C312, C312RT and C309 results keep idle off with zero times;
									// every other model gets the 5-second idle used elsewhere.
									// Port.Settings is copied, so the result keeps the setting
									// that answered.
									if (model == "C312" || model == "C312RT" || model == "C309")
									{
										netconfig2.Idle.IdleAfterErrorSecs = 0;
										netconfig2.Idle.IdleSecs = 0;
										netconfig2.Idle.Allowed = false;
									}
									else
									{
										netconfig2.Idle.IdleAfterErrorSecs = 5;
										netconfig2.Idle.Allowed = true;
										netconfig2.Idle.IdleSecs = 5;
									}

									netconfig2.Simulating = ss.TheVarAddress.NetConfig.Simulating;
									netconfig2.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
									VarAddress va = new VarAddress();
									va.NetConfigWOSFA = netconfig2;

									string ArrayModelString = String.Empty;
								
									ModelDecoding(model, ref ArrayModelString, ref va);

									va.DeviceAddress = addressNode.ToString();

									AddScanResult.Invoke(ArrayModelString, var.Address.DeviceAddress, new ScanResults(va, ss.Retry, ss.Timeout));

									Console.WriteLine("OK device: " + var.Address.DeviceAddress + " " + var.Value);

									break; //no more comm->break													

								}
							}
						}

						break;

					// C308 has no address loop. It makes one probe at a fixed 2400 baud with 8
					// data bits, no parity and one stop bit, reading the serial number, which
					// becomes the device address, plus a second variable for the model.
					case DEVTYPE_ENUM.C308:
						args.Command.Progress(new TaskProgressEventArgs("progress", 50, 1, 100));

						commSettingsList.Add(new COMMSettings(2400, 8, Parity.None, StopBits.One));

						{
							Var var = null;
							Var varModel = null;

							nodes.Online = false;
							nodes.Dispose();
							nodes = null;
							System.GC.Collect();

							// The probe runs only if no cancel is pending. A failed read uses
							// break, which leaves this switch case, so nothing is reported.
							if (!args.Command.Cancel.WaitOne(0, false))
							{


								nodes = new Nodes.Nodes();
								nodes.Online = true;

								NetConfig netconfig = ss.TheVarAddress.NetConfig;
								netconfig.Port.Settings = commSettingsList[0].ToString();
								ss.TheVarAddress.NetConfigWOSFA = netconfig;
								
								// The first contact uses DeviceAddressWOSFA "0" and DM_UNKNOWN.
								// The device's own address is taken from the serial number read
								// back.
								ss.TheVarAddress.DeviceAddressWOSFA = "0";
								ss.TheVarAddress.DeviceModelWOSFA = "DM_UNKNOWN";
								ss.TheVarAddress.ID = "VAR_SERIAL_NUMBER";

								var = nodes.Add ( ref ss.TheVarAddress );

								// The same TheVarAddress is reused with ID changed to VAR_MODEL to
								// add a second variable, and it keeps that ID after this case.
								ss.TheVarAddress.ID = "VAR_MODEL";
								varModel = nodes.Add(ref ss.TheVarAddress);

								var.ProtocolConfig.Timeouts.Retry = 3;

								var.Interval = 1;

								var.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
								var.ProtocolConfig.Timeouts.Retry = ss.Retry;
								
								var.VarMon = VAR_MON.NOT_POLLED;
								var.Parent.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;
								ArrayList readArgs = new ArrayList();

								// Only the serial-number variable is read explicitly here.
								ar = var.Read(readArgs);
								
								TaskAsyncResult.WaitForComplete(ar);

								if (ar == null || ar.Success == false)
								{
									System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
									break;
								}

								string ArrayModelString = String.Empty;
								string deviceAddress = var.Value.ToString().Trim();
								// model is neither trimmed nor cut at NUL, so it must equal "Temp"
								// or "Temp 1F" exactly to be recognised.
								string model = varModel.Value.ToString();

								NetConfig netconfig2 = new NetConfig();
								netconfig2.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
								netconfig2.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
								netconfig2.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
								netconfig2.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
								netconfig2.Idle.IdleAfterErrorSecs = 5;
								netconfig2.Idle.Allowed = true;
								netconfig2.Idle.IdleSecs = 5;
								netconfig2.Simulating = ss.TheVarAddress.NetConfig.Simulating;
								netconfig2.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
								VarAddress va = new VarAddress();
								va.NetConfigWOSFA = netconfig2;

								// Known C308 models take the serial number as their address. The
								// default case sets only DeviceModel, and va's address is not
								// assigned.
								switch (model)
								{
									case "Temp":
										ArrayModelString = "C308 Temp Datalogger";
										va.DeviceModelWOSFA = "DM_C308_B21";
										va.DeviceAddressWOSFA = deviceAddress;
										va.ID = "VAR_SETUP_PARAMS";
										break;
									case "Temp 1F":
										ArrayModelString = "C308 Temp 1F Datalogger";
										va.DeviceModelWOSFA = "DM_C308_B22";
										va.DeviceAddressWOSFA = deviceAddress;
										va.ID = "VAR_SETUP_PARAMS";
										break;
									default:
										ArrayModelString = "Unknown C308 Model";
										va.DeviceModel = "DM_UNKNOWN";
										break;
								}



								AddScanResult.Invoke(ArrayModelString, va.DeviceAddress, new ScanResults(va, ss.Retry, ss.Timeout));

								Console.WriteLine("OK device: " + va.DeviceAddress + " " + var.Value);
							}
						}

						break;

					case DEVTYPE_ENUM.SMART1_TCP:
						
						infotext = "{0} Scanning at address {1}";

						args.Command.Progress(new TaskProgressEventArgs("progress", ss.FromAddress, ss.FromAddress, ss.ToAddress));
						for (int addressNode = ss.FromAddress; addressNode <= ss.ToAddress; addressNode++)
						{
							args.Command.Progress ( new TaskProgressEventArgs ( "progress", addressNode, ss.FromAddress, ss.ToAddress ) );

							Var var = null;

							nodes.Online = false;
							nodes.Dispose();
							nodes = null;

							if (args.Command.Cancel.WaitOne(0, false))
							{
								break;
							}
							nodes = new Nodes.Nodes();
							nodes.Online = true;

							
							SetInfoText(String.Format(infotext, DateTime.Now.ToString(), addressNode));
							NetConfig nc = ss.TheVarAddress.NetConfig;
							nc.Port.Address = ss.BaseIPAddress + "." + addressNode.ToString() + ":1001";
							ss.TheVarAddress.NetConfigWOSFA = nc;
							ss.TheVarAddress.DeviceAddress = ss.BaseIPAddress + "." + addressNode.ToString();

							var = nodes.Add ( ref ss.TheVarAddress );

							var.Interval = 1;

							var.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
							var.ProtocolConfig.Timeouts.Retry = ss.Retry;
							
							var.VarMon = VAR_MON.NOT_POLLED;
							var.Parent.IsNetScan = IsNetScan;
							var.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
							var.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;

							ArrayList readArgs = new ArrayList();
							ar = var.Read(readArgs);


							TaskAsyncResult.WaitForComplete(ar);

							if (ar == null || ar.Success == false)
							{
								System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
								continue;
							}

							string model = var.Value.ToString().Trim();
							int index = model.IndexOf("\0");
							if (index > 0)
							{
								model = model.Substring(0, index);
							}

							// The result keeps the :1001 endpoint copied from the probe, except
							// for D9019, which changes it below.
							NetConfig netconfig2 = new NetConfig();
							netconfig2.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
							netconfig2.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
							netconfig2.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
							netconfig2.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
							netconfig2.Idle.IdleAfterErrorSecs = 5;
							netconfig2.Idle.Allowed = true;
							netconfig2.Idle.IdleSecs = 5;
							netconfig2.Simulating = ss.TheVarAddress.NetConfig.Simulating;
							netconfig2.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
							VarAddress va = new VarAddress();
							va.NetConfigWOSFA = netconfig2;


							string ArrayModelString = String.Empty;
							
							// Models map to DM values directly and no DeviceAddressWOSFA is set.
							// The unknown case keeps VAR_MODEL as the ID.
							switch (model)
							{
								case "WATCHDOG":
									ArrayModelString = "Smart1 WatchDog";
									va.DeviceModelWOSFA = "DM_WD";
									va.IDWOSFA = "VAR_DL_TIME";
									break;
								case "D9050":
									ArrayModelString = "Smart1 D9050";
									va.DeviceModelWOSFA = "DM_D9050";
									va.IDWOSFA = "VAR_DL_TIME";
									break;
								case "D9018":
									ArrayModelString = "Smart1 D9018";
									va.DeviceModelWOSFA = "DM_D9018";
									va.IDWOSFA = "VAR_SERIAL_NUMBER";
									break;
								case "PROBEETH":
									ArrayModelString = "Smart1 Probe Ethernet";
									va.DeviceModelWOSFA = "DM_PROBEETH";
									va.IDWOSFA = "VAR_DL_TIME";
									break;
								case "IMPCOUNT":
									ArrayModelString = "Smart1 C840 Pulse Counter";
									va.DeviceModelWOSFA = "DM_IMPCOUNT";
									va.IDWOSFA = "VAR_DL_TIME";
									break;

								case "METEODL":
									ArrayModelString = "Smart1 Centralina Meteo";
									va.DeviceModelWOSFA = "DM_METEO";
									va.IDWOSFA = "VAR_DL_TIME";
									break;

								case "D9019":
									ArrayModelString = "Smart1 D9019";
									va.DeviceModelWOSFA = "DM_D9019";
									va.IDWOSFA = "VAR_SETUP_PARAMS";
									// The D9019 device talks its file protocol, on that protocol's
									// default port (RalravikTCPD9019's constant).
									netconfig2.Port.Address = ss.BaseIPAddress + "." + addressNode.ToString() + ":7945";
									va.NetConfigWOSFA = netconfig2;
									break;

								default:
									ArrayModelString = "Unknown Smart1 Model";
									va.DeviceModelWOSFA = "DM_UNKNOWN";
									va.IDWOSFA = "VAR_MODEL";
									break;
							}

							// This uses the public baseIP field rather than ss.BaseIPAddress;
							// StartScan copies one into the other for TCP/IP ports.
							va.DeviceAddress = this.baseIP + "." + addressNode.ToString();


							AddScanResult.Invoke(ArrayModelString, var.Address.DeviceAddress, new ScanResults(va,ss.Retry, ss.Timeout));


							Console.WriteLine("OK device: " + var.Address.DeviceAddress + " " + var.Value);

						}

						break;

					// A single request goes to the gateway at BaseIPAddress. Its Value is cast to
					// a list of strings, and each entry is reported as a separate device.
					case DEVTYPE_ENUM.SMART1_HTTP:
						infotext = "{0} Scanning at address {1}";

						Var var2 = null;

						nodes.Online = false;
						nodes.Dispose();
						nodes = null;

						// A pending cancel here, or a failed read below, ends the case via break
						// with no result.
						if (args.Command.Cancel.WaitOne(0, false))
						{
							break;
						}
						nodes = new Nodes.Nodes();
						nodes.Online = true;

						
						SetInfoText(String.Format(infotext, DateTime.Now.ToString(), ss.BaseIPAddress));
						NetConfig nc2 = ss.TheVarAddress.NetConfig;
						nc2.Port.Address = ss.BaseIPAddress;
						ss.TheVarAddress.NetConfigWOSFA = nc2;
						ss.TheVarAddress.DeviceAddress = ss.BaseIPAddress;

						var2 = nodes.Add ( ref ss.TheVarAddress );

						var2.Interval = 1;

						var2.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
						var2.ProtocolConfig.Timeouts.Retry = ss.Retry;
						
						var2.VarMon = VAR_MON.NOT_POLLED;
						var2.Parent.IsNetScan = IsNetScan;
						var2.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
						var2.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;

						ArrayList httpReadArgs = new ArrayList();
						ar = var2.Read(httpReadArgs);


						TaskAsyncResult.WaitForComplete(ar);

						if (ar == null || ar.Success == false)
						{
							System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
							
							break;
						}


						// Each entry is expected as "type;;;serial[;;;addr1;addr2...]", e.g.
						// "RALRAVIK-T0;;;1234;;;1;2" gives type RALRAVIK-T0, serial 1234 and clients
						// "1" and "2". An entry with fewer than two parts throws and aborts the
						// scan.
						foreach (string s in (List<string>)var2.Value)
						{
							//This tcp-ip smart1 device exists

							string friendlyModel = "";
							NetConfig netconfig2 = new NetConfig();
							netconfig2.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
							netconfig2.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
							netconfig2.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
							netconfig2.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
							netconfig2.Idle.IdleAfterErrorSecs = 5;
							netconfig2.Idle.Allowed = true;
							netconfig2.Idle.IdleSecs = 5;
							netconfig2.Simulating = ss.TheVarAddress.NetConfig.Simulating;
							netconfig2.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
							VarAddress va = new VarAddress();
							va.NetConfigWOSFA = netconfig2;



							// RemoveEmptyEntries drops empty parts, so "A;;;;;;B" still splits
							// into the two parts "A" and "B".
							string[] Delimiters = { ";;;" };
							List<string> ArrayModel = s.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries).ToList();
							string deviceTypeName = ArrayModel[0];
							string serialNumber = ArrayModel[1];
							string deviceAddress = "";

							if (ArrayModel.Count > 2)
                            {
								deviceAddress = ArrayModel[2];
							}

							List<string> deviceAddressList = new List<string>();

							// Client addresses are split on single semicolons, so a third part
							// "1;2" gives "1" and "2". Without a third part the list stays empty.
							if (deviceAddress != "")
                            {
								deviceAddressList = deviceAddress.Split(";".ToCharArray()).ToList();
							}

							// Every branch uses the same generic DM model and only the display
							// name differs. An unrecognised type name is shown as it is.
							switch (deviceTypeName)
							{
								case "RALRAVIK-T0":
									friendlyModel = "Ralravik Bluetooth Temperature Sensor";
									va.DeviceModelWOSFA = "DM_SM1H_GENERIC_SMART1_HTTP_DEVICE";
									break;

								case "unknown":
									friendlyModel = "Unknown Smart1 HTTP Model";
									va.DeviceModelWOSFA = "DM_SM1H_GENERIC_SMART1_HTTP_DEVICE";
									break;
								default:
									friendlyModel = deviceTypeName;
									va.DeviceModelWOSFA = "DM_SM1H_GENERIC_SMART1_HTTP_DEVICE";
									break;
							}

							// The serial number serves both as the result's device address and as
							// the address passed to AddScanResult.
							va.DeviceAddress = serialNumber;

							//As ScanResults  paramether, i put deviceAddressList, a List(string) that contains the
							//device address of the Smart1 HTTP device. (example "1", "2", "3", ... ).
							//These abouve devices are clients of our Smart1 HTTP device that is the "gateway".
							//DeviceAddress of the "gateway" equals  ss.BaseIPAddress
							AddScanResult(friendlyModel, serialNumber, new ScanResults(va, ss.Retry, ss.Timeout, deviceAddressList));

							Console.WriteLine("OK device: " + var2.Address.DeviceAddress + " " + var2.Value);

						}

						break;

					// Each address is probed with the configured serial setting by reading a
					// hardware model variable. The work then passes to Urtbb_Devices or
					// Urtbb_LoRa_Devices for a second read that fixes the exact model.
					case DEVTYPE_ENUM.SMART1_MODBUS:					
						// The baud rate is still passed as {1}, but only the timestamp and {2},
						// the address, appear in the text.
						infotext = "{0} Scanning at address {2}";

						args.Command.Progress(new TaskProgressEventArgs("progress", ss.FromAddress, ss.FromAddress, ss.ToAddress));

						// As in the wired path, Settings that do not parse leave 0, not 9600.
						int modbusBaudRate = 9600;
						int.TryParse(ss.TheVarAddress.NetConfig.Port.Settings, out modbusBaudRate);

						commSettingsList.Add(new COMMSettings(modbusBaudRate, 8, Parity.None, StopBits.One));

						for (int addressNode = ss.FromAddress; addressNode <= ss.ToAddress; addressNode++)
						{												
							args.Command.Progress ( new TaskProgressEventArgs ( "progress", addressNode, ss.FromAddress, ss.ToAddress ) );

							foreach ( COMMSettings cs in commSettingsList )
							{
								Var var = null;
								Var varWithModel = null;
																				
								nodes.Online = false;
								nodes.Dispose();
								nodes = null;

								if (args.Command.Cancel.WaitOne(0, false))
								{
									break;
								}
								nodes = new Nodes.Nodes();
								nodes.Online = true;

								
								SetInfoText(String.Format(infotext, DateTime.Now.ToString(), cs.BaudRate, addressNode));
								NetConfig netconfig = ss.TheVarAddress.NetConfig;

								netconfig.Port.Settings = cs.ToString();								
								ss.TheVarAddress.NetConfigWOSFA = netconfig;

								ss.TheVarAddress.DeviceAddress = addressNode.ToString();

								//These setting (DM_URT, VAR_HW_MODEL) are a trick for read a no existing var and unsupported DM in WrapperLib, instead of return a bad
								//result in read the variable VAR_SERIAL_NUMBER (the Read() operation does not exist for the variable VAR_SERIAL_NUMBER.
								//This solution solve Netscanning for all Smart1 devices and not only for URT Bluetooth. (of course, subscription
								//for all old smart1 devices is not working because the var VAR_HW_MODEL does not exist)
								ss.TheVarAddress.DeviceModel = "DM_URT";
								ss.TheVarAddress.ID = "VAR_HW_MODEL";

								// Two variables are added from the shared TheVarAddress, first
								// with VAR_HW_MODEL and then with VAR_SENSOR_TYPE. TheVarAddress
								// ends with VAR_SENSOR_TYPE, and the next iteration resets it.
								var = nodes.Add ( ref ss.TheVarAddress );

								//This dummy read operation is needed for Bluetooth wireless communication error
								ss.TheVarAddress.ID = "VAR_SENSOR_TYPE";
								varWithModel = nodes.Add(ref ss.TheVarAddress);

								var.Interval = 1;

								var.ProtocolConfig.Timeouts.ReadTimeoutMsecs = ss.Timeout;
								var.ProtocolConfig.Timeouts.Retry = ss.Retry;
								
								var.VarMon = VAR_MON.NOT_POLLED;
								var.Parent.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsNetScan = IsNetScan;
								var.Parent.Parent.Parent.Driver.IsAlsoServer = !IsNetScan;

								ArrayList readArgs = new ArrayList();

								// Only the VAR_HW_MODEL variable is read here; the sensor type is
								// read inside the helpers.
								ar = var.Read(readArgs);

								TaskAsyncResult.WaitForComplete(ar);

								if (ar == null || ar.Success == false)
								{
									System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
									continue;
								}

								string model = var.Value.ToString().Trim();
								int index = model.IndexOf("\0");
								if (index > 0)
								{
									model = model.Substring(0, index);
								}



								// The idle and simulation fields of netconfig2 are left for the
								// helper, which switches idle off.
								NetConfig netconfig2 = new NetConfig();
								netconfig2.Assembly.FilePath = ss.TheVarAddress.NetConfig.Assembly.FilePath;
								netconfig2.Assembly.FileName = ss.TheVarAddress.NetConfig.Assembly.FileName;
								netconfig2.Port.Type = ss.TheVarAddress.NetConfig.Port.Type;
								netconfig2.Port.Address = ss.TheVarAddress.NetConfig.Port.Address;
								netconfig2.Port.Settings = ss.TheVarAddress.NetConfig.Port.Settings;
																
								// Only "RTD-BB-L" and "URT-BB-L" go to the LoRa helper.
								// "RTD-BB-A", "URT-BB-A" and every other reply share
								// Urtbb_Devices, which decodes all of them except "URT-BB-A" as
								// PT100, unless the reply is "URTBB".
								switch (model)
								{
									case "RTD-BB-A":
									case "URT-BB-A":
										Urtbb_Devices(model, varWithModel, var, readArgs, netconfig2, ss, addressNode, nodes);										
										break;
									case "RTD-BB-L":
									case "URT-BB-L":
										Urtbb_LoRa_Devices(varWithModel, var, readArgs, netconfig2, ss, addressNode, nodes);										
										break;
									default:
										Urtbb_Devices(model, varWithModel, var, readArgs, netconfig2, ss, addressNode, nodes);										
										break;

								}
								// Once a setting answers, the loop ends for this address, whether
								// or not the helper's own read succeeded.
								break;
								
							}
						}


						break;
				}


               
			}
			catch (Exception ex)
			{
                // Any exception ends the whole scan. success becomes false and the message goes
                // out through InfoText.
                success = false;
				SetInfoText(DateTime.Now.ToString() + " Scan error: " + ex.Message);
				Console.WriteLine(ex.Message);
			}
            finally
            {
				// Disposes whatever container is left. Exceptions from disposal are swallowed so
				// that the status updates below still run.
				try
				{
					if (nodes != null)
					{
						nodes.Online = false;
						nodes.Dispose();
						nodes = null;
						System.GC.Collect();
					}
				}
				catch { }

            }

		

				// These run after the try and finally blocks, on success, error and cancel alike.
				// They add a marker string to RtnArgs, then raise InfoText and LabelStatus.
				args.Command.RtnArgs.Add("End EmbeddedTask DoWork");

            
				SetInfoText(DateTime.Now.ToString() +" Scan complete.");
			    LabelStatus("Ready");
		}

		/// <summary>
		/// This is the second stage for Modbus A-type and unrecognised replies. It adds and reads
		/// VAR_SENSOR_TYPE, picks the key for ModelDecoding, and reports a result only if that read
		/// succeeds. The varModel and readArgs parameters are reassigned before use, so the values
		/// the caller passed are not read.
		/// </summary>
		private void Urtbb_Devices(string modelUrt, Var varModel, Var var, ArrayList readArgs, NetConfig netconfig, ScanSettings ss, int i, Nodes.Nodes nodes)
		{
			string ArrayModelString = null;
			
			string modelJustUrt = null;

			netconfig.Idle.IdleAfterErrorSecs = 0;
			netconfig.Idle.IdleSecs = 0;
			netconfig.Idle.Allowed = false;


			// Adds a new VAR_SENSOR_TYPE variable to the caller's nodes and reads it; this reply
			// is what tells URT-BB-A sensor variants apart.
			ss.TheVarAddress.ID = "VAR_SENSOR_TYPE";
			varModel = nodes.Add(ref ss.TheVarAddress);


			readArgs = new ArrayList();
			TaskAsyncResult ar2 = null;

			ar2 = varModel.Read(readArgs);


			TaskAsyncResult.WaitForComplete(ar2);


			// On failure nothing is reported, and the caller still leaves its settings loop, so
			// this address counts as done.
			if (ar2 == null || ar2.Success == false)
			{
				System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
				return;
			}




			//Now settings idle parameters for fastest possible comm
			netconfig.Idle.IdleAfterErrorSecs = 0;
			netconfig.Idle.IdleSecs = 0;
			netconfig.Idle.Allowed = false;
			netconfig.Simulating = ss.TheVarAddress.NetConfig.Simulating;
			netconfig.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
			VarAddress va = new VarAddress();
			va.NetConfigWOSFA = netconfig;

			modelJustUrt = modelUrt;

			string sensorTypeString = null;

			// For example, "URT-BB-A" with sensor reply "Urt Singola" decodes as URT-BB-A with
			// sensor string "Urt Singola", and "RTD-BB-A" becomes "PT100" with no sensor string. A
			// hardware reply "URTBB", or a URT-BB-A sensor reply "URTBB", ends as "URTBB".
			if (modelUrt == "URT-BB-A")
			{
				string model = varModel.Value.ToString().Trim();

				int index = model.IndexOf("\0");
				if (index > 0)
				{
					model = model.Substring(0, index);
				}

				modelJustUrt = model;
				sensorTypeString = model;
			}
			else
			{
				modelUrt = "PT100";
				sensorTypeString = null;
			}

			if (modelJustUrt == "URTBB")
			{
				modelUrt = "URTBB";
				sensorTypeString = null;
			}

			

			// sensorTypeString is non-null only for URT-BB-A. ModelDecoding's PT100 and URT cases
			// give the same display name for any sensor string, e.g. "Urt Doppia" still yields
			// "URT-BB-A".
			ModelDecoding(modelUrt, ref ArrayModelString, ref va, sensorTypeString);

			va.DeviceAddress = i.ToString();

			AddScanResult.Invoke(ArrayModelString, var.Address.DeviceAddress, new ScanResults(va, ss.Retry, ss.Timeout));

			Console.WriteLine("OK device: " + var.Address.DeviceAddress + " " + var.Value);
		}

		/// <summary>
		/// This is the LoRa second stage. It reads VAR_SENSOR_TYPE like Urtbb_Devices, but chooses
		/// the model from the caller's hardware model reply, passing the cleaned sensor reply along
		/// as modelSensor.
		/// </summary>
		private void Urtbb_LoRa_Devices(Var varModel, Var var, ArrayList readArgs, NetConfig netconfig, ScanSettings ss, int i, Nodes.Nodes nodes)
		{

			string ArrayModelString = null;

			netconfig.Idle.IdleAfterErrorSecs = 0;
			netconfig.Idle.IdleSecs = 0;
			netconfig.Idle.Allowed = false;


			ss.TheVarAddress.ID = "VAR_SENSOR_TYPE";
			varModel = nodes.Add(ref ss.TheVarAddress);


			readArgs = new ArrayList();
			TaskAsyncResult ar2 = null;

			ar2 = varModel.Read(readArgs);


			TaskAsyncResult.WaitForComplete(ar2);


			// As in Urtbb_Devices, a failed sensor read reports nothing for this address.
			if (ar2 == null || ar2.Success == false)
			{
				System.Threading.Thread.Sleep(ss.WaitBetweenDifferentBaudRateMsecs);
				return;
			}




			//Now settings idle parameters for fastest possible comm

			netconfig.Idle.IdleAfterErrorSecs = 0;
			netconfig.Idle.IdleSecs = 0;
			netconfig.Idle.Allowed = false;



			netconfig.Simulating = ss.TheVarAddress.NetConfig.Simulating;
			netconfig.SimulatingSettings = ss.TheVarAddress.NetConfig.SimulatingSettings;
			VarAddress va = new VarAddress();
			va.NetConfigWOSFA = netconfig;
						
						
			string model = varModel.Value.ToString().Trim();

			int index = model.IndexOf("\0");
			if (index > 0)
			{
				model = model.Substring(0, index);
			}


			// var.Value is the hardware model the caller already read. It is trimmed but not cut
			// at NUL, which ModelDecodingLoRa tolerates because it matches with Contains.
			ModelDecodingLoRa(var.Value.ToString().TrimStart().TrimEnd().Trim(), model, ref ArrayModelString, ref va);

			
			va.DeviceAddress = i.ToString();

			AddScanResult.Invoke(ArrayModelString, var.Address.DeviceAddress, new ScanResults(va, ss.Retry, ss.Timeout));

			Console.WriteLine("OK device: " + var.Address.DeviceAddress + " " + var.Value);
		}

        /// <summary>
        /// Maps a cleaned model string to a display name and sets DeviceModelWOSFA and IDWOSFA on
        /// varAddress. urtModel is looked at only for "PT100", "URT-BB-A" and "URTBB", and
        /// DeviceAddress is never touched.
        /// </summary>
        private void ModelDecoding(string model, ref string friendlyModel, ref VarAddress varAddress, string urtModel = null)
		{
			switch (model)
			{
				case "PWPT100":
					friendlyModel = "Smart1 PT100 Datalogger";
					varAddress.DeviceModelWOSFA = "DM_PT100DL";
					varAddress.IDWOSFA = "VAR_TEMPERATURE";
					break;
				case "RT":
					friendlyModel = "Smart1 URT Probe";
					varAddress.DeviceModelWOSFA = "DM_URT_232";
					varAddress.IDWOSFA = "VAR_URT_TEMPERATURE";
					break;

				case "C116":
					friendlyModel = "Smart1 C116 Pressure Transmitter";
					varAddress.DeviceModelWOSFA = "DM_C116_232";
					varAddress.IDWOSFA = "VAR_PRESSURE";
					break;

				case "C825":
					friendlyModel = "Smart1 C825/C826 Transmitter";
					varAddress.DeviceModelWOSFA = "DM_C825";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "C202-DAMW":
					friendlyModel = "Smart1 C202DAMW Transmitter";
					varAddress.DeviceModelWOSFA = "DM_C202DAMW";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "C202-DAM":
					friendlyModel = "Smart1 C202DAM Transmitter";
					varAddress.DeviceModelWOSFA = "DM_C202DAM";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "C202R2":
					friendlyModel = "Smart1 C202R2 Transmitter";
					varAddress.DeviceModelWOSFA = "DM_C202R2";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "C202L2":
					friendlyModel = "Smart1 C202L2 Transmitter";
					varAddress.DeviceModelWOSFA = "DM_C202L2";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "D9050":
					friendlyModel = "Smart1 D9050 Datalogger";
					varAddress.DeviceModelWOSFA = "DM_D9050";
					varAddress.IDWOSFA = "VAR_DL_CHANNEL1";
					break;

				case "C202-2I2O":
					friendlyModel = "Smart1 C202-2I2O Digital Module";
					varAddress.DeviceModelWOSFA = "DM_C2022I2O";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "C202-MOVE":
					friendlyModel = "Smart1 C202-MOVE Digital Module";
					varAddress.DeviceModelWOSFA = "DM_C202MOVE";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "C202-4I":
					friendlyModel = "Smart1 C202-4I Digital Module";
					varAddress.DeviceModelWOSFA = "DM_C2024I";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "D125":
					friendlyModel = "Smart1 D125 Datalogger";
					varAddress.DeviceModelWOSFA = "DM_D125";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "METEODL":
					friendlyModel = "Smart1 Meteo Datalogger";
					varAddress.DeviceModelWOSFA = "DM_METEODL";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "WATCHDOG":
					friendlyModel = "Smart1 WatchDog";
					varAddress.DeviceModelWOSFA = "DM_WD";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "EASYLINK":
					friendlyModel = "Smart1 Easylink";
					varAddress.DeviceModelWOSFA = "DM_EASYLINK";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "URT485":
					friendlyModel = "Smart1 URT485";
					varAddress.DeviceModelWOSFA = "DM_URT485";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "C309":
					friendlyModel = "Smart1 C309";
					varAddress.DeviceModelWOSFA = "DM_C309P";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "C310":
					friendlyModel = "Smart1 C310";
					varAddress.DeviceModelWOSFA = "DM_C310";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "CLF485":
					friendlyModel = "Smart1 CLF";
					varAddress.DeviceModelWOSFA = "DM_CLF485";
					varAddress.IDWOSFA = "VAR_REALTIME_PARAMS";
					break;

				case "CRF-01":
					friendlyModel = "Smart1 CRF-01";
					varAddress.DeviceModelWOSFA = "DM_CRF";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "C202-4OUT":
					friendlyModel = "Smart1 C202-4OUT Digital Module";
					varAddress.DeviceModelWOSFA = "DM_C2024O";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "D9020":
					friendlyModel = "Smart1 D9020 Gateway";
					varAddress.DeviceModelWOSFA = "DM_D9020";
					varAddress.IDWOSFA = "VAR_SERIAL_NUMBER";
					break;

				case "C312":
					friendlyModel = "Smart1 C312";
					varAddress.DeviceModelWOSFA = "DM_C312";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "C312RT":
					friendlyModel = "Smart1 C312 Radio Test";
					varAddress.DeviceModelWOSFA = "DM_C312_RADIO_TEST";
					varAddress.IDWOSFA = "VAR_DL_TIME";
					break;

				case "D9040":
					friendlyModel = "Smart1 D9040 Gateway";
					varAddress.DeviceModelWOSFA = "DM_D9040";
					varAddress.IDWOSFA = "VAR_SERIAL_NUMBER";
					break;

				case "C202URT":
					friendlyModel = "Smart1 C202 Digital Probes";
					varAddress.DeviceModelWOSFA = "DM_C202URT";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "C202URTOUT":
					friendlyModel = "Smart1 C202 Digital Probes";
					varAddress.DeviceModelWOSFA = "DM_C202URT";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "VISUAL":
					friendlyModel = "Smart1 Visualizzatore";
					varAddress.DeviceModelWOSFA = "DM_VISUAL";
					varAddress.IDWOSFA = "VAR_ADDRESS";
					break;

				case "C118":
					friendlyModel = "Smart1 C118";
					varAddress.DeviceModelWOSFA = "DM_C118";
					varAddress.IDWOSFA = "VAR_SYSTEM_INFO";
					break;

				// Every urtModel value, including null, ends as the display name "RTD-BB-A", with
				// DM_PT100 and VAR_PT100_OUT.
				case "PT100":
					if(urtModel == null) 
					{ urtModel = String.Empty; }
					switch (urtModel)
					{
						case "Urt Singola":
							friendlyModel = "RTD-BB-A";
							break;

						case "Urt Doppia":
							friendlyModel = "RTD-BB-A";
							break;

						case "PT100":
							friendlyModel = "RTD-BB-A";
							break;

						default:
							friendlyModel = "RTD-BB-A";
							break;
					}

					varAddress.DeviceModelWOSFA = "DM_PT100";
					varAddress.IDWOSFA = "VAR_PT100_OUT";

					break;


				// The A model and the "URTBB" reply both decode to DM_URT with VAR_SENSOR_TYPE,
				// and every urtModel gives "URT-BB-A".
				case "URT-BB-A":
				case "URTBB":
					if (urtModel == null)
					{ urtModel = String.Empty; }
					switch (urtModel)
					{
						case "Urt Singola":
							friendlyModel = "URT-BB-A";
							break;

						case "Urt Doppia":
							friendlyModel = "URT-BB-A";
							break;

						default:
							friendlyModel = "URT-BB-A";
							break;
					}
					varAddress.DeviceModelWOSFA = "DM_URT";

					varAddress.IDWOSFA = "VAR_SENSOR_TYPE";

					break;


				// Unknown models get DM_UNKNOWN, while IDWOSFA keeps whatever the VarAddress
				// already held.
				default:
					friendlyModel = "Unknown Smart1 Model";
					varAddress.DeviceModelWOSFA = "DM_UNKNOWN";
					break;
			}
		}

		/// <summary>
		/// Normalises a raw hardware reply by substring search. null, or anything shorter than 5
		/// characters, becomes "Unknown"; a reply containing "RTD-BB-L" or "URT-BB-L" is reduced to
		/// that name, e.g. "URT-BB-L" followed by NUL padding becomes "URT-BB-L".
		/// </summary>
		private void ModelDecodingLoRa(string model, string modelSensor, ref string friendlyModel, ref VarAddress varAddress)
		{
			if (model == null)
			{ model = "Unknown"; }
			else if (model.Length < 5) { model = "Unknown"; }
			else
			{
				{
					if (!(model.Contains("RTD-BB-L") || model.Contains("URT-BB-L")))
					{
						model = "Unknown";
					}

					if (model.Contains("RTD-BB-L"))
					{
						model = "RTD-BB-L";
					}

					// If a reply contains both names, this check runs last, so URT-BB-L wins.
					if (model.Contains("URT-BB-L"))
					{
						model = "URT-BB-L";
					}
				}

			}				
						


			switch (model)
			{
				case "RTD-BB-L":
					friendlyModel = "RTD-BB-L";
					varAddress.DeviceModelWOSFA = "DM_RTD_BB_L";
					varAddress.IDWOSFA = "VAR_PT100_OUT_RTD";
					break;

				case "URT-BB-L":
					friendlyModel = "URT-BB-L";
					varAddress.DeviceModelWOSFA = "DM_URT_BB_L";
					varAddress.IDWOSFA = "VAR_SENSOR_TYPE";
					break;

				// Replies that match neither name arrive here as "Unknown" and are reported with
				// DM_UNKNOWN.
				default:
					friendlyModel = "Unknown Smart1 Model";
					varAddress.DeviceModelWOSFA = "DM_UNKNOWN";
					break;
			}
		}

		private void ScanTaskProgress(TaskProgressEventArgs args)
		{
			// Invokes ProgressBar directly, so a subscriber must be attached before the scan
			// starts.
			ProgressBar((int)args.ProgressCountLow, (int)args.ProgressCountHigh, (int)args.PercentComplete);
		}

		private void ScanTaskComplete(TaskEventArgs args)
		{
			// With _unloading set, the flags are left as they are and no ScanComplete is raised.
			if (_unloading)
				return;

			try
			{
				// Clearing both flags lets StartScan accept a new start. Any exception from the
				// ScanComplete handler is swallowed here.
				_scanning = false;
				_stoppingScan = false;

				RaiseScanComplete();
			}
			catch
			{
			}
		}

		/// <summary>
		/// Serial port name for asymmetric serial and RS-485 scans; StartScan rejects a blank value
		/// for those ports.
		/// </summary>
		public string address = string.Empty;
		/// <summary>
		/// Written as decimal text into Port.Settings and parsed back in the serial and Modbus
		/// paths.
		/// </summary>
		public int baudRate = 9600;
		public string simulatingSettings = String.Empty;
		/// <summary>
		/// Together with toAddress this forms an inclusive range. If fromAddress is greater than
		/// toAddress, the loops run zero times and report nothing.
		/// </summary>
		public int fromAddress = 1;
		public int toAddress = 1;
		/// <summary>
		/// For SMART1_TCP this is a three-octet prefix, and the scanned address becomes the fourth
		/// octet. For SMART1_HTTP and wired TCP/IP scans the whole value is used as the host.
		/// </summary>
		public string baseIP = "192.168.1";
		/// <summary>
		/// Read timeout in milliseconds and retry count per read. StartScan turns non-positive
		/// values into 1000 and 3.
		/// </summary>
		public int timeout = 3000;
		public short retry = 1;
		private bool _unloading = false;
		/// <summary>
		/// Set by a cancel and cleared only by ScanTaskComplete; while set, StartScan returns
		/// false.
		/// </summary>
		private bool _stoppingScan = false;
		/// <summary>
		/// Decides whether StartScan starts a scan or cancels the running one.
		/// </summary>
		private bool _scanning = false;
		/// <summary>
		/// Holds the reason for the last failed StartScan. It is overwritten only on failure, so it
		/// is meaningful only right after a false return.
		/// </summary>
		public Exception myEx = new Exception();
		private EmbeddedCommandTask _scanTask;
		private TaskCommand _scanCmd;
		/// <summary>
		/// Read once at the start of ScanTaskDoWork, so a change during a scan takes effect only
		/// for the next one.
		/// </summary>
		public DEVTYPE_ENUM deviceType;
		public PORT_TYPE portType;
		/// <summary>
		/// When true, StartScan sets Simulating and copies simulatingSettings into the NetConfig.
		/// </summary>
		public bool demoMode = false;
		/// <summary>
		/// Folder holding the wrapper assemblies; empty means the current directory.
		/// </summary>
		public string filePath = string.Empty;
		/// <summary>
		/// Copied to each probe variable's Parent and to its driver, whose IsAlsoServer receives
		/// the opposite value.
		/// </summary>
		public bool IsNetScan = false;

		private void SetInfoText(string text)
		{			
			// Invokes InfoText directly, so every status message in ScanTaskDoWork needs a
			// subscriber attached.
			InfoText(text);
		}

		protected virtual void RaiseScanComplete()
		{
			// Virtual, so a derived class can change how completion is signalled. The base version
			// invokes ScanComplete directly.
			ScanComplete();
		}
	}
}
