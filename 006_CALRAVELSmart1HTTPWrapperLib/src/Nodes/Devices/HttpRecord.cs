/*
 * Holds one timestamped reading keyed by device, gateway and variable IDs, with its value kept as
 * float, text or date-time fields.
 */
using System;

namespace CALRAVEL.Smart1.HTTP.WrapperLib.Nodes.Devices
{
    public class HttpRecord
    {
        public long ID;
        public DateTime timeStamp;
        public string deviceID;
        public string gatewayID;
        public string variableID;
        public float value;
        public string textValue;
        public DateTime dateTimeValue;
        public bool read;
        public int varType;
    }
}
