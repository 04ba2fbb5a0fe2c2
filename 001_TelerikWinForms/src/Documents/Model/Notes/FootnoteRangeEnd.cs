/*
 * End marker of a footnote; its matching start is a FootnoteRangeStart, and clones are new
 * FootnoteRangeEnd instances.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    public class FootnoteRangeEnd : NoteRangeEndBase
    {
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new FootnoteRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new FootnoteRangeEnd();
        }
    }
}
