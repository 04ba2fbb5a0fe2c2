/*
 * Produces the number of the page on which the field starts, formatted by
 * GetNumberResultWithFormatting. The number normally comes from the layout, as the PageNumber of
 * the section layout box found at the field's position. SaveState can record that number under
 * CachedPageKey, and RestoreState moves it into cachedPageNumber. The next GetResultFragment then
 * shows the recorded value instead of reading the layout, and discards it.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Page field.
    /// </summary>
    public class PageField : CodeBasedField
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "PAGE";

        /// <summary>
        /// Cached page key.
        /// </summary>
        public static readonly string CachedPageKey = "CachedPage";
        /// <summary>
        /// Holds a restored page number until one evaluation uses it; null means the number is read
        /// from the current layout.
        /// </summary>
        private int? cachedPageNumber;

        /// <summary>
        /// Initializes a new instance of the <see cref="PageField"/> class.
        /// </summary>
        public PageField()
        {
        }

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return PageField.FieldType;
            }
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            int pageCount;
            // The cached value is cleared as soon as it is read, so only the first evaluation
            // after RestoreState uses it.
            if (this.cachedPageNumber.HasValue)
            {
                pageCount = this.cachedPageNumber.Value;
                this.cachedPageNumber = null;
            }
            else
            {
                pageCount = this.GetPageNumber();
            }

            string text = this.GetNumberResultWithFormatting(pageCount);

            return this.CreateFragmentFromText(text);
        }

        private int GetPageNumber()
        {
            // Stays 0 when the field has no document, so a detached field shows 0 after
            // formatting.
            int pageNumber = 0;

            if (this.Document != null)
            {
                SectionLayoutBox section;
                // A layout box supplied by the evaluation context takes precedence; otherwise the
                // section is found from the position of the field's own start in this.Document.
                if (this.EvaluationContext.AssociatedLayoutBoxInMainDocument != null)
                {
                    section = this.EvaluationContext.AssociatedLayoutBoxInMainDocument.GetCurrentSectionBox();
                }
                else
                {
                    DocumentPosition pagePosition = new DocumentPosition(this.Document);
                    pagePosition.MoveToStartOfDocumentElement(this.FieldStart);

                    section = pagePosition.GetCurrentSectionBox();
                }

                pageNumber = section.PageNumber;
            }

            return pageNumber;
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new PageField();
        }

        internal override void SaveState(Dictionary<string, object> state, bool savePaginationInformation)
        {
            // Nothing is stored unless pagination information is requested, so a later
            // RestoreState leaves the cache empty.
            if (savePaginationInformation)
            {
                int pageNumber = this.GetPageNumber();

                state[PageField.CachedPageKey] = pageNumber;
            }
        }

        internal override void RestoreState(Dictionary<string, object> state)
        {
            if (state.ContainsKey(PageField.CachedPageKey))
            {
                this.cachedPageNumber = (int)state[PageField.CachedPageKey];
            }

            // The whole dictionary is cleared, whether or not it held the key.
            state.Clear();
        }
    }
}
