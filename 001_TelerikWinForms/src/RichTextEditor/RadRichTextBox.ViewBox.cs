
namespace Telerik.WinForms.RichTextEditor
{
    public partial class RadRichTextBox
    {
        /// <summary>The part of the document the editor shows, in document units; empty for the whole document.</summary>
        public Telerik.WinForms.Documents.Model.RectangleF ViewBox { get; set; }
    }
}
