/*
 * Changes the font size of the selection from a double or a numeric string. It also tracks the
 * effective size at the caret, raising FontSizeChanged with the old and new value when it changes.
 */
using System;
using System.Globalization;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeFontSizeCommand : RichTextBoxCommandBase
    {
        public ChangeFontSizeCommand(RadRichTextBox editor) : base(editor)
        { }

        protected override void ExecuteOverride(object parameter)
        {
            bool result = false;
            double fontSize;
            if (parameter is double)
            {
                fontSize = (double)parameter;
                result = true;
            }
            else
            {
                // Every non-double parameter is cast to string, so an int, for example, throws and
                // is reported by the base Execute as a command error; null simply fails to parse.
                // Invariant parsing comes first so "10.5" works in every culture, and the current
                // culture is the fallback, so "10,5" works where a comma is the decimal separator.
                result = double.TryParse((string)parameter, NumberStyles.Float, CultureInfo.InvariantCulture, out fontSize)
                    || double.TryParse((string)parameter, out fontSize);
            }

            // Zero, negative, NaN and unparsed sizes are ignored.
            if (result && fontSize > 0)
            {
                this.AssociatedRichTextBox.ChangeFontSize(fontSize);
            }
        }

        protected override void UpdateSpanStyle()
        {
            Span spanStyle = this.GetCurrentSpanStyle();
            double effectiveValue = spanStyle.FontSize;
            if (spanStyle.GetPropertyValueSource(Span.FontSizeProperty) == Model.Styles.RadValueSource.Default)
            {
                // double.MaxValue marks a size that comes only from the default, so listeners can
                // tell it from an explicitly set size.
                effectiveValue = double.MaxValue;
            }

            if (this.lastValue != effectiveValue)
            {
                this.OnFontSizeChanged(new StylePropertyChangedEventArgs<double>(this.lastValue, effectiveValue));
                this.lastValue = effectiveValue;
            }
        }

        /// <summary>
        /// Starts at 0, so the first update with a nonzero size raises the event.
        /// </summary>
        private double lastValue;

        public event EventHandler<StylePropertyChangedEventArgs<double>> FontSizeChanged;

        protected virtual void OnFontSizeChanged(StylePropertyChangedEventArgs<double> e)
        {
            if (this.FontSizeChanged != null)
            {
                this.FontSizeChanged(this, e);
            }
        }
    }
}
