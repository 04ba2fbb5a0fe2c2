/*
 * Changes the font family of the selection and tracks the effective family at the caret, raising
 * FontFamilyChanged whenever it differs from the last value reported. The family may come from a
 * FontFamily, a family name string, or a FrameworkElement whose Tag holds the name. The base class
 * calls UpdateSpanStyle when the current span or paragraph style changes.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeFontFamilyCommand : RichTextBoxCommandBase
    {
        #region Constructor

        public ChangeFontFamilyCommand(RadRichTextBox editor)
            : base(editor)
        { }

        #endregion

        #region Events

        public event EventHandler<StylePropertyChangedEventArgs<FontFamily>> FontFamilyChanged;

        #endregion

        #region Methods

        protected override void ExecuteOverride(object parameter)
        {
            FontFamily family = null;

            if (parameter is FontFamily)
            {
                family = parameter as FontFamily;
            }
            else if (parameter is String)
            {
                family = new FontFamily((String)parameter);
            }
            else if (parameter is FrameworkElement)
            {
                FrameworkElement element = (FrameworkElement)parameter;
                // The Tag is read with as, so a Tag that isn't a string gives a null name.
                family = new FontFamily(element.Tag as string);
            }

            if (family != null)
            {
                this.AssociatedRichTextBox.ChangeFontFamily(family);
            }
        }

        protected override void UpdateSpanStyle()
        {
            Span spanStyle = this.GetCurrentSpanStyle();
            FontFamily effectiveValue = spanStyle.FontFamily;
             
            // A family that comes only from the default value is reported as null, so listeners
            // can tell an unset family from an explicitly set one.
            if (spanStyle.GetPropertyValueSource(Span.FontFamilyProperty) == Model.Styles.RadValueSource.Default)
            {
                effectiveValue = null;
            }

            // Since lastValue starts null, the first explicitly set family raises the event with
            // null as the old value.
            if (this.lastValue != effectiveValue)
            {
                this.OnFontFamilyChanged(new StylePropertyChangedEventArgs<FontFamily>(this.lastValue, effectiveValue));
                this.lastValue = effectiveValue;
            }
        }

        /// <summary>
        /// Last family reported; null means default-sourced or nothing reported yet.
        /// </summary>
        private FontFamily lastValue;

        protected virtual void OnFontFamilyChanged(StylePropertyChangedEventArgs<FontFamily> e)
        {
            if (this.FontFamilyChanged != null)
            {
                this.FontFamilyChanged(this, e);
            }
        }

        #endregion
    }
}
