using System;
using System.Threading;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// Runs an action once the given time has passed since the last Execute call (each call restarts the wait). On
    /// a thread with a synchronization context (a UI thread) the action runs back on that thread; without one it
    /// runs at once. A NextAction is started when this one has run.
    /// </summary>
    public class DelayedExecution
    {
        private readonly Action action;
        private readonly bool executeAsync;
        private System.Threading.Timer timer;
        private SynchronizationContext context;
        private bool halted;

        public DelayedExecution(Action action, long waitMilliseconds)
            : this(action, waitMilliseconds, false, null)
        {
        }

        public DelayedExecution(Action action, long waitMilliseconds, bool executeAsync, object dispatcher)
        {
            this.action = action;
            this.WaitInterval = TimeSpan.FromMilliseconds(waitMilliseconds);
            this.executeAsync = executeAsync;
        }

        public TimeSpan WaitInterval { get; set; }

        public DelayedExecution NextAction { get; set; }

        public void Execute()
        {
            this.Execute(this.executeAsync);
        }

        public void Execute(bool async)
        {
            this.halted = false;
            this.context = SynchronizationContext.Current;
            if (this.context == null)
            {
                this.Run();
                return;
            }

            if (this.timer == null)
            {
                this.timer = new System.Threading.Timer(this.OnTimer);
            }

            this.timer.Change(this.WaitInterval, System.Threading.Timeout.InfiniteTimeSpan);
        }

        /// <summary>
        /// Cancels a pending run, and the ones chained after it.
        /// </summary>
        public void Halt()
        {
            this.halted = true;
            if (this.timer != null)
            {
                this.timer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite);
            }

            if (this.NextAction != null)
            {
                this.NextAction.Halt();
            }
        }

        private void OnTimer(object state)
        {
            SynchronizationContext target = this.context;
            if (target != null)
            {
                target.Post(s => this.Run(), null);
            }
            else
            {
                this.Run();
            }
        }

        private void Run()
        {
            if (this.halted)
            {
                return;
            }

            this.action();
            if (this.NextAction != null)
            {
                this.NextAction.Execute();
            }
        }
    }
}
