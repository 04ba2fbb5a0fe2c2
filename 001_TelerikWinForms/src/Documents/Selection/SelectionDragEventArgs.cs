/*
 * Event arguments carrying one DocumentPosition, set once in the constructor, for dropping a
 * dragged selection.
 */
using System;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Selection
{
    public class SelectionDragEventArgs : EventArgs
    {
        public SelectionDragEventArgs(DocumentPosition dropPosition)
        {
            this.DropPosition = dropPosition;
        }

        public DocumentPosition DropPosition { get; private set; }
    }
}
