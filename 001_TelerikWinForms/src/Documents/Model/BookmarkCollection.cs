using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>The bookmarks of a document, in document order.</summary>
    public class BookmarkCollection : IEnumerable<BookmarkRangeStart>
    {
        private readonly RadDocument document;

        internal BookmarkCollection(RadDocument document)
        {
            this.document = document;
        }

        public int Count
        {
            get { return this.document.GetAllBookmarks().Count(); }
        }

        public BookmarkRangeStart this[int index]
        {
            get { return this.Ordered().ElementAt(index); }
        }

        /// <summary>Puts bookmarks in the order they stand in the document.</summary>
        public void SortByPosition(List<BookmarkRangeStart> bookmarks)
        {
            bookmarks.Sort((first, second) => first.Index.CompareTo(second.Index));
        }

        public IEnumerator<BookmarkRangeStart> GetEnumerator()
        {
            return this.Ordered().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        private IEnumerable<BookmarkRangeStart> Ordered()
        {
            return this.document.GetAllBookmarks().OrderBy(b => b.Index);
        }
    }

    public partial class RadDocument
    {
        private BookmarkCollection bookmarks;

        /// <summary>The document's bookmarks in document order.</summary>
        public BookmarkCollection Bookmarks
        {
            get { return this.bookmarks ?? (this.bookmarks = new BookmarkCollection(this)); }
        }

        public BookmarkRangeStart GetBookmark(string bookmarkName)
        {
            return this.GetBookmarkByName(bookmarkName);
        }
    }
}
