using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>An inline's place in its document, compared with other inlines by document order.</summary>
    internal struct InlinePosition
    {
        private readonly Inline inline;

        public InlinePosition(Inline inline)
        {
            this.inline = inline;
        }

        /// <summary>Below zero when this inline comes before the other, zero for the same inline, above zero after it.</summary>
        public int CompareTo(Inline other)
        {
            return GetPath(this.inline).CompareTo(GetPath(other));
        }

        public static HierarchicalIndex GetPath(DocumentElement element)
        {
            List<int> path = new List<int>();
            for (DocumentElement current = element; current != null && current.Parent != null; current = current.Parent)
            {
                path.Insert(0, current.ChildIndex);
            }

            return new HierarchicalIndex(path.ToArray());
        }
    }

    /// <summary>The kind of a field as the editor's bibliography, caption and hyperlink code asks for it.</summary>
    public enum FieldType
    {
        Other,
        Hyperlink,
        BibliographyCitation,
        Sequential
    }
}
