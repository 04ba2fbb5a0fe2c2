/*
 * Measures wall-clock time across a using block: construction records DateTime.Now, and Dispose
 * shows the elapsed milliseconds in a message box.
 */
using System;

namespace Telerik.WinForms.Documents.PerformanceTools
{
    public class SnippetTimer : IDisposable
    {
        DateTime startTime;

        public SnippetTimer()
        {
            this.startTime = DateTime.Now;
        }

        public void Dispose()
        {
            TimeSpan ts = DateTime.Now - this.startTime;
            double d = ts.TotalMilliseconds;

            System.Windows.Forms.MessageBox.Show(d.ToString());
        }
    }
}
