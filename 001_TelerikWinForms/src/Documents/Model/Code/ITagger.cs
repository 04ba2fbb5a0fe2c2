/*
 * Yields text ranges tagged with a classification tag type, gathered through a document editor.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.Code
{
    public interface ITagger<T> where T : ClassificationTag
    {
        IEnumerable<TaggedTextRange<T>> GetTags(IDocumentEditor editor);
    }
}
