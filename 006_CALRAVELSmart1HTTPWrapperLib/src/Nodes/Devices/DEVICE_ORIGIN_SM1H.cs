using ZabutLegacy.Adranon;

using CALRAVEL.Exceptions;
using CALRAVEL.Metabase;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	//--------------------------------------------------------------------------------
	//
	// Devices: device origin (if the device comes from a data communication,
	// from a file importation...)
	//
	//--------------------------------------------------------------------------------
	public enum DEVICE_ORIGIN_SM1H
	{
		/// <summary>
		/// Stored through ToString, so the names are used as text and renaming a member changes the
		/// stored value.
		/// </summary>
		DO_FIELD = 0,

		// file configuration type
		DO_FILE
	}
}
