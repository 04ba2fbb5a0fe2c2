namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The end of a formatted code block.
    /// </summary>
    public class CodeAnnotationRangeEnd : FieldRangeEndBase
    {
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new CodeAnnotationRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new CodeAnnotationRangeEnd();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
