// Stand-in for ZabutLegacy.Calcara's EmbeddedCommandTask (outside library, not served by any
// registry): runs the caller's DoWork handler with a command on a worker thread (RunAsync) or on
// the calling thread (RunSync), forwards the command's Progress, raises Complete at the end, and
// signals the command's Cancel event on Cancel().
using System;
using System.Threading;

namespace ZabutLegacy.Calcara
{
    public delegate void d_TaskDoWork(TaskCommandEventArgs args, ref bool success);
    public delegate void d_TaskProgress(TaskProgressEventArgs args);
    public delegate void d_TaskComplete(TaskEventArgs args);

    public class TaskProgressEventArgs : EventArgs
    {
        public TaskProgressEventArgs(string text, long value, long low, long high)
        {
            Text = text; ProgressCountLow = low; ProgressCountHigh = high; PercentComplete = value;
        }
        public string Text { get; private set; }
        public long ProgressCountLow { get; private set; }
        public long ProgressCountHigh { get; private set; }
        /// <summary>The count reached, between low and high: callers set a progress bar's range to low..high and its value to this.</summary>
        public long PercentComplete { get; private set; }
    }

    public class TaskEventArgs : EventArgs
    {
        public TaskEventArgs(TaskCommand cmd) { Command = cmd; }
        public TaskCommand Command { get; private set; }
    }

    public class EmbeddedCommandTask
    {
        private class EmbeddedCommand : TaskCommand
        {
            internal EmbeddedCommandTask Owner;
            public override void Progress(TaskProgressEventArgs e) { var h = Owner.Progress; if (h != null) h(e); }
        }

        private readonly EmbeddedCommand _cmd = new EmbeddedCommand();
        public EmbeddedCommandTask() { _cmd.Owner = this; }

        public TaskCommand Command { get { return _cmd; } }
        public event d_TaskDoWork DoWork;
        public event d_TaskProgress Progress;
        public event d_TaskComplete Complete;

        public void RunSync()
        {
            bool success = false;
            try
            {
                var h = DoWork;
                if (h != null) h(new TaskCommandEventArgs(_cmd), ref success);
            }
            catch (Exception ex) { _cmd.Exception = ex; success = false; }
            _cmd.Success = success;
            var c = Complete;
            if (c != null) c(new TaskEventArgs(_cmd));
        }

        public void RunAsync()
        {
            new Thread(RunSync) { IsBackground = true, Name = "EmbeddedCommandTask" }.Start();
        }

        /// <summary>Signals the command's Cancel event; the work stops where it checks it.</summary>
        public bool Cancel() { _cmd.Cancel.Set(); return true; }
    }
}
