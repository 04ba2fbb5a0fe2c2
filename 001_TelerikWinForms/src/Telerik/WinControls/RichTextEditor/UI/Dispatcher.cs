using System;
using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Runs work on the UI thread of the control that hosts an element: BeginInvoke queues it on the control's
    /// message loop, or runs it at once while the element is not in a control with a window yet.
    /// </summary>
    public class Dispatcher
    {
        private readonly RadElement element;

        public Dispatcher(RadElement element)
        {
            this.element = element;
        }

        public void BeginInvoke(Delegate method, params object[] args)
        {
            Control control = this.element.ElementTree == null ? null : this.element.ElementTree.Control;
            if (control != null && control.IsHandleCreated && !control.IsDisposed)
            {
                control.BeginInvoke(method, args);
            }
            else
            {
                method.DynamicInvoke(args);
            }
        }
    }

    /// <summary>
    /// A timer that raises Tick on the UI thread every Interval while it is enabled (a WinForms timer).
    /// </summary>
    public class DispatcherTimer
    {
        private readonly Timer timer = new Timer();

        public DispatcherTimer()
        {
            this.timer.Tick += (sender, e) =>
            {
                EventHandler handler = this.Tick;
                if (handler != null)
                {
                    handler(this, e);
                }
            };
        }

        public event EventHandler Tick;

        public TimeSpan Interval
        {
            get { return TimeSpan.FromMilliseconds(this.timer.Interval); }
            set { this.timer.Interval = Math.Max(1, (int)value.TotalMilliseconds); }
        }

        public bool IsEnabled
        {
            get { return this.timer.Enabled; }
        }

        public void Start()
        {
            this.timer.Start();
        }

        public void Stop()
        {
            this.timer.Stop();
        }
    }
}
