// Stand-in for StruttureDati.Datalogger (outside library, not served by any registry):
// a datalogger block is a start time, a sampling interval and a FIFO of timed entries.
using System;
using System.Collections.Generic;

namespace StruttureDati.Datalogger
{
    [Serializable]
    public class DLEntry
    {
        public DLEntry(DateTime time, object value) { Time = time; Value = value; }
        public DateTime Time { get; set; }
        public object Value { get; set; }
    }

    [Serializable]
    public class DLBlock
    {
        private readonly Queue<DLEntry> _entries = new Queue<DLEntry>();

        public DLBlock(DateTime time, object interval) { Time = time; Interval = interval; }
        public DateTime Time { get; set; }
        /// <summary>The block's start, the same as Time.</summary>
        public DateTime StartDateTime { get { return Time; } }
        public object Interval { get; set; }
        public int Count { get { lock (_entries) return _entries.Count; } }

        public void Enqueue(DLEntry entry) { lock (_entries) _entries.Enqueue(entry); }
        /// <summary>True while entries are left to dequeue.</summary>
        public bool Read() { return Count > 0; }
        public DLEntry Dequeue() { lock (_entries) return _entries.Count > 0 ? _entries.Dequeue() : null; }
    }
}
