using System.Data;
using System.Data.SqlClient;

using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Vars;
using Microsoft.Win32;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	/// <summary>
	/// Classe Generica HTTP Device ad alta priorita', implementa il device per il protocollo HTTP
	/// </summary>
	class DeviceSM1HGenericHTTPDeviceHighPriority : DeviceSM1HGenericHTTPDevice
	{
		override public void Init(CALRAVEL.Nodes.Devices.Devices TheParent, VarAddress TheVarAddress)
		{
			// Assegno i parametri specifici di questo tipo di device
			_deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.HARDWARE;
			_deviceModel = DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_HIGH_PRIORITY.ToString();
			_enumDeviceModel = (int)DEVICE_MODEL_SM1H.DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_HIGH_PRIORITY;
			_deviceOrigin = DEVICE_ORIGIN_SM1H.DO_FIELD.ToString();

			// Chiamo l'Init della classe base
			base.InitBase(TheParent, TheVarAddress);

			// The address is appended with no separator, so address 7 gives "...High Priority7".
			this.Name = "Generic Smart1 HTTP Device High Priority" + TheVarAddress.DeviceAddress;

			_synchro = true;

			RegistryKey regChiaviDB;

			// Only the registry branch differs here; Is32Bit decides whether the key is read
			// directly or under Wow6432Node.
			if (Is32Bit())
			{
				regChiaviDB = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
			}
			else
			{
				regChiaviDB = Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Wow6432Node")
					.OpenSubKey("Ralravik").OpenSubKey("Telecontrollo");
			}

			// Throws if any subkey along the path or the "Data Source" value is missing, so Init
			// fails before LoadDeleteParams.
			DataSource = regChiaviDB.GetValue("Data Source").ToString();

			ConnStr = @"Data Source=" + DataSource + ";Initial Catalog=CEAMTF_WEBSERVICE;User ID=telecontrol_user;Password=<password>";

			LoadDeleteParams();
		}
	}
}
