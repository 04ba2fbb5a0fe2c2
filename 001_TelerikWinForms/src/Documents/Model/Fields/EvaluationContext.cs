/*
 * Wraps the document a field is evaluated in and exposes that document's main document and its
 * associated layout box there.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Model.Fields
{
    public class EvaluationContext
    {
        private readonly RadDocument document;

        public RadDocument Document
        {
            get
            {
                return this.document;
            }
        }

        public RadDocument MainDocument
        {
            get
            {
                // With no document, this property and AssociatedLayoutBoxInMainDocument return
                // null instead of throwing.
                if (this.document == null)
                {
                    return null;
                }
                return this.document.MainDocument;
            }
        }

        public LayoutBox AssociatedLayoutBoxInMainDocument
        {
            get
            {
                if (this.document == null)
                {
                    return null;
                }
                return this.document.AssociatedLayoutBoxInMainDocument;
            }
        }

        internal EvaluationContext(RadDocument document)
        {
            this.document = document;
        }
    }
}
