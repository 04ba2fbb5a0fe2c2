/*
 * The common shape of a value the style evaluator reads: a colour test and conversion, the raw
 * value, and an optional CSS unit.
 */
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    internal abstract class EvaluatorPropertyValueBase
    {
        public abstract bool IsColor
        {
            get;
        }

        public abstract System.Drawing.Color ToColor();

        public abstract object Value
        {
            get;
        }

        public abstract Unit? Unit
        {
            get;
        }
    }
}
