/*
 * Adapts a parser PropertyValue to the evaluator's base type. Colour, unit and value pass straight
 * through, except that signed numbers get their sign put back in front of the value text.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    internal class EvaluatorPropertyValueParsed : EvaluatorPropertyValueBase
    {
        private readonly PropertyValue parsed;

        public EvaluatorPropertyValueParsed(PropertyValue parsed)
        {
            this.parsed = parsed;
        }

        public override bool IsColor
        {
            get
            {
                return this.parsed.IsColor;
            }
        }

        public override System.Drawing.Color ToColor()
        {
            return this.parsed.ToColor();
        }

        public override object Value
        {
            get
            {
                // For example, a number parsed with Sign set and Value '5' yields the sign
                // character followed by '5'. Unsigned numbers and non-numbers return Value
                // unchanged.
                if (this.parsed.Type == PropertyValueType.Number && this.parsed.Sign != null)
                {
                    return this.parsed.SignChar + this.parsed.Value;
                }

                return this.parsed.Value;
            }
        }
        
        public override Unit? Unit
        {
            get
            {
                return this.parsed.Unit;
            }
        }
    }
}
