namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The end of a field in the document.
    /// </summary>
    public class FieldRangeEnd : FieldRangeEndBase
    {
        public FieldRangeStart FieldRangeStart
        {
            get { return (FieldRangeStart)this.Start; }
        }

        /// <summary>
        /// The formatting of the field, kept on its start.
        /// </summary>
        public Styles.StyleDefinition DefaultSpanStyle
        {
            get { return this.FieldRangeStart != null ? this.FieldRangeStart.DefaultSpanStyle : null; }
        }

        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            return new FieldRangeStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new FieldRangeEnd();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
