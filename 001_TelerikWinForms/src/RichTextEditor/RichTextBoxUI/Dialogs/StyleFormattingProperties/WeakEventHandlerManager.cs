/*
 * Keeps event subscriptions in a caller-owned List<WeakReference> without holding the subscribers
 * alive. AddWeakReferenceHandler splits each delegate into single handlers and wraps each one in a
 * WeakHandlerReference. RemoveWeakReferenceHandler and CallWeakReferenceHandlers both drop entries
 * whose target is gone before they act. The list may start as null and is created on the first
 * add.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    /// <summary>
    /// Event handler lists that hold the subscribers weakly: only the handler's target object is
    /// referenced weakly (with the method to call on it), so a subscription does not keep the
    /// subscriber alive; handlers of collected targets are dropped when the list is used.
    /// Static handlers are held as they are.
    /// </summary>
    internal static class WeakEventHandlerManager
    {
        private sealed class WeakHandlerReference : WeakReference
        {
            /// <summary>
            /// Set only for static handlers. A WeakReference to a null target always reports not
            /// alive, so the delegate itself is kept to keep the entry alive.
            /// </summary>
            private readonly EventHandler staticHandler;

            public WeakHandlerReference(EventHandler handler)
                : base(handler.Target)
            {
                this.Method = handler.Method;
                if (handler.Target == null)
                {
                    this.staticHandler = handler;
                }
            }

            public MethodInfo Method { get; private set; }

            public override bool IsAlive
            {
                get { return this.staticHandler != null || base.IsAlive; }
            }

            public bool Matches(EventHandler handler)
            {
                // A static entry's target counts as null, so it matches only a targetless handler
                // with the same method. An instance entry matches only the same method on the very
                // same object.
                return this.Method == handler.Method && object.ReferenceEquals(this.staticHandler != null ? null : this.Target, handler.Target);
            }

            public void Invoke(object sender, EventArgs e)
            {
                if (this.staticHandler != null)
                {
                    this.staticHandler(sender, e);
                    return;
                }

                object target = this.Target;
                if (target != null)
                {
                    ((EventHandler)Delegate.CreateDelegate(typeof(EventHandler), target, this.Method))(sender, e);
                }
            }
        }

        public static void AddWeakReferenceHandler(ref List<WeakReference> handlers, EventHandler handler)
        {
            if (handler == null)
            {
                return;
            }

            if (handlers == null)
            {
                handlers = new List<WeakReference>();
            }

            // Multicast delegates are split so that each single handler has its own entry and can
            // be removed alone.
            foreach (Delegate single in handler.GetInvocationList())
            {
                handlers.Add(new WeakHandlerReference((EventHandler)single));
            }
        }

        public static void RemoveWeakReferenceHandler(List<WeakReference> handlers, EventHandler handler)
        {
            if (handlers == null || handler == null)
            {
                return;
            }

            // Removes every matching entry, so a handler added twice goes with one call. Dead
            // entries and entries of other WeakReference types are dropped on the way.
            handlers.RemoveAll(reference =>
            {
                WeakHandlerReference weak = reference as WeakHandlerReference;
                return weak == null || !weak.IsAlive || weak.Matches(handler);
            });
        }

        /// <summary>Calls every live handler with the sender and empty event arguments.</summary>
        public static void CallWeakReferenceHandlers(object sender, List<WeakReference> handlers)
        {
            if (handlers == null)
            {
                return;
            }

            handlers.RemoveAll(reference => !reference.IsAlive);
            // The snapshot lets a handler add or remove subscriptions while the list is being
            // walked.
            foreach (WeakReference reference in handlers.ToArray())
            {
                WeakHandlerReference weak = reference as WeakHandlerReference;
                if (weak != null)
                {
                    weak.Invoke(sender, EventArgs.Empty);
                }
            }
        }
    }
}
