/*
 * Sets the top margin of the current section's header and reports that margin to listeners.
 * Execution accepts an int or a numeric string, rejects negative or unparseable input, and passes
 * the value to the rich text box's ChangeSectionHeaderTopMargin. Both style-update overrides read
 * HeaderTopMargin from the current section. They raise HeaderFooterMarginChanged only when the
 * margin differs from the one last reported.
 */
using System.Globalization;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeSectionHeaderTopMarginCommand : ChangeSectionHeaderFooterMarginBase
    {
        /// <summary>
        /// Header margin last reported. It starts at 0, so a first read of 0 raises nothing, while
        /// a first read of 360 raises the event with old value 0 and new value 360.
        /// </summary>
        private int lastValue;

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Never;
            }
        }

        public ChangeSectionHeaderTopMarginCommand(RichTextEditor.RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

        protected override void UpdateSectionStyle()
        {
            Section sectionStyle = this.GetCurrentSectionStyle();


            int newValue = sectionStyle.HeaderTopMargin;
            if (this.lastValue != newValue)
            {
                this.OnHeaderFooterMarginChanged(new StylePropertyChangedEventArgs<int>(this.lastValue, newValue));
                this.lastValue = newValue;
            }
        }

        protected override void UpdateSpanStyle()
        {
            Section sectionStyle = this.GetCurrentSectionStyle();

            int newValue = sectionStyle.HeaderTopMargin;
            // Mirrors UpdateSectionStyle, so either update path reports each distinct margin once.
            if (this.lastValue != newValue)
            {
                this.OnHeaderFooterMarginChanged(new StylePropertyChangedEventArgs<int>(this.lastValue, newValue));
                this.lastValue = newValue;
            }
        }

        protected override void ExecuteOverride(object parameter)
        {
            int margin;
            bool parsed = true;
            if (parameter is int)
            {
                margin = (int)parameter;
            }
            else
            {
                // Invariant-culture parsing is tried first, then current-culture parsing. A null
                // string fails both and leaves parsed false.
                if (!int.TryParse((string)parameter, NumberStyles.Integer, CultureInfo.InvariantCulture, out margin))
                {
                    parsed = int.TryParse((string)parameter, out margin);
                }
            }

            // Negative margins are ignored; zero and above are applied.
            if (parsed && margin >= 0)
            {
                this.AssociatedRichTextBox.ChangeSectionHeaderTopMargin(margin);
            }
        }
    }
}
