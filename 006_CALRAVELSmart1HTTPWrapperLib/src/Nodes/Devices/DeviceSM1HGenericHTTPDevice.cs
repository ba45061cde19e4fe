/*
 * Reads logged measurements for one gateway and device from a SQL Server table and hands them to
 * the framework's variables as datalogger blocks. Init reads the data source and authentication
 * mode from the registry, builds the default connection string and loads retention settings.
 * CreateVars adds one model variable when not simulating. ReadVar queues tasks that the driver
 * later runs through NetRequest: the model variable receives the list of known devices with their
 * channels, and one chosen data variable drives ReadDataLogger. ReadDataLogger fetches unread
 * rows, marks them read, compares configuration tables, enqueues blocks and purges old rows about
 * once an hour. Static semaphores let only one instance of each priority class read the database
 * at a time.
 */
#define DEBUG

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	using System;
	using System.Xml;
	using System.Data;
	using System.IO;

	using CALRAVEL.Vars;
	using CALRAVEL.Vars.Internal;
	using CALRAVEL.Tasks;
	using CALRAVEL.Globals;
	using CALRAVEL.Exceptions;
	using CALRAVEL.Nodes.Drivers;
	using CALRAVEL.Smart1.HTTP.WrapperLib.Tasks;

	using ZabutLegacy.Calcara;
	using StruttureDati.Datalogger;
	using System.Collections.Generic;
	using System.Threading;
	using System.Globalization;
	using Microsoft.Win32;
	using CALRAVEL.Nodes.Devices;
	using System.Data.SqlClient;

	using Task = CALRAVEL.Tasks.Task;
	using TaskCommand = CALRAVEL.Tasks.TaskCommand;

	internal class DeviceSM1HGenericHTTPDevice : Device
	{
		protected DEVICE_TYPE _deviceType;
		protected string _deviceModel;
		protected Int16 _enumDeviceModel;
		protected string _deviceOrigin;

		/// <summary>
		/// Cleared by the first REAL_WAIT request, which records VarIDDL and may empty the table
		/// but reads no data.
		/// </summary>
		protected bool _FirstTime = true;

		/// <summary>
		/// EnumID of the variable whose REAL_WAIT requests run ReadDataLogger; requests for any
		/// other variable return without doing anything.
		/// </summary>
		protected int VarIDDL;

		/// <summary>
		/// Filled on the first ReadDataLogger call and keyed by the reduced address ID, which must
		/// match the DA_VariableID values in the table; Add throws if two variables reduce to the
		/// same key.
		/// </summary>
		protected Dictionary<string, Var> varDic = new Dictionary<string, Var>();

		/// <summary>
		/// HideCredentials searches for this exact text, so a connection string masks its login in
		/// the log only when it contains this constant unchanged.
		/// </summary>
		protected const string LOGIN_VALUES = "User ID=telecontrol_user;Password=YOUR_PASSWORD";

		protected const string INITIAL_CATALOG = "Initial Catalog=CEAMTF_WEBSERVICE";
		protected const string INITIAL_CATALOG_CONFIG = "Initial Catalog=CEAMTF_CONFIG";

		/// <summary>
		/// Read from the registry in Init; when true, every connection string built here uses SSPI
		/// instead of LOGIN_VALUES.
		/// </summary>
		protected bool SqlIntegratedSecurity = false;

		/// <summary>
		/// Default connection string built in Init; a request whose port address carries its own
		/// data source builds a local string instead.
		/// </summary>
		protected string ConnStr;

		/// <summary>
		/// Replaced in Init by the registry value; DeleteData and ReadDataLogger declare a local
		/// with the same name that holds the per-device data source.
		/// </summary>
		protected string DataSource = ".\\sqlexpress2012";

		/// <summary>
		/// When true, ReadDataLogger compares DeviceConfig with DeviceConfigModify; when false it
		/// deletes the pending modifications for the device.
		/// </summary>
		protected bool _synchro;

		/// <summary>
		/// Newest accepted timestamp per variable ID, kept across calls; later rows at or before it
		/// are discarded.
		/// </summary>
		private Dictionary<string, DateTime> lastVarTS = new Dictionary<string, DateTime>();

		/// <summary>
		/// Default retention in days; LoadDeleteParams replaces both values with the settings
		/// (defaults 1 and 7 there) and then with the XML file.
		/// </summary>
		protected int DeleteDaysRead = 7;

		protected int DeleteDaysNotRead = 30;

		/// <summary>
		/// When true, the DA_Read updates of one batch commit together; when false, each update
		/// runs alone and its failure is only logged.
		/// </summary>
		protected bool UseTransaction = true;

		protected DateTime LastShrink = DateTime.Now;

		/// <summary>
		/// Lets tasks be linked only when the second task is a GENERIC_NPOLLS read or write. The
		/// first task may be NPOLLS or REAL_WAIT. For example, REAL_WAIT followed by
		/// READ_VAR_GENERIC_NPOLLS gives true, while NPOLLS followed by REAL_WAIT gives false.
		/// </summary>
		protected override bool ReadTasksAreLinked(Task task1, Task task2)
		{
			TASK_ACTION opt1 = task1.Command.Action;
			TASK_ACTION opt2 = task2.Command.Action;

			switch(opt1)
			{
				case TASK_ACTION.READ_VAR_GENERIC_NPOLLS:
				case TASK_ACTION.WRITE_VAR_GENERIC_NPOLLS:
					if(opt2==TASK_ACTION.READ_VAR_GENERIC_NPOLLS||opt2==TASK_ACTION.WRITE_VAR_GENERIC_NPOLLS)
						return true;
					else
						return false;
				case TASK_ACTION.READ_VAR_REAL_WAIT:
				case TASK_ACTION.WRITE_VAR_REAL_WAIT:
					if(opt2==TASK_ACTION.READ_VAR_GENERIC_NPOLLS||opt2==TASK_ACTION.WRITE_VAR_GENERIC_NPOLLS)
						return true;
					else
						return false;

				default:
					return false;
			}
		}
		/// <summary>
		/// The model variable gets a GENERIC_NPOLLS task that queries the device list. Every other
		/// variable gets a REAL_WAIT task, which NetRequest routes to the datalogger read.
		/// </summary>
		protected override TaskAsyncResult ReadVar(Var var,System.Collections.ArrayList args)
		{
			TaskSM1H           task;
			TaskAsyncResult    asyn;
			VARS_SM1H enumID = (VARS_SM1H)var.Address.EnumID;
			switch(enumID)
			{
				case VARS_SM1H.VAR_MODEL:
					task=new TaskSM1H(TASK_ACTION.READ_VAR_GENERIC_NPOLLS,_parent.Parent.Driver,this,var,args);
					asyn=base.TaskAdd(task,TASK_PRIORITY.TP_NORMAL);
					break;
				default:
					// Task economico; non richiama il driver.
					task=new TaskSM1H(TASK_ACTION.READ_VAR_REAL_WAIT,_parent.Parent.Driver,this,var,args);
					asyn=base.TaskAdd(task,TASK_PRIORITY.TP_NORMAL);
					break;
			}
			return asyn;
		}
		/// <summary>
		/// Always throws: none of this device's variables can be written.
		/// </summary>
		protected override TaskAsyncResult WriteVar(Var var,System.Collections.ArrayList args)
		{
			throw new CALRAVEL.Exceptions.CALRAVELException(CALRAVELException.OPERATION_NOT_FOUND,"WriteVar - invalid variable");
		}

		protected override void VarIsChanged(Var var,VAR_CHANGED_REASON reason)
		{}
		// Funzione invocata dal driver per richiedere l'operazione di lettura
		// o scrittura su porta di comunicazione.
		protected override void NetRequest(TaskCommandEventArgs args)
		{
			TaskCommand        cmd=(TaskCommand)args.Command;
			TASK_ACTION        action=cmd.Action;

			// The two branches share nothing but the command: NPOLLS fills the model variable, and
			// REAL_WAIT reads the datalogger table of the device named in the variable's port
			// address.
			switch(action)
			{
				case TASK_ACTION.READ_VAR_GENERIC_NPOLLS:
				case TASK_ACTION.WRITE_VAR_GENERIC_NPOLLS:
					VARS_SM1H enumID = (VARS_SM1H)cmd.Var.Address.EnumID;
					switch(enumID)
					{
						case VARS_SM1H.VAR_MODEL:

							string connStr = ConnStr;
							// In this branch the whole port address is the SQL data source; in the
							// other branch, GetGatDevID takes the data source from the third ";;"
							// part of the address.
							if (cmd.Var.Address.NetConfig.Port.Address != "")
							{
								if (SqlIntegratedSecurity)
									connStr = "Data Source=" + cmd.Var.Address.NetConfig.Port.Address + ";Integrated Security=SSPI;" + INITIAL_CATALOG;
								else
									connStr = "Data Source=" + cmd.Var.Address.NetConfig.Port.Address + ";" + INITIAL_CATALOG + ";" + LOGIN_VALUES;
							}

							using(SqlConnection MyCnn = new SqlConnection(connStr))
							{
								try
								{
									// An open failure is logged and rethrown; the using block
									// still disposes the connection.
									MyCnn.Open();
								}
								catch(Exception ex)
								{
									LogWithTimeStamp("Connection error: " + ex.Message);
									throw ex;
								}

								string command;

								List<string> deviceList = new List<string>();
								Dictionary<string, List<string>> devChan = new Dictionary<string, List<string>>();

								try
								{
									// Groups to distinct device, gateway and variable combinations
									// that have data from the last year, sorted so each device's
									// channels arrive together.
									command = "SELECT DA_DeviceID, DA_GatewayID, DA_VariableID FROM [CEAMTF_WEBSERVICE].[dbo].[Data] where DA_TimeStamp> @Data"
									+ " group by DA_DeviceID, DA_GatewayID, DA_VariableID order by DA_DeviceID, DA_GatewayID, DA_VariableID";

									SqlCommand cmd2 = new SqlCommand(command, MyCnn);
									cmd2.Parameters.Add("@Data", SqlDbType.DateTime).Value = DateTime.Now.AddYears(-1);

									SqlDataReader rdr = cmd2.ExecuteReader();

									int count = 0;
									while (rdr.Read())
									{
										string device = rdr.GetString(0).Trim();
										string gat = rdr.GetString(1).Trim();
										string chan = rdr.GetString(2).Trim();

										// The key has the form model;;;gateway;;device with a
										// placeholder model. For example, gateway "G1" and device
										// "D7" give "unknown;;;G1;;D7", and an empty gateway gives
										// "unknown;;;D7".
										string device1 = "unknown;;;";
										if (gat == "")
											device1 += device;
										else
											device1 += gat + ";;" + device;

										if (!deviceList.Contains(device1))
											deviceList.Add(device1);

										// The channel list is created on the first row of a device
										// and then reused, so each row adds its variable to that
										// device's list.
										List<string> v1 = new List<string>();
										if (devChan.ContainsKey(device1))
											v1 = devChan[device1];
										else
											devChan.Add(device1, v1);

										v1.Add(chan);

										count++;
									}
									rdr.Close();

									LogWithTimeStamp(count.ToString() + " variables found");

									// DeviceConfig has one row per variable, so a device can
									// appear several times. Only the first row with a non-empty
									// model finds the "unknown" key and renames it. Later rows no
									// longer match and are skipped.
									command = "SELECT DC_DeviceID,DC_GatewayID,DC_VariableID,DC_Model FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfig]";

									SqlCommand cmd1 = new SqlCommand(command, MyCnn);
									rdr = cmd1.ExecuteReader();
									while (rdr.Read())
									{
										string device = rdr.GetString(0).Trim();
										string gat = rdr.GetString(1).Trim();
										string chan = rdr.GetString(2).Trim();
										string model = rdr.GetString(3).Trim();
										if (model != "")
										{
											string device1 = "unknown;;;";
											if (gat == "")
												device1 += device;
											else
												device1 += gat + ";;" + device;

											// Devices with no data in the last year are not in
											// deviceList and get no entry.
											if (deviceList.Contains(device1))
											{
												deviceList.Remove(device1);

												List<string> v1 = new List<string>();
												if (devChan.ContainsKey(device1))
												{
													v1 = devChan[device1];
													devChan.Remove(device1);
												}

												// For example, model "M" turns "unknown;;;G1;;D7"
												// into "M;;;G1;;D7". The renamed entry moves to the
												// end of the list and keeps its channel list.
												device1 = device1.Replace("unknown", model);
												deviceList.Add(device1);
												devChan.Add(device1, v1);
											}
										}
									}

									rdr.Close();

									deviceList = FormatModelList(deviceList, devChan);

									// The formatted string list becomes the model variable's
									// value.
									SetVarValueByNetRequestEx(cmd.Var, deviceList);
								}
								catch (Exception ex)
								{
									LogWithTimeStamp("Sql query error: " + ex.Message);
									throw ex;
								}
							}
							break;
					}
					break;
				case TASK_ACTION.READ_VAR_REAL_WAIT:
				case TASK_ACTION.WRITE_VAR_REAL_WAIT:

					// Only the first REAL_WAIT request picks which variable drives reads, so the
					// first read of data happens on that variable's next request.
					if (_FirstTime)
					{
						_FirstTime = false;

						VarIDDL = cmd.Var.Address.EnumID;

						// DeleteDataAtStart is cleared before the call, so the table is emptied at
						// most once even if DeleteData throws.
						if (DeleteDataAtStart)
						{
							DeleteDataAtStart = false;
							//Call DeleteData in first data variable NetRequest
							DeleteData(cmd);
						}
					}
					else if (VarIDDL != cmd.Var.Address.EnumID)
						return;
					else
					{
						ReadDataLogger(cmd, true);
					}

					break;
				default:

					// Any other action is rejected with OPERATION_NOT_FOUND.
					throw new CALRAVELException(CALRAVELException.OPERATION_NOT_FOUND,"undefined Action");
			}
		}
		/// <summary>
		/// Appends each device entry's channels, so the model-list entries read
		/// "model;;;gateway;;device;;;var1;var2".
		/// </summary>
		protected static List<string> FormatModelList(List<string> deviceList, Dictionary<string, List<string>> devChan)
		{
			List<string> deviceList1 = new List<string>();
			// Builds a new list in the same order; entries without channels are copied unchanged.
			foreach (string dev in deviceList)
			{
				List<string> v1 = new List<string>();
				if (devChan.ContainsKey(dev))
					v1 = devChan[dev];

				string dev1 = dev;
				if (v1.Count > 0)
				{
					dev1 += ";;";
					// For example, "M;;;G1;;D7" with channels T and H becomes "M;;;G1;;D7;;;T;H":
					// the ";;" added here and the ";" before each channel together make the ";;;"
					// separator.
					foreach (string chan in v1)
					{
						dev1 += ";" + chan;
					}
				}

				deviceList1.Add(dev1);
			}

			return deviceList1;
		}
		protected void LogWithTimeStamp(string text)
		{
			// Writes only when Log is set. The file sits in the assembly directory and is named
			// after the driver address, with "à", ":" and "/" replaced so the address can serve as
			// a file name.
			if (Log)
				GlobalFunctions.LogWithSizeControlTimeCR(GlobalFunctions.GetAssemblyDirectory() + "\\" + Parent.Parent.Address.Replace("à", "_").Replace(":", "-").Replace("/", "$") + ".txt", text);
		}
		private static string QuoteTableName(string name)
		{
			// Wraps the name in brackets and doubles any closing bracket, so "G1;;D]7" becomes
			// "[G1;;D]]7]" and is read as a single identifier.
			return "[" + name.Replace("]", "]]") + "]";
		}
		protected static string HideCredentials(string connStr)
		{
			// A null input gives null; any other string has only the exact LOGIN_VALUES text
			// masked.
			if (connStr == null)
				return null;

			return connStr.Replace(LOGIN_VALUES, "User ID=***;Password=***");
		}
		/// <summary>
		/// Deletes every row from this device's table, whatever its age or read state. It picks the
		/// connection the same way ReadDataLogger does.
		/// </summary>
		private void DeleteData(TaskCommand cmd)
		{
			string deviceID = "";
			string gatewayID = "";
			string DataSource = "";
			GetGatDevID(cmd.Var.Address.NetConfig, ref deviceID, ref gatewayID, ref DataSource);
			LogWithTimeStamp("DeleteData GatewayID: " + gatewayID + ", DeviceID: " + deviceID);

			string connStr = ConnStr;
			if (DataSource != "")
			{
				if (SqlIntegratedSecurity)
					connStr = "Data Source=" + DataSource + ";Integrated Security=SSPI;" + INITIAL_CATALOG;
				else
					connStr = "Data Source=" + DataSource + ";" + INITIAL_CATALOG + ";" + LOGIN_VALUES;
			}

			LogWithTimeStamp("DeleteData ConnStr: " + HideCredentials(connStr));

			using (SqlConnection MyCnn = new SqlConnection(connStr))
			{
				try
				{
					MyCnn.Open();
				}
				catch (Exception ex)
				{
					LogWithTimeStamp("DeleteData Connection error: " + ex.Message);
					throw ex;
				}

				try
				{
					// Each device has its own table, named after the gateway and device joined by
					// ";;".
					string TableName = QuoteTableName(gatewayID + ";;" + deviceID);

					string command = "delete from " + TableName;

					SqlCommand MyCmd = new SqlCommand(command, MyCnn);
					MyCmd.CommandType = CommandType.Text;
					MyCmd.ExecuteNonQuery();

					return;
				}
				catch (Exception e)
				{
					LogWithTimeStamp("DeleteData error: " + e.Message);
					throw e;
				}
			}
		}
		private void ReadDataLogger(TaskCommand cmd, bool ReadEverything)
		{
			// The key drops the last two underscore-separated parts when there are more than three
			// parts; otherwise it keeps only the first part. For example, "A_B_C_D" gives "A_B",
			// "Temp_1_x" gives "Temp" and "Temp" stays "Temp".
			if (varDic.Count == 0)
			{
				foreach (Var var in Vars)
				{
					string[] s = var.Address.ID.Split("_".ToCharArray());
					string id = "";
					if (s.Length > 3)
					{
						for (int i = 0; i < s.Length - 2; i++)
						{
							id += s[i] + "_";
						}

						id = id.Substring(0, id.Length - 1);
					}
					else
						id = s[0];

					varDic.Add(id, var);
					LogWithTimeStamp("varDic.Add: " + id);
				}
			}

			SqlTransaction sqlTran = null;

			string deviceID = "";
			string gatewayID = "";
			string DataSource = "";
			GetGatDevID(cmd.Var.Address.NetConfig, ref deviceID, ref gatewayID, ref DataSource);

			LogWithTimeStamp("GatewayID: " + gatewayID + ", DeviceID: " + deviceID);

			string connStr = ConnStr;
			if (DataSource != "")
			{
				if (SqlIntegratedSecurity)
					connStr = "Data Source=" + DataSource + ";Integrated Security=SSPI;" + INITIAL_CATALOG;
				else
					connStr = "Data Source=" + DataSource + ";" + INITIAL_CATALOG + ";" + LOGIN_VALUES;
			}

			LogWithTimeStamp("ConnStr: " + HideCredentials(connStr));

			List<HttpRecord> httpRecordList = new List<HttpRecord>();

			using (SqlConnection MyCnn = new SqlConnection(connStr))
			{
				{
					// The high-priority subclass waits on its own semaphore, so one normal and one
					// high-priority read can run at once, but never two of the same kind.
					if (this is DeviceSM1HGenericHTTPDeviceHighPriority)
						semaphoreHighPriority.Wait();
					else semaphore.Wait();


					try
					{
						MyCnn.Open();
					}
					catch (Exception ex)
					{
						// The open happens before the try whose finally releases the semaphore, so
						// this catch must release it itself before rethrowing.
						if (this is DeviceSM1HGenericHTTPDeviceHighPriority)
							semaphoreHighPriority.Release();
						else semaphore.Release();


						LogWithTimeStamp("Connection error: " + ex.Message);
						throw ex;
					}

					try
					{
						string TableName = QuoteTableName(gatewayID + ";;" + deviceID);

						// Takes at most 1000 unread rows of known variables, oldest first; any
						// remaining rows are read by later calls once this batch has been marked
						// read.
						string command = "select top 1000 DA_ID,DA_TimeStamp,DA_VariableID,DA_Value,DA_TextValue,DA_DateTimeValue from {0} where DA_Read=0 and ({1}) order by DA_TimeStamp";

						// Builds one placeholder per key. For two keys, the result is
						// "DA_VariableID = @var0 or DA_VariableID = @var1" after Substring removes
						// the trailing " or ".
						string condition = "";
						int parIndex = 0;
						foreach (string s in varDic.Keys)
						{
							condition += string.Format("DA_VariableID = @var{0} or ", parIndex);
							parIndex++;
						}

						condition = condition.Substring(0, condition.Length - 4);

						command = string.Format(command, TableName, condition);

						SqlCommand cmd2 = new SqlCommand(command, MyCnn);

						parIndex = 0;
						// The dictionary is not changed between the two loops, so the keys come
						// back in the same order and @varN gets the key used to build the
						// condition.
						foreach (string s in varDic.Keys)
						{
							cmd2.Parameters.Add("@var" + parIndex, SqlDbType.VarChar).Value = s;
							parIndex++;
						}

						SqlDataReader rdr = cmd2.ExecuteReader();

						Dictionary<string, DLBlock> blockDictionary = new Dictionary<string, DLBlock>();
						Dictionary<string, Dictionary<string, DLBlock>> subBlockDictionary = new Dictionary<string, Dictionary<string, DLBlock>>();

						Dictionary<string, object> lastValue = new Dictionary<string, object>();

						while (rdr.Read())
						{
							// When several value columns are not null, the last one checked sets
							// varType: datetime wins over text, and text wins over float.
							HttpRecord record = new HttpRecord();
							record.ID = rdr.GetInt64(0);
							record.timeStamp = rdr.GetDateTime(1);
							record.variableID = rdr.GetString(2).Trim();
							if (!rdr.IsDBNull(3))
							{
								record.value = rdr.GetFloat(3);
								record.varType = 0;
							}
							if (!rdr.IsDBNull(4))
							{
								record.textValue = rdr.GetString(4).Trim();
								record.varType = 1;
							}
							if (!rdr.IsDBNull(5))
							{
								record.dateTimeValue = rdr.GetDateTime(5);
								record.varType = 2;
							}

							httpRecordList.Add(record);
						}

						rdr.Close();

						int recCount = httpRecordList.Count;

						LogWithTimeStamp(recCount.ToString() + " records found");

						DeviceConfig dc = new DeviceConfig();

						// The latest DC_LastDeviceUpdate found, or MinValue when the device has no
						// configuration rows.
						DateTime LastDeviceUpdate = CaricaDeviceConfig(MyCnn, deviceID, gatewayID, dc);

						if (LastDeviceUpdate > DateTime.MinValue)
							LogWithTimeStamp("LastDeviceUpdate: " + LastDeviceUpdate.ToString("dd/MM/yy HH:mm:ss"));

						//Controllo se configurazione sul device è più recente di quella salvata sul db telecontrol
						//Questo viene fatto solo se è attiva la configurazione da telecontrol
						if (_synchro)
						{
							DeviceConfig dcModif = new DeviceConfig();
							DateTime LastDeviceUpdateTSModif = CaricaDeviceConfigModify(MyCnn, deviceID, gatewayID, dcModif);
							// Runs only when DeviceConfig is newer than the stored modifications.
							// The aligning update below then stops the same change from being
							// found again on later reads.
							if (LastDeviceUpdate > LastDeviceUpdateTSModif)
							{	//Alert di cambio configurazione
								if (ControllaModifiche(dc, dcModif))
								{
									SetChanged(dc);
								}
								AllineaDateConfigModify(LastDeviceUpdate, MyCnn, deviceID, gatewayID);
							}
						}
						else
						{
							// Without synchronisation, pending modifications and alert
							// modifications for the device are removed on every read.
							CancellaDeviceConfigModify(MyCnn, deviceID, gatewayID);
						}

						if (httpRecordList.Count > 0)
						{
							command = "update {0} set DA_Read=1 where DA_ID=@ID";

							command = string.Format(command, TableName);

							SqlCommand command2 = new SqlCommand(command, MyCnn);
							command2.CommandType = CommandType.Text;

							// With a transaction, a failure in any update throws, and the catch
							// rolls back the whole batch of DA_Read updates.
							if (UseTransaction)
								sqlTran = MyCnn.BeginTransaction();

							//marco le righe come lette
							foreach (HttpRecord record in httpRecordList)
							{
								SqlParameter spar;
								// The command is built once, and its single @ID parameter is
								// updated for each record.
								if (command2.Parameters.Contains("@ID"))
									spar = command2.Parameters["@ID"];
								else spar = command2.Parameters.Add("@ID", SqlDbType.BigInt);

								spar.Value = record.ID;

								if (UseTransaction)
									command2.Transaction = sqlTran;

								if (UseTransaction)
									command2.ExecuteNonQuery();
								else
								{
									try
									{
										command2.ExecuteNonQuery();
									}
									catch (Exception exsqltran)
									{
										LogWithTimeStamp("update Data set DA_Read=1 command error: " + exsqltran.Message);
									}
								}

								// A row is marked read even when its value is discarded. For
								// example, with a stored 10:00, a row at 09:59 is discarded and a
								// row at 10:05 is accepted and stored. A row more than two hours
								// in the future is accepted but not stored, so it never blocks
								// later rows.
								bool discard = false;

								DateTime lastVarTStamp = DateTime.Now;

								if (lastVarTS.ContainsKey(record.variableID))
								{
									lastVarTStamp = lastVarTS[record.variableID];

									if (record.timeStamp <= lastVarTStamp)
									{
										discard = true;
									}
									else if(record.timeStamp < DateTime.Now.AddHours(2))
									{
										lastVarTS[record.variableID] = record.timeStamp;
									}
								}
								else if (record.timeStamp < DateTime.Now.AddHours(2))
								{
									lastVarTS.Add(record.variableID, record.timeStamp);
								}

								if (discard)
								{
									LogWithTimeStamp(string.Format("dato scartato gatID={0} devID={1} varID={2} timestamp={3} value={4} lastTS={5}"
										, gatewayID, deviceID, record.variableID, record.timeStamp.ToString("dd/MM/yy HH:mm:ss"), record.value, lastVarTStamp.ToString("dd/MM/yy HH:mm:ss")));
								}
								else
								{
									int valType = record.varType;
									object value;
									switch (valType)
									{
										case 0:
											value = record.value;
											LogWithTimeStamp("Read float value: " + record.variableID + " " + record.timeStamp.ToString("dd/MM/yy HH:mm:ss") + " " + value);
											break;
										case 1:
											value = record.textValue;
											LogWithTimeStamp("Read text value: " + record.variableID + " " + record.timeStamp.ToString("dd/MM/yy HH:mm:ss") + " " + value);
											if (varDic.ContainsKey(record.variableID))
											{
												Var var = varDic[record.variableID];
												if (var.GenericParameters.ValueType == (int)VAR_CONVERT_TYPE.VCT_POSITION)
												{
													LogWithTimeStamp("Read position value: " + record.timeStamp.ToString("dd/MM/yy HH:mm:ss") + " " + value);
													if (var.HasSubVariables)
													{
														float lat = 0;
														float lon = 0;
														// The text is "longitude,latitude". A "." is swapped
														// for the current culture's decimal separator before
														// parsing, so "12.5,45.3" gives lon 12.5 and lat
														// 45.3.
														string[] pos = record.textValue.Split(",".ToCharArray());
														lat = float.Parse(pos[1].Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator));
														lon = float.Parse(pos[0].Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator));

														LogWithTimeStamp("Lat value: " + lat);
														LogWithTimeStamp("Lng value: " + lon);

														foreach (SubVariable sv in var.SubVarsList.Values)
														{
															HttpRecord record1 = new HttpRecord();
															record1.timeStamp = record.timeStamp;
															record1.variableID = sv.StringAddress;
															// A subvariable whose address contains "lat" in any
															// case gets the latitude; every other subvariable
															// gets the longitude.
															if (sv.StringAddress.ToLower().Contains("lat"))
																record1.value = lat;
															else
																record1.value = lon;

															// Sub-blocks are grouped by parent variable and then
															// by subvariable address; each one starts at its
															// first record's timestamp and takes the parent
															// variable's interval.
															Dictionary<string, DLBlock> blockPositionDictionary;
															if (subBlockDictionary.ContainsKey(record.variableID))
																blockPositionDictionary = subBlockDictionary[record.variableID];
															else
															{
																blockPositionDictionary = new Dictionary<string, DLBlock>();
																subBlockDictionary.Add(record.variableID, blockPositionDictionary);
															}

															DLBlock subBlock;
															if (blockPositionDictionary.ContainsKey(sv.StringAddress))
															{
																subBlock = blockPositionDictionary[sv.StringAddress];
															}
															else
															{
																double interval = var.Interval;

																subBlock = new DLBlock(record1.timeStamp, interval);
																blockPositionDictionary.Add(sv.StringAddress, subBlock);
															}

															subBlock.Enqueue(new DLEntry(record1.timeStamp, record1.value));
															LogWithTimeStamp("subBlock.Enqueue: " + sv.StringAddress + " " + record1.timeStamp + " " + record1.value);
														}
													}
												}
											}
											break;
										case 2:
											value = record.dateTimeValue;
											break;
										default:
											value = record.value;
											break;
									}
									
									DLBlock bl1;
									// There is one block per variable ID, started at its first
									// accepted row's timestamp; a variable not in varDic gets an
									// interval of 0.
									if (blockDictionary.ContainsKey(record.variableID))
									{
										bl1 = blockDictionary[record.variableID];
										lastValue[record.variableID] = value;
									}
									else
									{
										double interval = 0;
										if (varDic.ContainsKey(record.variableID))
										{
											interval = varDic[record.variableID].Interval;
										}
										bl1 = new DLBlock(record.timeStamp, interval);
										blockDictionary.Add(record.variableID, bl1);
										lastValue.Add(record.variableID, value);
									}

									bl1.Enqueue(new DLEntry(record.timeStamp,value));
								}
							}

							if (UseTransaction)
								sqlTran.Commit();
						}

						//scrivo nelle variabili l'ultimo valore letto anche se non ci sono dati nuovi
						if (blockDictionary.Count > 0)
						{
							// Every key here comes from rows filtered to varDic keys, so the
							// lookup finds a variable. A variable with subvariables and position
							// sub-blocks gets only its sub-blocks, not the main block.
							foreach (string varID in blockDictionary.Keys)
							{
								DLBlock bl = blockDictionary[varID];
								Var var = varDic[varID];

								iVarToDriver driverVar = var;
								if (var.HasSubVariables && subBlockDictionary.ContainsKey(varID))
								{
									Dictionary<string, DLBlock> subBlockDictionary1 = subBlockDictionary[varID];
									foreach (SubVariable subVar in var.SubVarsList.Values)
									{
										if (subBlockDictionary1.ContainsKey(subVar.StringAddress))
										{
											DLBlock subBlock = subBlockDictionary1[subVar.StringAddress];
											subVar.EnqueueDataLoggerBlock(subBlock);
											LogWithTimeStamp("sv.EnqueueDataLoggerBlock: " + subVar.StringAddress + " start " + subBlock.StartDateTime + " interval " + subBlock.Interval + " count " + subBlock.Count);
										}
									}
								}
								else
									driverVar.EnqueueDataLoggerBlock(bl);
							}
						}
						// Every variable, with or without new rows, is set to 0 through the forced
						// setter after each read.
						foreach (Var v in Vars)
						{
							SetVarValueByNetRequestExByForce(v, 0);
						}

						// Cleared after the commit so that the catch below does not try to roll
						// back a committed transaction.
						sqlTran = null;

						// lastDeleteData starts an hour in the past, so the first read purges at
						// once and later purges run at most once an hour.
						if (lastDeleteData.AddHours(1) < DateTime.Now)
						{
							lastDeleteData = DateTime.Now;

							//delete old records
							command = "delete from {0} where (DA_InsertTimeStamp<=@dtNotRead) or (DA_InsertTimeStamp<=@dtRead and DA_Read=1)";
							command = string.Format(command, TableName);

							SqlCommand command3 = new SqlCommand(command, MyCnn);
							command3.CommandType = CommandType.Text;

							SqlParameter par1 = command3.Parameters.Add("@dtNotRead", SqlDbType.DateTime);
							par1.Value = DateTime.Now.AddDays(-DeleteDaysNotRead);

							SqlParameter par = command3.Parameters.Add("@dtRead", SqlDbType.DateTime);
							par.Value = DateTime.Now.AddDays(-DeleteDaysRead);

							command3.ExecuteNonQuery();

							// Removes every 'vbatt' row, whatever its age or read state.
							command = "delete from {0} where DA_VariableID='vbatt'";
							command = string.Format(command, TableName);

							SqlCommand command4 = new SqlCommand(command, MyCnn);
							command4.CommandType = CommandType.Text;

							command4.ExecuteNonQuery();
						}
					}
					catch (Exception ex)
					{
						//errore nella transazione sql rollback
						try
						{
							// A rollback failure is ignored so that the original error is the one
							// logged and rethrown.
							if (UseTransaction && sqlTran != null)
								sqlTran.Rollback();
						}
						catch { }

						LogWithTimeStamp("Sql command error: " + ex.Message);
						throw ex;
					}
					finally
					{
						{
							// Releases the same semaphore that was taken above, whether the read
							// succeeded or failed.
							if (this is DeviceSM1HGenericHTTPDeviceHighPriority)
								semaphoreHighPriority.Release();
							else semaphore.Release();
						}
					}
				}
			}
		}

		/// <summary>
		/// Sets DCM_LastDeviceUpdate on every modification row of the device, so that DeviceConfig
		/// no longer counts as newer until it changes again.
		/// </summary>
		protected void AllineaDateConfigModify(DateTime d, SqlConnection MyCnn, string deviceID, string gatewayID)
		{
			try
			{
				string command = "update [CEAMTF_WEBSERVICE].[dbo].[DeviceConfigModify] set DCM_LastDeviceUpdate=@Data where DCM_DeviceID=@ID and DCM_GatewayID=@GID";

				SqlCommand MyCmd = new SqlCommand(command, MyCnn);
				MyCmd.CommandType = CommandType.Text;
				MyCmd.Parameters.Add("@ID", SqlDbType.VarChar).Value = deviceID;
				MyCmd.Parameters.Add("@GID", SqlDbType.VarChar).Value = gatewayID;
				MyCmd.Parameters.Add("@Data", SqlDbType.DateTime).Value = d;
				MyCmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				LogWithTimeStamp("AllineaDateConfigModify: " + ex.Message);
				throw ex;
			}
		}

		protected void SetChanged(DeviceConfig dc)
		{
			// Stores the loaded configuration and gives each input to the variable whose varDic
			// key equals the input ID; inputs with no matching variable are ignored.
			_DevConfigChanged = true;
			DevConfig = dc;
			foreach (Input inp in dc.inputs)
			{
				if (varDic.ContainsKey(inp.ID))
				{
					Var v = varDic[inp.ID];
					v.InpConfig = inp;
					v.SetVarConfigChanged();
				}
			}
		}

		/// <summary>
		/// Returns true if the download interval differs, or if any modified input is missing from
		/// dc or has a different sampling interval. It also returns true if an alert type of a
		/// modified input is missing or has a different value. Inputs and alerts that exist only in
		/// dc are not checked.
		/// </summary>
		protected bool ControllaModifiche(DeviceConfig dc, DeviceConfig dcModif)
		{
			if (dc.downloadInterval != dcModif.downloadInterval)
				return true;

			foreach (Input inpModif in dcModif.inputs)
			{
				bool Riscontrato = false;
				foreach (Input inp in dc.inputs)
				{
					if (inpModif.ID == inp.ID)
					{
						Riscontrato = true;
						if (inp.samplingInterval != inpModif.samplingInterval)
							return true;

						foreach (Alert alM in inpModif.alerts)
						{
							bool Riscontrato1 = false;
							foreach (Alert al in inp.alerts)
							{
								if (al.type == alM.type)
								{
									Riscontrato1 = true;
									if (al.value != alM.value)
										return true;
								}
							}

							if (!Riscontrato1)
								return true;
						}
					}
				}
				if (!Riscontrato)
					return true;
			}

			return false;
		}

		/// <summary>
		/// Each configuration row becomes one input of dc. Only the first row sets the device-wide
		/// intervals.
		/// </summary>
		protected DateTime CaricaDeviceConfig(SqlConnection MyCnn, string deviceID, string gatewayID, DeviceConfig dc)
		{
			string command = "SELECT * FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfig] where DC_DeviceID=@ID and DC_GatewayID=@GID";

			SqlDataAdapter MyDa = new SqlDataAdapter(command, MyCnn);
			MyDa.SelectCommand.Parameters.Add("@ID", SqlDbType.VarChar).Value = deviceID;
			MyDa.SelectCommand.Parameters.Add("@GID", SqlDbType.VarChar).Value = gatewayID;
			DataSet MyCfgDs = new DataSet();
			MyDa.Fill(MyCfgDs, "Configs");

			DateTime LastDeviceUpdate = DateTime.MinValue;

			foreach (DataRow rw in MyCfgDs.Tables["Configs"].Rows)
			{
				string variableID = rw["DC_VariableID"].ToString().Trim();
				Input inp = new Input();
				inp.ID = variableID;
				inp.samplingInterval = (int)rw["DC_SamplingInterval"];
				dc.inputs.Add(inp);
				DateTime LastDeviceUpdateTS = ((DateTime)rw["DC_LastDeviceUpdate"]);
				if (LastDeviceUpdateTS > LastDeviceUpdate)
					LastDeviceUpdate = LastDeviceUpdateTS;
			}

			if(MyCfgDs.Tables["Configs"].Rows.Count > 0)
			{
				DataRow rw = MyCfgDs.Tables["Configs"].Rows[0];

				dc.samplingInterval = (int)rw["DC_SamplingInterval"];
				dc.downloadInterval = (int)rw["DC_TransmissionGroup"];

				//calcolo il download interval per avere il risultato in minuti
				//samplinginterval --> secondi
				//transmissiongroup --> numero di letture
				double dlInt = (double)dc.samplingInterval * (double)dc.downloadInterval / 60.0;
				dc.downloadInterval = (int)Math.Round(dlInt);
			}

			return LastDeviceUpdate;
		}

		/// <summary>
		/// Fills dcModif from the modification rows and returns their latest timestamp, or MinValue
		/// when there are none. The download interval is taken as stored, with no conversion.
		/// </summary>
		protected DateTime CaricaDeviceConfigModify(SqlConnection MyCnn, string deviceID, string gatewayID, DeviceConfig dcModif)
		{
			try
			{
				string command = "SELECT * FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfigModify] where DCM_DeviceID=@ID and DCM_GatewayID=@GID";

				SqlDataAdapter MyDa = new SqlDataAdapter(command, MyCnn);
				MyDa.SelectCommand.Parameters.Add("@ID", SqlDbType.VarChar).Value = deviceID;
				MyDa.SelectCommand.Parameters.Add("@GID", SqlDbType.VarChar).Value = gatewayID;
				DataSet MyCfgDs = new DataSet();
				MyDa.Fill(MyCfgDs, "ConfigsModify");

				DateTime LastDeviceUpdateTSModif = DateTime.MinValue;

				foreach (DataRow rw in MyCfgDs.Tables["ConfigsModify"].Rows)
				{
					DateTime LastDeviceUpdateTSModif1 = ((DateTime)rw["DCM_LastDeviceUpdate"]);

					if (LastDeviceUpdateTSModif1 > LastDeviceUpdateTSModif)
						LastDeviceUpdateTSModif = LastDeviceUpdateTSModif1;

					// The check uses the running maximum timestamp, not only this row's timestamp.
					// An unapplied row raises the flag once that maximum is more than 30 minutes
					// old.
					if (!(Boolean)rw["DCM_Applied"]
						&& LastDeviceUpdateTSModif < DateTime.Now.AddMinutes(-30))
					{
						_DevConfigNotApplied = true;
					}


					string variableID1 = rw["DCM_VariableID"].ToString().Trim();
					Input inp = new Input();
					inp.ID = variableID1;
					inp.samplingInterval = (int)rw["DCM_SamplingInterval"];
					dcModif.inputs.Add(inp);
				}

				if (MyCfgDs.Tables["ConfigsModify"].Rows.Count > 0)
				{
					DataRow rw1 = MyCfgDs.Tables["ConfigsModify"].Rows[0];

					dcModif.samplingInterval = (int)rw1["DCM_SamplingInterval"];
					dcModif.downloadInterval = (int)rw1["DCM_DownloadInterval"];
				}

				return LastDeviceUpdateTSModif;
			}
			catch (Exception ex)
			{
				LogWithTimeStamp("CaricaDeviceConfigModify: " + ex.Message);
				throw ex;
			}
		}

		protected void CancellaDeviceConfigModify(SqlConnection MyCnn, string deviceID, string gatewayID)
		{
			try
			{
				string command = "Delete FROM [CEAMTF_WEBSERVICE].[dbo].[DeviceConfigModify] where DCM_DeviceID=@ID and DCM_GatewayID=@GID";
				SqlCommand cmd = new SqlCommand(command, MyCnn);
				cmd.Parameters.Add("@ID", SqlDbType.VarChar).Value = deviceID;
				cmd.Parameters.Add("@GID", SqlDbType.VarChar).Value = gatewayID;
				cmd.ExecuteNonQuery();

				// The table name is not qualified, so it is resolved in the connection's catalog,
				// which INITIAL_CATALOG sets.
				command = "delete from AlertsModify where ALM_GatewayID=@GatewayID and ALM_DeviceID=@DeviceID";
				cmd = new SqlCommand(command, MyCnn);
				cmd.Parameters.Add("@DeviceID", SqlDbType.VarChar).Value = deviceID;
				cmd.Parameters.Add("@GatewayID", SqlDbType.VarChar).Value = gatewayID;
				cmd.ExecuteNonQuery();
			}
			catch (Exception ex)
			{
				LogWithTimeStamp("CancellaDeviceConfigModify: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// The part after the last ":" is dropped. The rest is split on ";;" into gateway, device
		/// and optional data source. For example, "G1;;D7;;SRV:502" gives gateway G1, device D7 and
		/// data source SRV. Without ";;", the gateway and data source stay empty.
		/// </summary>
		protected void GetGatDevID(NetConfig netconfig, ref string deviceID, ref string gatewayID, ref string DataSource)
		{
			string[] dev = netconfig.Port.Address.Split(":".ToCharArray());

			deviceID = dev[0];

			if (dev.Length > 2)
			{
				for (int i = 1; i < dev.Length - 1; i++)
				{
					deviceID += ":" + dev[i];
				}
			}

			gatewayID = "";
			string[] trennerGatewayID = {";;"};
			var parts = new string[0];

			if (deviceID.Contains(";;"))
			{
				// RemoveEmptyEntries means that empty pieces between separators do not shift the
				// gateway, device and data source positions.
				parts = deviceID.Split(trennerGatewayID, StringSplitOptions.RemoveEmptyEntries);
				deviceID = parts[1];
				gatewayID = parts[0];
			}

			DataSource = "";
			if (parts.Length > 2)
				DataSource = parts[2];
		}

		private void SimpleReadRequest(int varID, TaskCommand cmd)
		{
			cmd.Args.Clear();

			cmd.Args.Add(varID);
			cmd.DriverRequest(new TaskCommandEventArgs(cmd));
		}

		#region INTERFACE IDEVICE
		/// <summary>
		/// The listener, log variables, property access, direct reads and writes, and the device
		/// window are not supported here: these members return null or do nothing.
		/// </summary>
		protected override CALRAVEL.Nodes.Devices.DeviceClientListener ClientListenerInstance(NetConfigPort configPort)
		{
			return null;
		}
		public override object GetLogVar(string Name)
		{
			return null;
		}
		public override void SetLogVar(string Name,object Value)
		{}
		public override object GetVarProp(string VarName,string PropName)
		{
			return null;
		}
		public override void SetVarProp(string VarName,string PropName,object Value)
		{}
		public override TaskAsyncResult ExecuteVarRead(string VarName)
		{
			return null;
		}
		public override TaskAsyncResult ExecuteVarWrite(string VarName,object Value)
		{
			return null;
		}
		protected override CALRAVEL.Nodes.Devices.iDeviceWindow DeviceWindowInstance
		{
			get{return null;}
		}
		/// <summary>
		/// A simulated address gets no variable. Otherwise one model variable is added, with
		/// datalogger support off and protocol values copied from the driver's short operation.
		/// </summary>
		protected override void CreateVars(VarAddress TheVarAddress)
		{
			VarConfig     varCfg=new VarConfig();

			ProtocolConfig shortOper=Parent.Parent.Driver.DefaultShortOperation;
			ProtocolConfig longOper=Parent.Parent.Driver.DefaultLongOperation;

			if(!TheVarAddress.NetConfig.Simulating)
			{
				varCfg.DataloggerSupported=false;
				TheVarAddress.VarConfig=varCfg;
				TheVarAddress.ID=VARS_SM1H.VAR_MODEL.ToString();
				TheVarAddress.EnumID=(int)VARS_SM1H.VAR_MODEL;
				_vars.Add(this,TheVarAddress).ProtocolConfig.GetValuesFrom(shortOper);
			}
		}
		public override void Init(Devices TheParent,VarAddress TheVarAddress)
		{
			// The identity fields are set before InitBase, so the base sees the model, type and
			// origin during initialisation.
			_deviceType=DEVICE_TYPE.DT_DATALOGGER;
			_deviceModel=DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE.ToString();
			_enumDeviceModel=(Int16)DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE;
			_deviceOrigin=DEVICE_ORIGIN_SM1H.DO_FIELD.ToString();

			InitBase(TheParent,TheVarAddress);

			Name="Generic Smart1 HTTP Device "+TheVarAddress.DeviceAddress;

			RegistryKey ralravikKey;

			// A 64-bit process reads the Wow6432Node view of the registry; a 32-bit process reads
			// the plain Software key.
			if (Is32Bit())
			{
				//Old way for 32bit
				ralravikKey = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
			}
			else
			{
				//new way for 64bit
				ralravikKey = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Wow6432Node").OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
			}

			// The "Data Source" value must exist, because ToString is called on it with no null
			// check.
			DataSource = ralravikKey.GetValue("Data Source").ToString();

			object test = ralravikKey.GetValue("SqlIntegratedSecurity");
			// The value must parse as a boolean, such as "True" or "False"; a missing value leaves
			// SQL login authentication in use.
			if (test != null)
				SqlIntegratedSecurity = bool.Parse(test.ToString());

			if (SqlIntegratedSecurity)
				ConnStr = "Data Source=" + DataSource + ";Integrated Security=SSPI;" + INITIAL_CATALOG;
			else
				ConnStr = "Data Source=" + DataSource + ";" + INITIAL_CATALOG + ";" + LOGIN_VALUES;

			LogWithTimeStamp("Connection string: " + HideCredentials(ConnStr));

			LoadDeleteParams();
		}

		public bool Is32Bit()
		{
			// Checks the pointer size, so the result describes the running process, not the
			// operating system.
			if (IntPtr.Size == 8)
				return false;

			return true;
		}

		protected override void Terminate()
		{}

		/// <summary>
		/// Reads the values from driver settings first, then lets the XML file beside the assembly
		/// override them. Days read are clamped to at least 0, and days not read to at least 1.
		/// </summary>
		protected void LoadDeleteParams()
		{
			if (_parent != null)
			{
				DeleteDaysRead = (int)_parent.Parent.Settings.GetVal(Address, "DeleteDaysRead", 1);
				DeleteDaysNotRead = (int)_parent.Parent.Settings.GetVal(Address, "DeleteDaysNotRead", 7);
				UseTransaction = (Boolean)_parent.Parent.Settings.GetVal(Address, "UseTransaction", true);

				if (DeleteDaysRead < 0)
					DeleteDaysRead = 0;

				if (DeleteDaysNotRead <= 0)
					DeleteDaysNotRead = 1;
			}

			try
			{
				string assemblyPath = GlobalFunctions.GetAssemblyDirectory();
				string settingsFilename = assemblyPath + "\\" + "CALRAVEL.Smart1.HTTP.WrapperLib.xml";

				if (File.Exists(settingsFilename))
				{
					XmlDocument doc = new XmlDocument();
					// With no resolver, external references in the file are not loaded.
					doc.XmlResolver = null;
					doc.Load(settingsFilename);

					XmlNodeList obj = doc.GetElementsByTagName("Setting");
					for (int it = 0; it < obj.Count; it++)
					{
						XmlNode nd = obj[it];

						// Each Setting element's first attribute names the setting, and its first
						// child holds the value; unknown names are ignored.
						switch (nd.Attributes[0].Value)
						{
							case "DeleteDaysRead":
								DeleteDaysRead = Convert.ToInt32(nd.FirstChild.InnerXml);
								break;
							case "DeleteDaysNotRead":
								DeleteDaysNotRead = Convert.ToInt32(nd.FirstChild.InnerXml);
								break;
							case "UseTransaction":
								UseTransaction = Convert.ToBoolean(nd.FirstChild.InnerXml);
								break;
						}
					}

					if (DeleteDaysRead < 0)
						DeleteDaysRead = 0;

					if (DeleteDaysNotRead <= 0)
						DeleteDaysNotRead = 1;
				}
			}
			catch (Exception except)
			{
				// A parse or load error is logged and ignored, keeping any values assigned before
				// it.
				LogWithTimeStamp("LoadDeleteParams Exception: " + except.Message);
			}
		}

		/// <summary>
		/// Both accessors always throw.
		/// </summary>
		public override bool Tracing
		{
			get
			{
				throw new Exception("The method or operation is not implemented.");
			}
			set
			{
				throw new Exception("The method or operation is not implemented.");
			}
		}

		public override string DeviceModel
		{
			get{return _deviceModel;}
		}

		public override string DeviceOrigin
		{
			get{return _deviceOrigin;}
		}

		public override DEVICE_TYPE DeviceType
		{
			get{return _deviceType;}
		}

		public override Int16 EnumDeviceModel
		{
			get{return _enumDeviceModel;}
		}
		#endregion
		/// <summary>
		/// Static, so these semaphores are shared by every instance; the count of one allows a
		/// single holder at a time.
		/// </summary>
		private static SemaphoreSlim semaphore = new SemaphoreSlim(1, 1);
		private static SemaphoreSlim semaphoreHighPriority = new SemaphoreSlim(1, 1);

		/// <summary>
		/// Starts an hour in the past so that the first datalogger read runs the purge.
		/// </summary>
		private DateTime lastDeleteData = DateTime.Now.AddHours(-1);

	}
}
