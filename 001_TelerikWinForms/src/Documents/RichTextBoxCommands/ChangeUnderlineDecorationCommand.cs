/*
 * Sets the underline decoration and reports the current span's decoration through
 * UnderlineChanged. A parameter can be a decoration provider, a string converted by
 * DecorationUIConverter, or a FrameworkElement whose Tag text is converted the same way. A
 * parameter that yields no provider leaves the document unchanged.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeUnderlineDecorationCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Compared by reference, so a different provider instance counts as a change even if it
        /// stands for the same decoration.
        /// </summary>
        private IUnderlineUIDecorationProvider lastValue;

        public ChangeUnderlineDecorationCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            IUnderlineUIDecorationProvider decoration = null;
            if (parameter is IUnderlineUIDecorationProvider)
            {
                decoration = parameter as IUnderlineUIDecorationProvider;
            }
            else if (parameter is string)
            {
                // The converter result is cast to the provider interface, so the string must
                // convert to an underline provider.
                decoration = (IUnderlineUIDecorationProvider)new DecorationUIConverter().ConvertFromString(parameter as string);
            }
            else if (parameter is FrameworkElement)
            {
                string tag = ((FrameworkElement)parameter).Tag.ToString();
                // An empty Tag string is skipped instead of being handed to the converter.
                if (!string.IsNullOrEmpty(tag))
                {
                    decoration = (IUnderlineUIDecorationProvider)new DecorationUIConverter().ConvertFromString(tag);
                }
            }

            // Null here also covers null parameters and unsupported parameter types.
            if (decoration != null)
            {
                this.AssociatedRichTextBox.ChangeUnderlineDecoration(decoration);
            }
        }

        protected override void UpdateSpanStyle()
        {
            Span spanStyle = this.GetCurrentSpanStyle();

            IUnderlineUIDecorationProvider newValue = spanStyle.UnderlineDecoration;
            if (this.lastValue != newValue)
            {
                this.OnUnderlineChanged(new StylePropertyChangedEventArgs<IUnderlineUIDecorationProvider>(this.lastValue, newValue));
                this.lastValue = newValue;
            }
        }

        public event EventHandler<StylePropertyChangedEventArgs<IUnderlineUIDecorationProvider>> UnderlineChanged;

        protected virtual void OnUnderlineChanged(StylePropertyChangedEventArgs<IUnderlineUIDecorationProvider> e)
        {
            if (this.UnderlineChanged != null)
            {
                this.UnderlineChanged(this, e);
            }
        }
    }
}
