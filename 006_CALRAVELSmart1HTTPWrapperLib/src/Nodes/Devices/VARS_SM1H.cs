namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	//--------------------------------------------------------------------------------
	//
	// Var: device variables list
	//
	//--------------------------------------------------------------------------------
	public enum VARS_SM1H
	{
		// **********
		// DEVICE COMMON
		// **********
		VAR_MODEL = 0,
	}
}
