/*
 * Synchronises a device's configuration into a SQL Server database. SetDeviceConfig applies the
 * new config through the base class and loads the stored one. If the two differ, it rewrites each
 * input's settings and alert rows inside a single transaction. Init sets this model's identity,
 * marks the device as synchro and builds ConnStr from a registry value, so Init must run before
 * SetDeviceConfig opens its connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Vars;
using Microsoft.Win32;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	/// <summary>
	/// Classe Generica HTTP Device Synchro, implementa il device per il protocollo HTTP
	/// </summary>
	class DeviceSM1HGenericHTTPDeviceSynchro : DeviceSM1HGenericHTTPDevice
	{
		/// <summary>
		/// Returns true on every path that does not throw. Connection, query and commit errors are
		/// logged with a timestamp and rethrown.
		/// </summary>
		public override bool SetDeviceConfig(CALRAVEL.Nodes.Devices.DeviceConfig dc)
		{
			// The base class applies dc first, and its return value is not used.
			base.SetDeviceConfig(dc);

			// The connection is disposed when the using block ends, including after the early
			// return when nothing changed.
			using (SqlConnection Conn = new SqlConnection(ConnStr))
			{
				try
				{
					Conn.Open();
				}
				catch (Exception ex)
				{
					this.LogWithTimeStamp("Connection error: " + ex.Message);
					throw ex;
				}

				try
				{
					string DEV_DeviceID = "";
					string DEV_GatewayID = "";
					string DEV_Version = "";
					NetConfig nc = new NetConfig();
					// Only the first variable's NetConfig is read. With no variables, the freshly
					// built NetConfig is passed on instead.
					foreach (CALRAVEL.Vars.Var var in Vars)
					{
						nc = var.Address.NetConfig;
						break;
					}

					// The three IDs start empty and are passed by reference so GetGatDevID can set
					// them from that NetConfig.
					this.GetGatDevID(nc, ref DEV_DeviceID, ref DEV_GatewayID, ref DEV_Version);


					CALRAVEL.Nodes.Devices.DeviceConfig dbDeviceConfig = new CALRAVEL.Nodes.Devices.DeviceConfig();
					// The stored configuration for this device and gateway is loaded so
					// ControllaModifiche can compare it with dc. When that returns false, nothing
					// is written and no transaction is started.
					CaricaDeviceConfig(Conn, DEV_DeviceID, DEV_GatewayID, dbDeviceConfig);

					if (!ControllaModifiche(dbDeviceConfig, dc))
					{
						return true;
					}

					//Iniziando la transazione viene impostato un lock sul database, a seguito dell'update del parametro LastDeviceUpdate
					SqlTransaction transaction = null;

					string sqlP_UpsertConfig = "UPDATE_DEVICECONFIGMODIFY";

					transaction = Conn.BeginTransaction();

					// Captured once, so every procedure call and alert row written in this sync
					// carries the same timestamp.
					DateTime lastDeviceUpdate = DateTime.Now;

					// With no inputs the loop is skipped, and the empty transaction is still
					// committed below.
					if (dc.inputs != null && dc.inputs.Count > 0)
					{
						try
						{
							for (int i = 0; i < dc.inputs.Count; i++)
							{
								CALRAVEL.Nodes.Devices.Input input = dc.inputs[i];

								//Per prima cosa, aggiorniamo DeviceConfigModify

								SqlCommand Cmd = new SqlCommand(sqlP_UpsertConfig, Conn);

								Cmd.CommandType = CommandType.StoredProcedure;

								Cmd.Parameters.Add("@LastDeviceUpdate", SqlDbType.DateTime).Value = lastDeviceUpdate;
								Cmd.Parameters.Add("@DeviceID", SqlDbType.VarChar, 100).Value = DEV_DeviceID;
								Cmd.Parameters.Add("@GatewayID", SqlDbType.VarChar, 100).Value = DEV_GatewayID;
								Cmd.Parameters.Add("@VariableID", SqlDbType.VarChar, 100).Value = input.ID;
								Cmd.Parameters.Add("@SamplingInterval", SqlDbType.Int).Value = dc.samplingInterval;
								Cmd.Parameters.Add("@DownloadInterval", SqlDbType.Int).Value = dc.downloadInterval;

								Cmd.Transaction = transaction;

								Cmd.ExecuteNonQuery();

								//Poi azzeriamo tutti gli allarmi per quel device e quella variabile

								SqlCommand CmdAlert = new SqlCommand("delete from AlertsModify where ALM_GatewayID=@GatewayID and ALM_DeviceID=@DeviceID and ALM_VariableID=@VariableID", Conn);

								CmdAlert.CommandType = CommandType.Text;

								CmdAlert.Parameters.Add("@DeviceID", SqlDbType.VarChar, 100).Value = DEV_DeviceID;
								CmdAlert.Parameters.Add("@GatewayID", SqlDbType.VarChar, 100).Value = DEV_GatewayID;
								CmdAlert.Parameters.Add("@VariableID", SqlDbType.VarChar, 100).Value = input.ID;

								CmdAlert.Transaction = transaction;

								// Deleting the variable's alert rows before inserting makes the
								// table mirror the current list, so alerts dropped from dc
								// disappear rather than linger.
								CmdAlert.ExecuteNonQuery();

								//E successivamente andiamo ad aggiungere tutti gli allarmi attuali

								if (input.alerts != null && input.alerts.Count > 0)
								{
									for (int j = 0; j < input.alerts.Count; j++)
									{
										if (input.alerts[j] != null)
										{
											//Isertiamo i valore nella tabella AlertsModify
											
											SqlCommand CmdInsertAlert = new SqlCommand(
												"insert into AlertsModify (ALM_DeviceID,ALM_GatewayID,ALM_VariableID,ALM_AlertID,ALM_Type,ALM_Value,ALM_Delay,ALM_TimeSlot,ALM_LastDeviceUpdate) values (@DeviceID,@GatewayID,@VariableID,@AlertID,@Type,@Value,@Delay,@TimeSlot,@LastDeviceUpdate)", Conn);

											CmdInsertAlert.CommandType = CommandType.Text;

											CmdInsertAlert.Parameters.Add("@LastDeviceUpdate", SqlDbType.DateTime).Value = lastDeviceUpdate;

											CmdInsertAlert.Parameters.Add("@DeviceID", SqlDbType.VarChar, 100).Value = DEV_DeviceID;
											CmdInsertAlert.Parameters.Add("@GatewayID", SqlDbType.VarChar, 100).Value = DEV_GatewayID;
											CmdInsertAlert.Parameters.Add("@VariableID", SqlDbType.VarChar, 100).Value = input.ID;

											// AlertID is the position in the list plus one. Null
											// entries are skipped but still use up a position, so
											// alerts [a, null, b] are stored with IDs 1 and 3.
											CmdInsertAlert.Parameters.Add("@AlertID", SqlDbType.Int).Value = j + 1;
											CmdInsertAlert.Parameters.Add("@Type", SqlDbType.VarChar, 100).Value = input.alerts[j].type;
											CmdInsertAlert.Parameters.Add("@Value", SqlDbType.Real).Value = input.alerts[j].value;
											CmdInsertAlert.Parameters.Add("@Delay", SqlDbType.Int).Value = input.alerts[j].delay;
											CmdInsertAlert.Parameters.Add("@TimeSlot", SqlDbType.Int).Value = input.alerts[j].timeSlot;

											CmdInsertAlert.Transaction = transaction;

											CmdInsertAlert.ExecuteNonQuery();
										}
									}
								}
							}
						}
						catch (Exception ex)
						{
							if (transaction != null)
							{
								// A failure on any input rolls back the rows written for all
								// inputs, so a failed sync leaves none of its changes behind.
								transaction.Rollback();
							}

							this.LogWithTimeStamp("Sql query error: " + ex.Message);
							throw ex;
						}
					}

					try
					{
						transaction.Commit();
					}
					catch (Exception ex)
					{
						if (transaction != null)
						{
							transaction.Rollback();
						}

						this.LogWithTimeStamp("Sql Commit error: " + ex.Message);
						throw ex;
					}

				}
				catch (Exception ex)
				{
					// Errors already logged by the inner handlers pass through here too and are
					// logged a second time.
					this.LogWithTimeStamp("Sql query error: " + ex.Message);
					throw ex;
				}
			}

			return true;
		}
		/// <summary>
		/// Sets this model's type, model name, enum value and origin before calling InitBase.
		/// </summary>
		override public void Init(CALRAVEL.Nodes.Devices.Devices TheParent, VarAddress TheVarAddress)
		{
			// Assegno i parametri specifici di questo tipo di device
			_deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.HARDWARE;
			_deviceModel = DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_SYNCHRO.ToString();
			_enumDeviceModel = (int)DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_SYNCHRO;
			_deviceOrigin = DEVICE_ORIGIN_SM1H.DO_FIELD.ToString();

			// Chiamo l'Init della classe base
			base.InitBase(TheParent, TheVarAddress);

			// The address is appended with no separator, so DeviceAddress 7 gives "Generic Smart1
			// HTTP Device Synchro7".
			this.Name = "Generic Smart1 HTTP Device Synchro" + TheVarAddress.DeviceAddress;

			_synchro = true;

			RegistryKey regChiaviDB;

			// Is32Bit picks the registry path: the subkey directly under Software, or the same
			// path under Wow6432Node otherwise.
			if (Is32Bit())
			{
				regChiaviDB = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
			}
			else
			{
				regChiaviDB = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Wow6432Node")
					.OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
			}

			DataSource = regChiaviDB.GetValue("Data Source").ToString();

			// ConnStr joins the registry's Data Source value with a fixed catalog and login, and
			// SetDeviceConfig connects with it.
			ConnStr = @"Data Source=" + DataSource + ";Initial Catalog=CEAMTF_WEBSERVICE;User ID=telecontrol_user;Password=<password>";

			LoadDeleteParams();
		}
	}
}
