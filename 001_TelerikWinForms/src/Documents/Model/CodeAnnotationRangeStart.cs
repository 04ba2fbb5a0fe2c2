namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The start of a formatted code block, with the settings it was formatted with.
    /// </summary>
    public class CodeAnnotationRangeStart : FieldRangeStartBase
    {
        [XamlSerializable]
        public string Language { get; set; }

        [XamlSerializable]
        public bool IsLineNumberingEnabled { get; set; }

        [XamlSerializable]
        public bool IsAlternatingLinesEnabled { get; set; }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new CodeAnnotationRangeStart();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            CodeAnnotationRangeStart from = (CodeAnnotationRangeStart)fromElement;
            this.Language = from.Language;
            this.IsLineNumberingEnabled = from.IsLineNumberingEnabled;
            this.IsAlternatingLinesEnabled = from.IsAlternatingLinesEnabled;
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
