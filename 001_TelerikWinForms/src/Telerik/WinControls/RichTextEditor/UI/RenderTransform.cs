/*
 * Base for render transforms that report property changes. It provides only the PropertyChanged
 * event and a protected raiser, leaving the transform values to subclasses. Subscribing and
 * unsubscribing are lock-free, and OnPropertyChanged invokes the current handlers with this object
 * as sender.
 */
using System.ComponentModel;
using System.Threading;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public abstract class RenderTransform : INotifyPropertyChanged
    {
        /// <summary>
        /// Combined delegate of all subscribers; null when there are none.
        /// </summary>
        private PropertyChangedEventHandler multicastHandler;

        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler eventHandler = this.multicastHandler;
                PropertyChangedEventHandler comparandHandler;
                // Builds the combined delegate from the snapshot and swaps it in only if the field
                // still holds that snapshot. If another thread changed the field in the meantime,
                // the loop retries with the newer value, so no subscription is lost.
                do
                {
                    comparandHandler = eventHandler;
                    PropertyChangedEventHandler value2 =
                        (PropertyChangedEventHandler)System.Delegate.Combine(comparandHandler, value);
                    eventHandler =
                        Interlocked.CompareExchange(ref this.multicastHandler, value2, comparandHandler);
                }
                while (eventHandler != comparandHandler);
            }
            remove
            {
                PropertyChangedEventHandler eventHandler = this.multicastHandler;
                PropertyChangedEventHandler comparandHandler;
                do
                {
                    // Removing a handler that was never added leaves the delegate unchanged, and
                    // the exchange then succeeds at once.
                    comparandHandler = eventHandler;
                    PropertyChangedEventHandler value2 =
                        (PropertyChangedEventHandler)System.Delegate.Remove(comparandHandler, value);
                    eventHandler =
                        Interlocked.CompareExchange(ref this.multicastHandler, value2, comparandHandler);
                }
                while (eventHandler != comparandHandler);
            }
        }

        protected virtual void OnPropertyChanged(string propertyName)
        {
            // With no subscribers nothing is raised.
            if (this.multicastHandler == null)
                return;
            this.multicastHandler((object)this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
