/*
 * Event data that carries the document element which was added, settable after construction.
 */
using System;

namespace Telerik.WinForms.Documents.Model
{
    public class ElementAddedEventArgs : EventArgs
    {
        public DocumentElement Element
        {
            get;
            set;
        }

        public ElementAddedEventArgs(DocumentElement element)
        {
            this.Element = element;
        }
    }
}
