using CALRAVEL.Exceptions;
using CALRAVEL.Vars;
using CALRAVEL.Metabase;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
	//--------------------------------------------------------------------------------
	//
	// Vars: type of variable value
	//
	//--------------------------------------------------------------------------------
	public enum VAR_VALUE_TYPE_SM1H: short
	{
		/// <summary>
		/// Candidate codes for HttpRecord.varType, which selects the value field that holds a
		/// reading.
		/// </summary>
		VVT_FLOAT = 1,				//	float
		VVT_INTEGER = 2,			//	int
		VVT_DIGITAL = 3,			//	bool
		VVT_DATETIME = 4,			//	datetime
		VVT_TEXT = 5,				//	string
		VVT_POSITION = 6,			//	generic OPC string
	}
}
