/*
 * Limits a wrapped document element collection to inlines and throws InvalidOperationException for
 * any inline whose first layout box has no positions; an inline that has no layout box yet passes
 * the check.
 */
using System;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public class InlineCollection: SpecializedDocumentElementCollection<Inline>
    {
        public InlineCollection(DocumentElementCollection toWrap)
            : base(toWrap)
        {
        }

        protected override void VerifyChildrenOverride(Inline item)
        {
            if (item.FirstLayoutBox != null)
            {
                if (((InlineLayoutBox)item.FirstLayoutBox).PositionsCountInBox < 1)
                {
                    throw new InvalidOperationException("Cannot add inline, which does not have at least one position.");
                }
            }
        }
    }
}
