using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The start of a named bookmark. Bookmarks whose name starts with the hidden prefix are made by the program
    /// (table of contents entries, cross-references) and are not shown to the user.
    /// </summary>
    [ContentProperty("Name")]
    public class BookmarkRangeStart : AnnotationRangeStart
    {
        public static readonly string HiddenPrefix = "_";

        public BookmarkRangeStart()
        {
        }

        public BookmarkRangeStart(string name)
        {
            this.Name = name;
        }

        [XamlSerializable]
        public string Name { get; set; }

        public bool IsHidden
        {
            get { return this.Name != null && this.Name.StartsWith(HiddenPrefix); }
        }

        public override bool SkipPositionBefore
        {
            get { return false; }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new BookmarkRangeStart();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            this.Name = ((BookmarkRangeStart)fromElement).Name;
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
