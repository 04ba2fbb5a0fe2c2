using System;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// An event handler that does not keep its target alive: Handler calls the target's method
    /// while the target lives and does nothing once it has been collected.
    /// </summary>
    internal class WeakEventHandler<TTarget, TArgs>
        where TTarget : class
    {
        private readonly WeakReference target;
        private readonly Action<TTarget, object, TArgs> method;

        /// <summary>The handler is a static method that gets the target first.</summary>
        public WeakEventHandler(TTarget target, Action<TTarget, object, TArgs> handler)
        {
            this.target = new WeakReference(target);
            this.method = handler;
        }

        public void Handler(object sender, TArgs e)
        {
            TTarget liveTarget = this.target.Target as TTarget;
            if (liveTarget != null)
            {
                this.method(liveTarget, sender, e);
            }
        }
    }

    /// <summary>
    /// Raises a changing/changed pair once around any number of changes made while suspended:
    /// changing with the first change, changed when the last Resume asks for it after a change.
    /// </summary>
    internal class SuspendChangingAndChangedActionCounter
    {
        private readonly Action changing;
        private readonly Action changed;
        private int suspendCount;
        private bool changingRaised;
        private bool changedPending;

        public SuspendChangingAndChangedActionCounter(Action changing, Action changed)
        {
            this.changing = changing;
            this.changed = changed;
        }

        public bool IsSuspended
        {
            get { return this.suspendCount > 0; }
        }

        public void Suspend()
        {
            this.suspendCount++;
        }

        public void Resume(bool raiseChanged)
        {
            if (this.suspendCount == 0)
            {
                return;
            }

            this.suspendCount--;
            if (this.suspendCount == 0)
            {
                bool pending = this.changedPending;
                this.changedPending = false;
                this.changingRaised = false;
                if (pending && raiseChanged)
                {
                    this.changed();
                }
            }
        }

        public void InvokeChanging()
        {
            if (this.IsSuspended)
            {
                if (this.changingRaised)
                {
                    return;
                }

                this.changingRaised = true;
            }

            this.changing();
        }

        public void InvokeChanged()
        {
            if (this.IsSuspended)
            {
                this.changedPending = true;
                return;
            }

            this.changed();
        }
    }
}
