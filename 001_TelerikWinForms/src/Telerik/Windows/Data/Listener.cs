/*
 * Forwards an event of a sender, found by its event name, to a callback while holding this
 * listener only weakly. The constructor subscribes through WeakEvent.Subscribe, which hooks a
 * handler that reaches this object through a weak reference. ReceiveWeakEvent then passes each
 * event to the callback. The caller must keep the listener referenced, and calling Dispose removes
 * the handler and drops the callback.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Telerik.Windows.Data;

namespace Telerik.Windows.Data
{
    /// <summary>
    /// Used for handling an event temporarily.
    /// </summary>
    internal class Listener<TSender, TArgs> : IDisposable, IWeakEventListener<TArgs>
         where TArgs : EventArgs
    {
        private Action<object, TArgs> callback;
        private WeakEvent.WeakEventToken<TArgs> token;
        private string stringRepr;

        public Listener(string eventName, TSender sender, Action<object, TArgs> callback)
        {
            if (string.IsNullOrEmpty(eventName))
            {
                throw new ArgumentNullException("eventName");
            }

            if (sender == null)
            {
                throw new ArgumentNullException("sender");
            }

            if (callback == null)
            {
                throw new ArgumentNullException("callback");
            }

            this.callback = callback;
            // Built once for ToString: for a Button whose hash is 12 and the event Click, it gives
            // "[12]Button.Click".
            this.stringRepr = string.Format("[{0}]{1}.{2}", sender.GetHashCode(), typeof(TSender).Name, eventName);
            this.token = WeakEvent.Subscribe(eventName, sender, this);
        }

        public void ReceiveWeakEvent(object sender, TArgs args)
        {
            this.callback(sender, args);
        }

        public void Dispose()
        {
            this.callback = null;

            if (this.token != null)
            {
                this.token.Unsubscribe();
                this.token = null;
            }

            GC.SuppressFinalize(this);
        }

        public override string ToString()
        {
            return this.stringRepr;
        }
    }
}
