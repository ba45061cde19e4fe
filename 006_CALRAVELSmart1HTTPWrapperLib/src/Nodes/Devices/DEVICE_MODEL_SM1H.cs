using CALRAVEL.Exceptions;
using CALRAVEL.Metabase;
using CALRAVEL.Nodes.Drivers;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	//--------------------------------------------------------------------------------
	//
	// Devices: enum device list (supported models)
	//
	//--------------------------------------------------------------------------------
	[DriverMetaDevicesAttribute("Smart1 HTTP CALRAVEL Driver")]
	public enum DEVICE_MODEL_SM1H: int
	{
		/// <summary>
		/// Parse fallback used by DevicesSM1H.Add; it maps to the generic device rather than an
		/// error.
		/// </summary>
		DM_UNKNOWN = 0,

		//--------------------------------------------------------------------------------
		// HTTP generic - istanza base HTTP, implementa le proprietà comuni del device
		//--------------------------------------------------------------------------------
		[DriverMetaDeviceAttribute()]
		DM_SM1H_GENERIC_SMART1_HTTP_DEVICE = 1,

		//--------------------------------------------------------------------------------
		// HTTP Device che implementa la sincronizzazione della configurazione
		//--------------------------------------------------------------------------------
		[DriverMetaDeviceAttribute()]
		DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_SYNCHRO = 2,

		//--------------------------------------------------------------------------------
		// HTTP Device che divide i dati ed imposta la priorita' ad alta su tutti i pacchetti inviati all'Http Handler
		//--------------------------------------------------------------------------------
		[DriverMetaDeviceAttribute()]
		DM_SM1H_GENERIC_SMART1_HTTP_DEVICE_HIGH_PRIORITY = 3,
	}
}
