/*
 * Sets paragraph text alignment and reports the current paragraph's alignment through
 * TextAlignmentChanged. Parameters may be a defined RadTextAlignment value or a string parsed into
 * one. In right-to-left paragraphs Left and Right are swapped both when applying and when
 * reporting, so the value requested and the value reported are in the same terms. Alignment that
 * comes only from defaults is reported as null.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	public class ChangeTextAlignmentCommand : RichTextBoxCommandBase
	{
		/// <summary>
		/// Last reported alignment. It is null before the first report and whenever the paragraph
		/// had no explicit alignment.
		/// </summary>
		private RadTextAlignment? lastValue;

        public ChangeTextAlignmentCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        {
        }

		protected override void ExecuteOverride(object parameter)
		{
			RadTextAlignment textAlignment;
			if (TryConvertCommandParameter(parameter, out textAlignment))
			{
				textAlignment = EnsureProperAlignmentForFlowDirection(textAlignment);
				this.AssociatedRichTextBox.ChangeTextAlignment(textAlignment);
			}
		}

        public static bool TryConvertCommandParameter(object commandParameter, out RadTextAlignment textAlignment)
        {
            textAlignment = RadTextAlignment.Left;

            // Enum values must be defined, so a cast such as (RadTextAlignment)99 is rejected.
            // Strings go to EnumTryParse with no such check.
            if (commandParameter is RadTextAlignment && Enum.IsDefined(typeof(RadTextAlignment), commandParameter))
            {
                textAlignment = (RadTextAlignment)commandParameter;
                return true;
            }
            if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse<RadTextAlignment>((string)commandParameter, out textAlignment);
            }

            return false;
        }

		private RadTextAlignment EnsureProperAlignmentForFlowDirection(RadTextAlignment alignment)
		{
			Paragraph paragraphStyle = this.GetCurrentParagraphStyle();
			FlowDirection flowDirection = paragraphStyle.FlowDirection;
			// Example: Left requested in a right-to-left paragraph is applied as Right, and a
			// stored Right is reported as Left. Other alignments pass through unchanged.
			if (flowDirection == FlowDirection.RightToLeft)
			{
				switch (alignment)
				{
					case RadTextAlignment.Left:
						return RadTextAlignment.Right;

					case RadTextAlignment.Right:
						return RadTextAlignment.Left;
				}
			}

			return alignment;
		}

		protected override void UpdateSpanStyle()
		{
			Paragraph paragraphStyle = this.GetCurrentParagraphStyle();

            RadTextAlignment? newValue = paragraphStyle.TextAlignment;
            // Reporting null here lets listeners tell an unset alignment from an explicit Left.
            if (paragraphStyle.GetPropertyValueSource(Paragraph.TextAlignmentProperty) == Model.Styles.RadValueSource.Default)
            {
                newValue = null;
            }

			if (newValue.HasValue)
			{
				newValue = EnsureProperAlignmentForFlowDirection(newValue.Value);
			}

			// While lastValue is null the event is raised on every update, even when newValue is
			// also null. After that, it fires only on change.
			if (!this.lastValue.HasValue || this.lastValue != newValue)
			{
				var args = new StylePropertyChangedEventArgs<RadTextAlignment?>(this.lastValue, newValue);
				this.OnTextAlignmentChanged(args);
				this.lastValue = newValue;
			}
		}
        public StylePropertyChangedEventArgs<RadTextAlignment?> GetEventArgs()
        {
            Paragraph paragraphStyle = this.GetCurrentParagraphStyle();
            // Unlike UpdateSpanStyle, this ignores the value source and never updates lastValue,
            // so NewValue is never null here.
            RadTextAlignment newValue = EnsureProperAlignmentForFlowDirection(paragraphStyle.TextAlignment);
            return new StylePropertyChangedEventArgs<RadTextAlignment?>(this.lastValue, newValue);
        }

		public event EventHandler<StylePropertyChangedEventArgs<RadTextAlignment?>> TextAlignmentChanged;

		protected virtual void OnTextAlignmentChanged(StylePropertyChangedEventArgs<RadTextAlignment?> e)
		{
			if (this.TextAlignmentChanged != null)
			{
				this.TextAlignmentChanged(this, e);
			}
		}
	}
}
