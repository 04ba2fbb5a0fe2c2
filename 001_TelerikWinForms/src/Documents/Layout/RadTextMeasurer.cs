/*
 * Measures a run of text for layout by passing its font family, style, weight and size to one
 * shared core measurer and turning the result into a BoxMeasurementInfo. Superscript changes the
 * height and baseline, and subscript lowers the baseline. The simpler overloads build a temporary
 * Span from plain font values and go through the Span overload.
 */
using System;
using Telerik.WinForms.Documents.Core;
using Size = Telerik.WinControls.RichTextEditor.UI.Size;
using Telerik.WinForms.Documents.Core.TextMeasurer;
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Layout
{
	public static class RadTextMeasurer
	{
        static readonly Telerik.WinForms.Documents.Core.TextMeasurer.RadTextMeasurer textMeasurer;

        static RadTextMeasurer()
        {
            textMeasurer = new Telerik.WinForms.Documents.Core.TextMeasurer.RadTextMeasurer();
        }

        public static BoxMeasurementInfo Measure(string text, Span span, SubStringPosition subStringPosition = SubStringPosition.None)
        {
            FontProperties fontProperties = new FontProperties(span.FontFamily, span.FontStyle, span.FontWeight);

            // The main measurement uses CalculateFinalFontSize, while the superscript probe below
            // uses the span's plain FontSize.
            TextMeasurementInfo measuredStringSize = textMeasurer.MeasureText(new TextProperties(text, span.CalculateFinalFontSize(), subStringPosition), fontProperties);

            Size resultSize = measuredStringSize.Size;
            double baselineOffset = measuredStringSize.BaselineOffset;
            if (span.BaselineAlignment == BaselineAlignment.Superscript)
            {
                // For superscript, height and baseline come from measuring a single 'X' at
                // FontSize, while the width stays that of the measured text.
                TextMeasurementInfo measureXScript = textMeasurer.MeasureText(new TextProperties('X'.ToString(), span.FontSize, subStringPosition), fontProperties);
                resultSize.Height = measureXScript.Size.Height;
                baselineOffset = measureXScript.BaselineOffset;
            }

            BoxMeasurementInfo result = new BoxMeasurementInfo();
            result.Size = resultSize.ToSizeF();
            result.BaselineOffsetWithoutSubscript = (float)baselineOffset;
            // Subscript lowers the baseline offset by SUBSCRIPT_BASELINEOFFSET_FACTOR times
            // itself, while BaselineOffsetWithoutSubscript keeps the unscaled value.
            if (span.BaselineAlignment == BaselineAlignment.Subscript)
            {
                result.BaselineOffset = (float)(baselineOffset - baselineOffset * Span.SUBSCRIPT_BASELINEOFFSET_FACTOR);
            }
            else
            {
                result.BaselineOffset = result.BaselineOffsetWithoutSubscript;
            }

            return result;
        }

        public static BoxMeasurementInfo Measure(string text, double fontSize, FontFamily fontFamily)
        {
            return RadTextMeasurer.Measure(text, fontSize, fontFamily, FontWeights.Normal, FontStyles.Normal);
        }

		public static BoxMeasurementInfo Measure(string text, double fontSize, FontFamily fontFamily, FontWeight fontWeight, FontStyle fontStyle)
        {
            // Only these four properties are set on the temporary span before it is measured.
            Span span = new Span() { FontSize = fontSize, FontFamily = fontFamily, FontWeight = fontWeight, FontStyle = fontStyle };
            return RadTextMeasurer.Measure(text, span);
        }
	}
}
