/*
 * Passes on the layout box that has just become selected to handlers of the selection-changed
 * event.
 */
using System;

namespace Telerik.WinForms.Documents.UI
{
	public class SelectedLayoutBoxChangedEventArgs : EventArgs
    {
        public Telerik.WinForms.Documents.Layout.LayoutBox SelectedLayoutBox { get; private set; }
        public SelectedLayoutBoxChangedEventArgs(Telerik.WinForms.Documents.Layout.LayoutBox layoutBox)
        {
            this.SelectedLayoutBox = layoutBox;
        }
    }
}
