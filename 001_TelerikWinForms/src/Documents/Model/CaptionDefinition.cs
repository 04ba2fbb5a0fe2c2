using Telerik.WinForms.Documents.Model.Fields;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A caption label (e.g. "Figure", "Table") with the way its numbers are written: the format, and optionally
    /// the number of the chapter (the last heading of a level) before it.
    /// </summary>
    public class CaptionDefinition
    {
        public CaptionDefinition()
        {
            this.NumberingFormat = NumberingFormat.Arabic;
            this.LinkedHeadingLevel = 1;
        }

        public CaptionDefinition(string label, NumberingFormat numberingFormat)
            : this()
        {
            this.Label = label;
            this.NumberingFormat = numberingFormat;
        }

        [XamlSerializable]
        public string Label { get; set; }

        [XamlSerializable]
        public NumberingFormat NumberingFormat { get; set; }

        [XamlSerializable]
        public bool IsLinkedToHeading { get; set; }

        [XamlSerializable]
        public int LinkedHeadingLevel { get; set; }

        [XamlSerializable]
        public CaptionSeparatorType SeparatorType { get; set; }

        /// <summary>
        /// The built-in labels, which the user may not delete.
        /// </summary>
        [XamlSerializable]
        public bool IsDefault { get; set; }

        public void CopyFrom(CaptionDefinition other)
        {
            this.Label = other.Label;
            this.NumberingFormat = other.NumberingFormat;
            this.IsLinkedToHeading = other.IsLinkedToHeading;
            this.LinkedHeadingLevel = other.LinkedHeadingLevel;
            this.SeparatorType = other.SeparatorType;
            this.IsDefault = other.IsDefault;
        }
    }
}
