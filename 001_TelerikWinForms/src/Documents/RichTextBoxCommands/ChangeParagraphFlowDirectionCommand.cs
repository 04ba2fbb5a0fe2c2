/*
 * Sets paragraph flow direction through the editor and tracks the current paragraph's direction,
 * raising FlowDirectionChanged with the previous and new values. UpdateSpanStyle refreshes
 * lastValue from the current paragraph style, and ExecuteOverride reads it. Requesting the
 * direction already recorded flips it, so the command acts as a toggle. A paragraph whose
 * direction comes only from the property default is reported as null rather than as a value.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeParagraphFlowDirectionCommand : RichTextBoxCommandBase
    {
        #region Fields

        /// <summary>
        /// Direction last recorded by UpdateSpanStyle; null means none was recorded yet or the
        /// paragraph's direction comes from the default.
        /// </summary>
        private FlowDirection? lastValue;

        #endregion
        #region Events

        public event EventHandler<StylePropertyChangedEventArgs<FlowDirection?>> FlowDirectionChanged;

        #endregion

        #region Constructors

        public ChangeParagraphFlowDirectionCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        #endregion

        #region Executoin

        protected override void ExecuteOverride(object parameter)
        {
            FlowDirection flowDirection;
            bool canConvert = TryConvertCommandParameter(parameter, out flowDirection);

            
            if (canConvert)
            {
                //Check if it is the same as the last
                if (flowDirection == this.lastValue)
                {
                    flowDirection = flowDirection == FlowDirection.RightToLeft ? FlowDirection.LeftToRight : FlowDirection.RightToLeft;
                }
                this.AssociatedRichTextBox.ChangeParagraphFlowDirection(flowDirection);
            }
        }

        /// <summary>
        /// Accepts a defined boxed FlowDirection or its name as a string; any other type, including
        /// null, returns false and leaves LeftToRight in the out parameter.
        /// </summary>
        public static bool TryConvertCommandParameter(object commandParameter, out FlowDirection flowDirection)
        {
            flowDirection = FlowDirection.LeftToRight;
            if (commandParameter is FlowDirection && Enum.IsDefined(typeof(FlowDirection), commandParameter))
            {
                flowDirection = (FlowDirection)commandParameter;
                return true;
            }
            else if (commandParameter is string)
            {
                return TelerikUtils.EnumTryParse<FlowDirection>((string)commandParameter, out flowDirection);
            }
            else
            {
                return false;
            }
        }

        protected override void UpdateSpanStyle()
        {
            FlowDirection? newFlowDirection = GetCurrentParagraphFlowDirection();

            // Because of the HasValue test, the event fires on every update while the direction
            // stays at the default, since a null lastValue never counts as unchanged.
            if (!lastValue.HasValue || lastValue != newFlowDirection)
            {
                // GetEventArgs reads lastValue before it is overwritten on the next line, so the
                // event carries the previous direction as the old value.
                OnFlowDirectionChanged(GetEventArgs());
                lastValue = newFlowDirection;
            }
        }

        public StylePropertyChangedEventArgs<FlowDirection?> GetEventArgs()
        {
            FlowDirection? newFlowDirection = GetCurrentParagraphFlowDirection();
            return new StylePropertyChangedEventArgs<FlowDirection?>(this.lastValue, newFlowDirection);
        }

        protected virtual void OnFlowDirectionChanged(StylePropertyChangedEventArgs<FlowDirection?> e)
        {
            if (this.FlowDirectionChanged != null)
            {
                this.FlowDirectionChanged(this, e);
            }
        }

        #endregion

        #region Helpers

        private FlowDirection? GetCurrentParagraphFlowDirection()
        {
            Paragraph paragraphStyle = GetCurrentParagraphStyle();
            // When the value comes only from the property default, null is returned so listeners
            // can tell an unset direction from one that was set.
            if (paragraphStyle.GetPropertyValueSource(Paragraph.FlowDirectionProperty) == Model.Styles.RadValueSource.Default)
            {
                return null;
            }
            return paragraphStyle.FlowDirection;
        }
        #endregion
    }
}
