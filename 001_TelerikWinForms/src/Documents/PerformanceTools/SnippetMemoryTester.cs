/*
 * Measures the change in managed memory across a using block, taking GC.GetTotalMemory readings
 * after forced collections at construction and at Dispose, and showing the difference.
 */
using System;

namespace Telerik.WinForms.Documents.PerformanceTools
{
    public class SnippetMemoryTester : IDisposable
    {
        long totalMemBefore;

        public SnippetMemoryTester()
        {
            this.totalMemBefore = GC.GetTotalMemory(true);
        }

        public void Dispose()
        {
            long totalMemAfter = GC.GetTotalMemory(true);

            System.Windows.Forms.MessageBox.Show("Memory used: " + (totalMemAfter - this.totalMemBefore));
        }
    }
}
