/*
 * Describes one built-in style. GetStyle builds the style with the stored factory for its
 * StyleType, then applies the primary flag and UI priority.
 */
namespace Telerik.WinForms.Documents.Model.Styles
{
    using Utils;

    internal class BuiltInStyleMetaData
    {
        public StyleType StyleType { get; set; }

        public TableStyleGroup TableStyleGroup { get; set; }

        public bool IsPrimary { get; set; }

        public int UIPriority { get; set; }

        public CreateBuiltInStyle CreateStyleMethod { get; set; }

        public StyleDefinition GetStyle()
        {
            StyleDefinition style = this.CreateStyleMethod(this.StyleType);
            style.IsPrimary = this.IsPrimary;
            style.UIPriority = this.UIPriority;
            return style;
        }

    }
}
