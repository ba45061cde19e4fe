// Stand-in for the outside Modbus library's SlaveException: a slave's exception reply (function | 0x80, code).
using System;

namespace CALRAVEL.Modbus
{
    public class SlaveException : Exception
    {
        public SlaveException(byte functionCode, byte slaveExceptionCode)
            : base(string.Format("Modbus slave exception {0} to function {1}", slaveExceptionCode, functionCode))
        {
            FunctionCode = functionCode;
            SlaveExceptionCode = slaveExceptionCode;
        }

        public byte FunctionCode { get; private set; }
        public byte SlaveExceptionCode { get; private set; }
    }
}
