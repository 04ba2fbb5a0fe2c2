/*
 * Treats two document lists as equal when their Style values are equal, so lists with different
 * IDs but equal styles count as duplicates.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Lists
{
    /// <exclude/>
    public class ListStyleEqualityComparer: IEqualityComparer<DocumentList>
    {
        public bool Equals(DocumentList x, DocumentList y)
        {
            return x.Style.Equals(y.Style);
        }

        public int GetHashCode(DocumentList obj)
        {
            return obj.Style.GetHashCode();
        }
    }
}
