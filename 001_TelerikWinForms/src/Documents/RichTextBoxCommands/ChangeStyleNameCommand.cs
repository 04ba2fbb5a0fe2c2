/*
 * Applies a named style through ChangeStyleName. It reports the current span's style name through
 * StyleNameChanged whenever that name differs from the last one reported.
 */
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeStyleNameCommand : RichTextBoxCommandBase
    {
        private string lastValue = null;

        public ChangeStyleNameCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // Non-string parameters are ignored. A null parameter passes through and is handed to
            // ChangeStyleName as a null name.
            if (parameter != null && !(parameter is string))
            {
                return;
            }

            string styleName = (string)parameter;
            this.AssociatedRichTextBox.ChangeStyleName(styleName);
        }

        protected override void UpdateSpanStyle()
        {
            Span spanStyle = this.GetCurrentSpanStyle();
            string newValue = spanStyle.StyleName;

            // String inequality compares by value. Because lastValue starts null, a span with no
            // style name raises nothing on the first update.
            if (this.lastValue != newValue)
            {
                this.OnStyleNameChanged(new StylePropertyChangedEventArgs<string>(this.lastValue, newValue));
                this.lastValue = newValue;
            }
        }

        public event System.EventHandler<StylePropertyChangedEventArgs<string>> StyleNameChanged;

        protected virtual void OnStyleNameChanged(StylePropertyChangedEventArgs<string> e)
        {
            if (this.StyleNameChanged != null)
            {
                this.StyleNameChanged(this, e);
            }
        }
    }
}
