// Stand-in for ZabutLegacy.Calcara's task engine (outside library, not served by any registry).
// A Task wraps a TaskCommand; a TaskExecution puts it in a TaskQueue with a priority and hands the
// caller a TaskAsyncResult that completes once the task has run or been cancelled.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

namespace ZabutLegacy.Calcara
{
    /// <summary>Lower value runs first.</summary>
    public enum TASK_PRIORITY
    {
        TP_1_HIGH = 0, HIGH_LOWLATENCY = 0, RealTime = 0,
        TP_HIGH = 10, PRIORITYASYNCCMD = 10,
        TP_NORMAL = 50, NORMAL = 50, PRIORITY_NORMAL = 50, TP_STANDARD = 50, TSP_NORMAL = 50, TASK_NORMAL = 50, TP_95_NORMALDEVICE = 50,
        MEDIUM = 60, MEDIUM_PRIORITY = 60,
        TP_ROUTINE = 80, LOW = 80,
        PRIORITY_MIN = 90, NetRequestLowest = 90
    }

    public class TaskCommandEventArgs : EventArgs
    {
        public TaskCommandEventArgs(TaskCommand cmd) { Command = cmd; }
        public TaskCommand Command { get; private set; }
    }

    public abstract class TaskCommand : IDisposable
    {
        private static long _lastId;
        private readonly long _id = Interlocked.Increment(ref _lastId);
        private readonly ArrayList _args = new ArrayList();
        private readonly ArrayList _rtnArgs = new ArrayList();

        public object ID { get { return _id; } }
        public ArrayList Args { get { return _args; } }
        public ArrayList RtnArgs { get { return _rtnArgs; } }
        public virtual Exception Exception { get; set; }
        public virtual bool Success { get; set; }
        private readonly ManualResetEvent _cancel = new ManualResetEvent(false);
        /// <summary>Set once the command is cancelled; long work polls it with WaitOne(0).</summary>
        public ManualResetEvent Cancel { get { return _cancel; } }
        public bool Cancelled { get { return _cancel.WaitOne(0); } }

        public virtual void Execute() { }
        /// <summary>Reports how far the work got; an embedded task forwards it to its Progress event.</summary>
        public virtual void Progress(TaskProgressEventArgs e) { }

        protected virtual void Dispose(bool disposing) { }
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
    }

    public class Task : IDisposable
    {
        private readonly ManualResetEvent _done = new ManualResetEvent(false);
        private volatile bool _executed;
        private volatile bool _cancelled;

        public Task() { }
        public TaskCommand Command { get; set; }
        public bool Executed { get { return _executed; } }
        public bool Cancelled { get { return _cancelled; } }
        internal WaitHandle Done { get { return _done; } }

        /// <summary>Runs the command on the calling thread; a command exception fails the task.</summary>
        public void RunSync()
        {
            if (_cancelled) return;
            try { Command.Execute(); }
            catch (Exception ex) { Command.Exception = ex; Command.Success = false; }
            finally { _executed = true; _done.Set(); }
        }

        public bool Cancel()
        {
            _cancelled = true;
            if (Command != null) { Command.Cancel.Set(); Command.Success = false; }
            _done.Set();
            return true;
        }

        /// <summary>Address of the device the task is sent to.</summary>
        public string DeviceAddress { get; set; }
        private readonly List<KeyValuePair<Task, object>> _linked = new List<KeyValuePair<Task, object>>();
        /// <summary>Tasks whose result is taken from this one, each with the object it serves.</summary>
        public IList<KeyValuePair<Task, object>> LinkedTasks { get { return _linked; } }
        public void LinkTask(Task task, object target) { _linked.Add(new KeyValuePair<Task, object>(task, target)); }
        public Task Clone() { var t = (Task)MemberwiseClone(); return t; }

        /// <summary>Disposing a task disposes its command.</summary>
        protected virtual void Dispose(bool disposing) { if (disposing && Command != null) Command.Dispose(); }
        public void Dispose() { Dispose(true); GC.SuppressFinalize(this); }
    }

    /// <summary>Completion handle of a queued task.</summary>
    public class TaskAsyncResult : IAsyncResult
    {
        private readonly Task _task;
        public TaskAsyncResult(Task task) { _task = task; }

        public Task Task { get { return _task; } }
        public bool IsCompleted { get { return _task.Executed || _task.Cancelled; } }
        public bool Success { get { return IsCompleted && _task.Command != null && _task.Command.Success && _task.Command.Exception == null; } }
        public Exception Error { get { return _task.Command == null ? null : _task.Command.Exception; } }
        public TaskCommand Command { get { return _task.Command; } }
        /// <summary>The first value the command returned, if any.</summary>
        public object Value { get { return Command == null || Command.RtnArgs.Count == 0 ? null : Command.RtnArgs[0]; } }
        public bool WaitForComplete(int msecs) { _task.Done.WaitOne(msecs); return IsCompleted; }
        public bool WaitForComplete() { return WaitForComplete(Timeout.Infinite); }
        public static bool WaitForComplete(TaskAsyncResult ar) { return ar != null && ar.WaitForComplete(); }

        public object AsyncState { get { return _task; } }
        public WaitHandle AsyncWaitHandle { get { return _task.Done; } }
        public bool CompletedSynchronously { get { return false; } }
    }

    public class TaskExecution : IDisposable
    {
        private static long _sequence;
        internal readonly long Sequence = Interlocked.Increment(ref _sequence);

        public TaskExecution(Task task, TASK_PRIORITY priority, double msecsTimeout, bool asyncResultByTask)
        {
            Task = task;
            Priority = priority;
            MSecsTimeout = msecsTimeout;
            AsyncResult = new TaskAsyncResult(task);
        }
        public Task Task { get; private set; }
        public TASK_PRIORITY Priority { get; private set; }
        public double MSecsTimeout { get; private set; }
        public TaskAsyncResult AsyncResult { get; private set; }
        /// <summary>Disposing an execution disposes its task.</summary>
        public void Dispose() { if (Task != null) Task.Dispose(); }
    }

    /// <summary>Passive priority queue: the owner locks it and runs items from index 0.</summary>
    public class TaskQueue
    {
        private readonly List<TaskExecution> _items = new List<TaskExecution>();

        public int Count { get { return _items.Count; } }

        public void Enqueue(TaskExecution te)
        {
            int i = _items.Count;
            while (i > 0 && _items[i - 1].Priority > te.Priority) i--;
            _items.Insert(i, te);
        }
        public TaskExecution Dequeue()
        {
            if (_items.Count == 0) return null;
            var te = _items[0];
            _items.RemoveAt(0);
            return te;
        }
        public TaskExecution Item(int index) { return _items[index]; }
        public bool Contains(TaskExecution te) { return _items.Contains(te); }
        public bool Contains(Task task) { return _items.Exists(te => te.Task == task); }
        public void Remove(TaskExecution te) { _items.Remove(te); }
        public void Remove(Task task) { _items.RemoveAll(te => te.Task == task); }
    }
}
