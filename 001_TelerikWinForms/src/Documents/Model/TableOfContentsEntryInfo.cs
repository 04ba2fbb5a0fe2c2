/*
 * Plain holder for one table of contents entry: its text, tab stop position, style name, bookmark
 * name and bookmark page.
 */
namespace Telerik.WinForms.Documents.Model
{
    class TableOfContentsEntryInfo
    {
        public string Text { get; set; }
        public double TabStopPosition { get; set; }
        public string StyleName { get; set; }
        public string BookmarkName { get; set; }
        public int BookmarkPage { get; set; }
    }
}
