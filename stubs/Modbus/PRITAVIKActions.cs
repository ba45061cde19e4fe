// Stand-in for the outside Modbus library's action list (PRITAVIKActions): the Modbus actions a var read takes.
// Only the members the driver (008) calls.
using System.Collections;
using System.Collections.Generic;

namespace CALRAVEL.Modbus
{
    public enum PRITAVIKActionType
    {
        CWST_FC3 = 3,
        CWSACTIONTYPE_READ_HOLDING_REGISTERS = CWST_FC3,
    }

    public class PRITAVIKAction
    {
        internal PRITAVIKAction(PRITAVIKActions parent) { Parent = parent; }
        public PRITAVIKActions Parent { get; private set; }
    }

    public class PRITAVIKActions : IEnumerable<PRITAVIKAction>
    {
        private readonly List<PRITAVIKAction> _items = new List<PRITAVIKAction>();

        public PRITAVIKAction Add(PRITAVIKActionType type)
        {
            PRITAVIKAction action = new PRITAVIKAction(this);
            _items.Add(action);
            return action;
        }

        public IEnumerator<PRITAVIKAction> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
