/*
 * Event data that carries the TableStyleItemData whose UI priority changed; the item is fixed at
 * construction and exposed read-only.
 */
using System;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    public class UIPriorityChangedEventArgs : EventArgs
    {
        private readonly TableStyleItemData changedItem;

        public UIPriorityChangedEventArgs(TableStyleItemData changedItem)
        {
            this.changedItem = changedItem;
        }

        public TableStyleItemData ChangedItem
        {
            get
            {
                return this.changedItem;
            }
        }
    }
}
