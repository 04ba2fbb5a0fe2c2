/*
 * Kinds of line breaking rule: no break before, no break after, or overflow.
 */
namespace Telerik.WinForms.Documents.Model
{
    internal enum LineBreakingRuleType
    {
        NoLineBreaksBefore,
        NoLineBreaksAfter,
        OverflowRule
    }
}
