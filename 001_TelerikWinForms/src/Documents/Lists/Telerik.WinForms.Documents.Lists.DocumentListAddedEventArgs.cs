/*
 * Event argument classes that carry the document list just registered by the list manager, or the
 * list style being added, edited or removed, to event subscribers.
 */
namespace Telerik.WinForms.Documents.Lists
{
    using System;
    using Telerik.WinForms.Documents.Model;

    class DocumentListAddedEventArgs : EventArgs
    {
        public DocumentList AddedDocumentList { get; set; }

        public DocumentListAddedEventArgs(DocumentList addedDocumentList)
        {
            this.AddedDocumentList = addedDocumentList;
        }
    }

    class ListStyleAffectedEventArgs : EventArgs
    {
        public ListStyle ListStyle { get; set; }

        public ListStyleAffectedEventArgs(ListStyle listStyle)
        {
            this.ListStyle = listStyle;
        }
    }
}
