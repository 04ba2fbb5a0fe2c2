/*
 * End marker of an endnote; its matching start is an EndnoteRangeStart, and clones are new
 * EndnoteRangeEnd instances.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    public class EndnoteRangeEnd : NoteRangeEndBase
    {
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new EndnoteRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new EndnoteRangeEnd();
        }
    }
}
