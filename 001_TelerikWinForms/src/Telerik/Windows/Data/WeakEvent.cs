using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;

namespace Telerik.Windows.Data
{
    /// <summary>
    /// Class that simplifies working with weak events.
    /// </summary>
    [SuppressMessage(
        "Microsoft.StyleCop.CSharp.DocumentationRules",
        "SA1650:ElementDocumentationMustBeSpelledCorrectly",
        Justification = "resharper")]
    internal class WeakEvent
    {
        /// <summary>
        /// Subscribes a weak event listener without returning any token.
        /// </summary>
        /// <typeparam name="TSender">The type of the sender of the event.</typeparam>
        /// <typeparam name="TArgs">The type of the event args.</typeparam>
        /// <param name="eventName">
        /// Name of the event, for example: "ClickEvent".
        /// </param>
        /// <param name="sender">The sender object who raised the event.</param>
        /// <param name="listener">The listener that will be called back when the event handler is raised.</param>
        /// <returns>An internal weak listener instance.</returns>
        internal static WeakListener<TArgs> InternalSubscribe<TSender, TArgs>(string eventName, TSender sender, IWeakEventListener<TArgs> listener)
        {
            var l = new WeakListener<TArgs>(listener);
            l.Listen(sender, eventName);

            return l;
        }

        /// <summary>
        /// Subscribes a weak event listener.
        /// </summary>
        /// <typeparam name="TSender">The type of the sender of the event.</typeparam>
        /// <typeparam name="TArgs">The type of the event args.</typeparam>
        /// <param name="eventName">
        /// Name of the event, for example: "ClickEvent".
        /// </param>
        /// <param name="sender">The sender object who raised the event.</param>
        /// <param name="listener">The listener that will be called back when the event handler is raised.</param>
        /// <returns>A weak event token object that has an Unsubscribe() method.</returns>
        public static WeakEventToken<TArgs> Subscribe<TSender, TArgs>(string eventName, TSender sender, IWeakEventListener<TArgs> listener)
        {
            // The token is the only shown holder of the weak listener besides the event source's
            // delegate.
            var l = WeakEvent.InternalSubscribe(eventName, sender, listener);
            return new WeakEventToken<TArgs>(l);
        }

        /// <summary>
        /// Connects an event to a weakly held target. The event source keeps this object alive
        /// through its delegate, but the target can still be collected.
        /// </summary>
        internal class WeakListener<TArgs>
        {
            private EventInfo eventInfo;
            private Delegate eventDelegate;
            private WeakReference targetReference;
            private WeakReference sourceReference;

            public WeakListener(IWeakEventListener<TArgs> target)
            {
                this.targetReference = new WeakReference(target);
            }

            ~WeakListener()
            {
            }

            public void Handler(object sender, TArgs args)
            {
                // Listen already sets this reference; a sender is stored here only when it is
                // still unset.
                this.InitializeSourceReference(sender);

                // Target is read once into a local so the target cannot be collected between the
                // null check and the call.
                var t = this.targetReference.Target as IWeakEventListener<TArgs>;
                if (t != null)
                {
                    t.ReceiveWeakEvent(sender, args);
                }
                else
                {
                    // Handler cleanup.
                    this.Unsubscribe();
                }
            }

            private void InitializeSourceReference(object sender)
            {
                if (this.sourceReference == null)
                {
                    this.sourceReference = new WeakReference(sender);
                }
            }

            public void Listen<TSender>(TSender sender, string eventName)
            {
                // Keeps a strong reference here for duration of this method to prevent the sender from getting GCed before we add our event handler.
                this.sourceReference = new WeakReference(sender);

                // This must be called before we use sender again so that we do not a proxy object instead of the original object.
                // If the TSender is an interface WeakEvent can fail and unexpected behavior can appear.
                this.eventInfo = typeof(TSender).GetEvent(eventName);

                // eventName must name a public event on the static type TSender, not the runtime
                // type, or eventInfo is null here. Handler must match the event's delegate
                // signature, or CreateDelegate throws.
                Type t = this.eventInfo.EventHandlerType;
                this.eventDelegate = Delegate.CreateDelegate(t, this, "Handler");
                this.eventInfo.AddEventHandler(sender, this.eventDelegate);
            }

            public void Unsubscribe()
            {
                // Removing the handler needs the original source. If the source was collected,
                // nothing is left to remove it from.
                var source = this.sourceReference.Target;
                if (source != null)
                {
                    this.eventInfo.RemoveEventHandler(source, this.eventDelegate);
                }

                this.eventDelegate = null;
            }
        }

        internal class WeakEventToken<TArgs>
        {
            /// <summary>
            /// This is the handle given to subscribers. It keeps the weak listener reachable so the
            /// handler can be removed later.
            /// </summary>
            private WeakListener<TArgs> listener;

            internal WeakEventToken(WeakListener<TArgs> listener)
            {
                this.listener = listener;
            }

            public void Unsubscribe()
            {
                if (this.listener != null)
                {
                    this.listener.Unsubscribe();
                    // Clearing the listener makes repeated calls do nothing.
                    this.listener = null;
                }
            }
        }
    }
}
