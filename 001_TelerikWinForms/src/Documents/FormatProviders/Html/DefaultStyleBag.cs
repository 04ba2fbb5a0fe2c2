/*
 * A style bag with no target node. base(null) selects ElementStyleBag's single-node constructor,
 * so the bag counts as already processed and starts empty. When the flag is false, it is seeded
 * with a font size and a font family.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    internal class DefaultStyleBag : ElementStyleBag
    {
        public DefaultStyleBag(bool useDefaultStylesheetForFontProperties)
            : base(null)
        {
            if (!useDefaultStylesheetForFontProperties)
            {
                this.Properties["font-size"] = new StyleClassPropertyDeclaration("font-size")
                {
                    PropertyValue = new EvaluatorPropertyValueParsed(new PropertyValue()
                    {
                        Type = PropertyValueType.Number,
                        Unit = Telerik.WinForms.Documents.FormatProviders.Html.CSS.Unit.PT,
                        Value = Telerik.WinForms.Documents.Model.Unit.DipToPoint(new Span().FontSize).ToString()
                    })
                };
                this.Properties["font-family"] = new StyleClassPropertyDeclaration("font-family")
                {
                    PropertyValue = new EvaluatorPropertyValueParsed(new PropertyValue()
                    {
                        Type = PropertyValueType.String,
                        Value = "Times New Roman"
                    })
                };
            }
        }
    }
}
