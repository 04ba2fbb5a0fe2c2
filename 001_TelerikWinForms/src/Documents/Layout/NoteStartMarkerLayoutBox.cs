/*
 * Layout box that marks where a footnote range begins. It passes its element and structure
 * collection to the annotation marker base and exposes that element as a FootnoteRangeStart.
 */
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
namespace Telerik.WinForms.Documents.Layout
{
    public class NoteStartMarkerLayoutBox : AnnotationMarkerLayoutBox
    {
        public FootnoteRangeStart AssociatedNote
        {
            get
            {
                // The cast uses "as", so AssociatedNote is null when the element is not a
                // FootnoteRangeStart.
                return this.AssociatedDocumentElement as FootnoteRangeStart;
            }
        }
        public NoteStartMarkerLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
            : base(associatedDocumentElement, collection)
        {
        }
    }
}
