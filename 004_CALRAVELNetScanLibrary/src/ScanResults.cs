/*
 * Holds one scan's outcome: the address scanned, the retry count and timeout used, and a list of
 * collected strings; retry and timeout are fixed at construction and read-only afterwards.
 */
using CALRAVEL.Vars;
using System.Collections.Generic;

namespace CALRAVEL.NetScanLibrary
{
    [System.Serializable]
    public class ScanResults
    {
        public CALRAVEL.Vars.VarAddress TheVarAddress;

        private short _retry;
        public short Retry { get { return _retry; } }

        private int _timeout;
        public int Timeout { get { return _timeout; } }

        public List<string> vars = new List<string>();

        public ScanResults(CALRAVEL.Vars.VarAddress theVarAddress, short retry, int timeout, List<string> ivars)
        {
            TheVarAddress = theVarAddress;
            _retry = retry;
            _timeout = timeout;

            // Stores the caller's list itself rather than a copy, so later changes on either side
            // are shared; a null argument leaves vars null.
            vars = ivars;
        }

        /// <summary>
        /// Leaves vars as the empty list from its initializer.
        /// </summary>
        public ScanResults(CALRAVEL.Vars.VarAddress theVarAddress, short retry, int timeout)
        {
            TheVarAddress = theVarAddress;
            _retry = retry;
            _timeout = timeout;
        }
    }
}
