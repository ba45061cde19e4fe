namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	//--------------------------------------------------------------------------------
	//
	// Devices: data bank device (DEVICE_ENUM_MODEL_XXX.DM_XXX)
	//
	//--------------------------------------------------------------------------------
	public enum DEVICE_BANK_SM1H: short
	{
		//--------------------------------------------------------------------------------
		//
		// Device data bank.
		// (please, leave some gaps between devices, for putting more 
		// device banks if you need them)
		//
		//--------------------------------------------------------------------------------
		DB_NORMAL = 1
	}
}
