/*
 * Wraps an arbitrary object as a property value for the style evaluator. IsColor is fixed to false
 * and Unit to null, so the object is carried only through Value. ToColor checks IsColor and throws
 * InvalidOperationException when it is false.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    internal class EvaluatorPropertyValue : EvaluatorPropertyValueBase
    {
        private readonly object termValue;
        
        public EvaluatorPropertyValue(object termValue)
        {
            this.termValue = termValue;
        }
        
        public override bool IsColor
        {
            get
            {
                return false;
            }
        }
        
        public override System.Drawing.Color ToColor()
        {
            if (!this.IsColor)
            {
                throw new InvalidOperationException("Term Color value requested but IsColor it not true");
            }

            return (System.Drawing.Color)this.termValue;
        }
        
        public override object Value
        {
            get
            {
                return this.termValue;
            }
        }

        public override Unit? Unit
        {
            get
            {
                return null;
            }
        }
    }
}
