using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Number of pages field.
    /// </summary>
    public class NumPagesField : CodeBasedField
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "NUMPAGES";

        private const string CachedPagesNumberKey =
            "CachedPagesNumber";

        private int? cachedPagesNumber;

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return NumPagesField.FieldType;
            }
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new NumPagesField();
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            int pageCount;
            // A restored count is used for the next evaluation and then cleared, as in PageField,
            // so later evaluations read the current layout.
            if (this.cachedPagesNumber.HasValue)
            {
                pageCount = this.cachedPagesNumber.Value;
                this.cachedPagesNumber = null;
            }
            else
            {
                pageCount = this.GetPagesNumber();
            }

            string text = this.GetNumberResultWithFormatting(pageCount);

            return this.CreateFragmentFromText(text);
        }

        internal override void SaveState(Dictionary<string, object> state, bool savePaginationInformation)
        {
            if (savePaginationInformation)
            {
                // The count is read from layout when state is saved, which needs the layout to be
                // current.
                int pagesNumber = this.GetPagesNumber();

                state[CachedPagesNumberKey] = pagesNumber;
            }
        }

        internal override void RestoreState(Dictionary<string, object> state)
        {
            if (state.ContainsKey(CachedPagesNumberKey))
            {
                this.cachedPagesNumber = (int)state[CachedPagesNumberKey];
            }

            // The shared state dictionary is emptied after reading, so a second restore without a
            // new save leaves the cached value unchanged.
            state.Clear();
        }

        private int GetPagesNumber()
        {
            int pagesCount = 0;

            if (this.Document != null)
            {
                // Headers, footers and similar parts count the pages of the main document they
                // belong to.
                var document = this.Document.MainDocument ?? this.Document;

                if (document != null)
                {
                    // The last section box's page number is taken as the total, e.g. a third
                    // section ending on page 12 gives 12.
                    SectionLayoutBox lastSection = (SectionLayoutBox)document.DocumentLayoutBox.ChildLayoutBoxes.Last;

                    pagesCount = lastSection.PageNumber;
                }
            }

            return pagesCount;
        }
    }
}
