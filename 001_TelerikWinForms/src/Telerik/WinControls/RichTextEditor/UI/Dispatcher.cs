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
        private readonly Control control;

        public Dispatcher(RadElement element)
        {
            this.element = element;
        }

        /// <summary>A dispatcher for a control (the control itself hosts the message loop).</summary>
        public Dispatcher(Control control)
        {
            this.control = control;
        }

        private Control HostControl
        {
            get
            {
                if (this.control != null)
                {
                    return this.control;
                }

                return this.element.ElementTree == null ? null : this.element.ElementTree.Control;
            }
        }

        /// <summary>
        /// Queues the work like BeginInvoke; Send (the most urgent priority) runs it at once when
        /// already on the UI thread.
        /// </summary>
        public void BeginInvoke(Delegate method, DispatcherPriority priority)
        {
            Control control = this.HostControl;
            if (priority == DispatcherPriority.Send && (control == null || !control.InvokeRequired))
            {
                method.DynamicInvoke();
                return;
            }

            this.BeginInvoke(method);
        }

        public void BeginInvoke(Delegate method, params object[] args)
        {
            Control control = this.HostControl;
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

    /// <summary>How urgently queued work runs (the WinForms message loop has one queue; only Send differs).</summary>
    public enum DispatcherPriority
    {
        Background,
        Input,
        Loaded,
        Render,
        DataBind,
        Normal,
        Send,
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
