namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocument
    {
        /// <summary>The part of the document its views show, in document units; empty for the whole document.</summary>
        public RectangleF ViewBox { get; set; }
    }
}
