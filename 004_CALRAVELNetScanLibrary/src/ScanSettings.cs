/*
 * Holds the parameters of an address scan, defaulting to addresses 1 to 255, three retries and a
 * timeout of 1000; the constructor binds the address to a network configuration.
 */
using CALRAVEL.Nodes.Drivers;
using CALRAVEL.Vars;
using System;

namespace CALRAVEL.NetScanLibrary
{
    public class ScanSettings
    {
        public CALRAVEL.Vars.VarAddress TheVarAddress;
        public int FromAddress = 1;
        public int ToAddress = 255;
        public short Retry = 3;
        public int Timeout = 1000;
        public int WaitBetweenDifferentBaudRateMsecs = 1000;
        public String BaseIPAddress = "";
        public ScanSettings(NetConfig theNetConfig)
        {
            // The device model and ID start as fixed placeholder strings.
            TheVarAddress.NetConfig = theNetConfig;
            TheVarAddress.DeviceModel = "DM_UNKNOWN";
            TheVarAddress.ID = "VAR_MODEL";
        }
    }
}
