/*
 * Checks a network configuration before a node uses it, and returns any problem as an exception
 * object instead of throwing it, so the caller decides whether to throw.
 */
using System.Net.Sockets;
using CALRAVEL.Exceptions;
using CALRAVEL.Nodes.Drivers;

namespace CALRAVEL.Smart1.Modbus.WrapperLib
{
    public static class Globals
    {
        public static CALRAVELException ValidateNetConfig(NetConfig netConfig)
        {
            // This stays null unless a check fails, so a null result means the configuration
            // passed.
            CALRAVELException retVal = null;

            //check netConfig for validity
            if (netConfig.Port.Settings == null)
            {
                retVal = new CALRAVELException(CALRAVEL_ERR.E_INVALIDARG, "NetConfig.Port.Settings is null!");
            }
            return retVal;
        }
    }
}
