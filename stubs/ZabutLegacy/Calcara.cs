// Stand-in for ZabutLegacy.Calcara's helpers (outside library, not served by any registry):
// a restartable worker thread, a polled deadline timer, assembly scanning and event invocation.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Threading;

namespace ZabutLegacy.Calcara
{
    public delegate void DoWorkEventHandler(ManualResetEvent CancelThread);

    /// <summary>Raises DoWork over and over on a background thread until cancelled.</summary>
    public class ContinuusThread
    {
        private readonly string _name;
        private Thread _thread;
        private ManualResetEvent _cancel = new ManualResetEvent(false);
        private ThreadPriority _priority = ThreadPriority.Normal;

        public event DoWorkEventHandler DoWork;

        public ContinuusThread(string name) { _name = name; }

        public ThreadPriority Priority
        {
            set { _priority = value; var t = _thread; if (t != null && t.IsAlive) t.Priority = value; }
        }

        public bool IsRunning { get { var t = _thread; return t != null && t.IsAlive; } }

        public void Start()
        {
            if (IsRunning) return;
            var cancel = new ManualResetEvent(false);
            _cancel = cancel;
            _thread = new Thread(() => Loop(cancel)) { Name = _name, IsBackground = true, Priority = _priority };
            _thread.Start();
        }

        private void Loop(ManualResetEvent cancel)
        {
            while (!cancel.WaitOne(0))
            {
                var h = DoWork;
                if (h != null) h(cancel); else Thread.Sleep(10);
            }
        }

        public void Cancel() { Cancel(Timeout.Infinite); }

        /// <summary>True when the thread stopped within msecs.</summary>
        public bool Cancel(int msecs)
        {
            _cancel.Set();
            var t = _thread;
            if (t == null || t == Thread.CurrentThread) return true;
            return t.Join(msecs);
        }

        public void Abort()
        {
            _cancel.Set();
            var t = _thread;
            if (t != null && t != Thread.CurrentThread && !t.Join(1000)) { try { t.Abort(); } catch (Exception) { } }
        }
    }

    /// <summary>A polled deadline: Timeout turns True once enabled and elapsed.</summary>
    public class TimerTimeout
    {
        private readonly Stopwatch _sw = new Stopwatch();
        private double _interval;
        private bool _enabled;

        public TimerTimeout() { }
        public TimerTimeout(double msecs) { _interval = msecs; }

        public double Interval { get { return _interval; } set { _interval = value; } }
        public bool Enabled
        {
            get { return _enabled; }
            set { if (value && !_enabled) _sw.Restart(); _enabled = value; }
        }
        public void Start() { _enabled = true; _sw.Restart(); }
        public void Start(double msecs) { _interval = msecs; Start(); }
        public void Stop() { _enabled = false; }
        public void SetEx(double msecs, bool enabled) { _interval = msecs; _enabled = enabled; _sw.Restart(); }
        public double MSecsRemaining { get { return _interval - _sw.Elapsed.TotalMilliseconds; } }
        public bool Timeout { get { return _enabled && MSecsRemaining <= 0; } }
    }

    public static class AssemblyEx
    {
        public static Assembly LoadAssembly(string path)
        {
            return Assembly.LoadFrom(System.IO.Path.GetFullPath(path));
        }

        /// <summary>Types whose base chain holds a class of that short name.</summary>
        public static List<Type> FindAnyObjectInheritingFrom(Assembly asm, string baseName)
        {
            return asm.GetTypes().Where(t => t.IsClass && !t.IsAbstract && Inherits(t, baseName)).ToList();
        }

        private static bool Inherits(Type t, string baseName)
        {
            for (var b = t.BaseType; b != null; b = b.BaseType)
                if (b.Name == baseName) return true;
            return false;
        }

        /// <summary>Types that implement an interface of that short name.</summary>
        public static List<Type> FindObjectImplementingInterface(Assembly asm, string ifaceName)
        {
            return asm.GetTypes().Where(t => t.IsClass && !t.IsAbstract && t.GetInterfaces().Any(i => i.Name == ifaceName)).ToList();
        }
    }

    /// <summary>Raises an event to each of its handlers; a missing handler raises nothing.</summary>
    public class InvocationHelper<TDelegate> where TDelegate : class
    {
        public static void Invoke(TDelegate handler) { Invoke(handler, new object[0]); }

        public static void Invoke(TDelegate handler, object[] args)
        {
            var d = handler as Delegate;
            if (d == null) return;
            foreach (var h in d.GetInvocationList())
            {
                var target = h.Target as System.ComponentModel.ISynchronizeInvoke;
                if (target != null && target.InvokeRequired) target.Invoke(h, args);
                else h.DynamicInvoke(args);
            }
        }
    }
}
