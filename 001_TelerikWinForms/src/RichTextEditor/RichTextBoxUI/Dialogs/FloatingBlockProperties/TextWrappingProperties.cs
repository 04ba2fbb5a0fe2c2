/*
 * Shows a floating element's wrapping settings and reads back the user's choices: the style, the
 * wrap side and four distances from text. FillUI picks a source by the element's runtime type and
 * pushes values into the controls. Checking a style toggle button sends control through
 * WrappingStyleButtons_ToggleStateChanged, which keeps only one style button on, enables only the
 * inputs that style uses, and raises WrappingStyleChanged. The Get methods read the current
 * control state back, with no cached copy.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.FloatingBlockProperties
{
    /// <summary>
    /// Represents the text wrapping tab from the floating block properties dialog.
    /// </summary>
    [ToolboxItem(false)]
    public partial class TextWrappingProperties : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TextWrappingProperties"/> class.
        /// </summary>
        public TextWrappingProperties()
        {
            // The designer must create the controls before LocalizeStrings runs, since that method
            // writes to the controls and replaces the designer's literal captions.
            this.InitializeComponent();
            this.LocalizeStrings();
        }
        
        private void LocalizeStrings()
        {
            this.radLabelWrappingStyle.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_WrappingStyle");
            this.radLabelWrapText.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_WrapText");
            this.radLabelDistanceFromText.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_DistanceFromText");
            this.radLabelInLineWithText.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_InLineWithText");
            this.radLabelSquare.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_Square");
            this.radLabelBehindText.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_BehindText");
            this.radLabelInFrontOfText.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_InFrontOfText");
            this.radLabelTopAndBottom.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_TopAndBottom");
            this.radLabelTop.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_Top");
            this.radLabelBottom.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_Bottom");
            this.radLabelLeft.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_Left");
            this.radLabelRight.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_Right");

            this.radWrapTextBothSides.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_BothSides");
            this.radWrapTextLeft.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_LeftOnly");
            this.radWrapTextRight.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_TextWrappingProperties_RightOnly");
        }

        /// <summary>
        /// Fills the dialog with data from the specified floating element.
        /// </summary>
        internal void FillUI(Inline targetInline)
        {
            // FloatingBlock is tested before ImageInline. An inline of any other type, or null,
            // leaves every control as it was.
            FloatingBlock floatingBlock = targetInline as FloatingBlock;
            if (floatingBlock != null)
            {
                this.FillUIFromFloatingBlock(floatingBlock);
                return;
            }

            ImageInline image = targetInline as ImageInline;
            if (image != null)
            {
                this.FillUIFromImage(image);
                return;
            }
        }

        private void FillUIFromFloatingBlock(FloatingBlock floatingBlock)
        {
            this.SetWrappingStyle(floatingBlock.WrappingStyle);
            this.SetMargin(floatingBlock.Margin);
            this.SetTextWrap(floatingBlock.TextWrap);
        }

        private void FillUIFromImage(ImageInline image)
        {
            // A plain image gets default values: in line with text, zero distances and both sides.
            // Checking the in-line button goes through the toggle handler, so the spin editors and
            // radio buttons end up disabled.
            this.SetWrappingStyle(null);
            this.SetMargin(new Thickness());
            this.SetTextWrap(TextWrap.BothSides);
        }

        private void UpdateOnWrappingStyleChanged()
        {
            // Disabling everything first means each case below only has to switch on what its
            // style needs. In-line, behind text and in front of text all leave every input
            // disabled.
            this.DisableAllControls();

            WrappingStyle? wrappingStyle = this.GetWrappingStyle();
            if (!wrappingStyle.HasValue)
            {
                return;
            }

            // Square enables all four distances and the wrap-side radios. Top and bottom enables
            // only the top and bottom distances, because wrap side and left/right spacing don't
            // apply there.
            switch (wrappingStyle.Value)
            {
                case WrappingStyle.Square:
                    this.EnableAllControls();
                    break;
                case WrappingStyle.TopAndBottom:
                    this.numTop.Enabled = true;
                    this.numBottom.Enabled = true;
                    break;
                case WrappingStyle.BehindText:
                case WrappingStyle.InFrontOfText:
                    // Do Nothing
                    break;
                default:
                    // Reached only for an enum value not listed above.
                    throw new NotImplementedException("Unknown WrappingStyle: " + wrappingStyle.Value.ToString());
            }
        }

        /// <summary>
        /// Gets the selected wrapping style.
        /// </summary>
        public WrappingStyle? GetWrappingStyle()
        {
            // Buttons are tested in a fixed order and the first one checked wins. The in-line
            // button is never tested, so null stands for in line with text and also for no button
            // checked.
            if (this.wrappingStyleSquareButton.IsChecked)
            {
                return WrappingStyle.Square;
            }

            if (this.wrappingStyleBehindTextButton.IsChecked)
            {
                return WrappingStyle.BehindText;
            }

            if (this.wrappingStyleInFrontOfTextButton.IsChecked)
            {
                return WrappingStyle.InFrontOfText;
            }

            if (this.wrappingStyleTopAndBottomButton.IsChecked)
            {
                return WrappingStyle.TopAndBottom;
            }

            return null;
        }

        private void SetWrappingStyle(WrappingStyle? style)
        {
            // A null argument unchecks all five buttons, so the button chosen below always goes
            // from off to on. That is the transition the toggle handler acts on.
            this.UncheckWrappingStyleToggleButtons(null);
            if (!style.HasValue)
            {
                this.wrappingStyleInLineWithTextButton.IsChecked = true;
                return;
            }

            switch (style.Value)
            {
                case WrappingStyle.Square:
                    this.wrappingStyleSquareButton.IsChecked = true;
                    break;
                case WrappingStyle.TopAndBottom:
                    this.wrappingStyleTopAndBottomButton.IsChecked = true;
                    break;
                case WrappingStyle.BehindText:
                    this.wrappingStyleBehindTextButton.IsChecked = true;
                    break;
                case WrappingStyle.InFrontOfText:
                    this.wrappingStyleInFrontOfTextButton.IsChecked = true;
                    break;
                default:
                    throw new NotImplementedException("Unknown WrappingStyle: " + style.Value.ToString());
            }
        }

        private void SetMargin(Thickness margin)
        {
            // Casting a double to decimal throws OverflowException for NaN, infinity or a value
            // outside decimal's range.
            this.numLeft.Value = (decimal)margin.Left;
            this.numRight.Value = (decimal)margin.Right;
            this.numTop.Value = (decimal)margin.Top;
            this.numBottom.Value = (decimal)margin.Bottom;
        }

        public Thickness GetMargin()
        {
            // Each call returns a new Thickness built from the current spin editor values. Editing
            // the returned value does not change the controls.
            Thickness margin = new Thickness();
            margin.Left = (double)this.numLeft.Value;
            margin.Right = (double)this.numRight.Value;
            margin.Top = (double)this.numTop.Value;
            margin.Bottom = (double)this.numBottom.Value;

            return margin;
        }

        private void SetTextWrap(TextWrap textWrap)
        {
            switch (textWrap)
            {
                case TextWrap.BothSides:
                    this.radWrapTextBothSides.IsChecked = true;
                    break;
                case TextWrap.LeftOnly:
                    this.radWrapTextLeft.IsChecked = true;
                    break;
                case TextWrap.RightOnly:
                    this.radWrapTextRight.IsChecked = true;
                    break;
                default:
                    // Reached only for an enum value not listed above.
                    throw new NotImplementedException("Unknown TextWrap: " + textWrap.ToString());
            }
        }

        /// <summary>
        /// Gets the selected text wrap.
        /// </summary>
        public TextWrap GetTextWrap()
        {
            // Later checks override earlier ones. If no radio is checked the result is BothSides,
            // and if several are checked RightOnly beats LeftOnly, which beats BothSides.
            TextWrap textWrap = TextWrap.BothSides;
            if (this.radWrapTextBothSides.IsChecked)
            {
                textWrap = TextWrap.BothSides;
            }

            if (this.radWrapTextLeft.IsChecked)
            {
                textWrap = TextWrap.LeftOnly;
            }

            if (this.radWrapTextRight.IsChecked)
            {
                textWrap = TextWrap.RightOnly;
            }

            return textWrap;
        }

        /// <summary>
        /// The comparison is by reference against the sender object. Passing null matches no
        /// button, so every button is unchecked.
        /// </summary>
        private void UncheckWrappingStyleToggleButtons(object except)
        {
            if (this.wrappingStyleBehindTextButton != except)
            {
                this.wrappingStyleBehindTextButton.IsChecked = false;
            }

            if (this.wrappingStyleInFrontOfTextButton != except)
            {
                this.wrappingStyleInFrontOfTextButton.IsChecked = false;
            }

            if (this.wrappingStyleInLineWithTextButton != except)
            {
                this.wrappingStyleInLineWithTextButton.IsChecked = false;
            }

            if (this.wrappingStyleSquareButton != except)
            {
                this.wrappingStyleSquareButton.IsChecked = false;
            }

            if (this.wrappingStyleTopAndBottomButton != except)
            {
                this.wrappingStyleTopAndBottomButton.IsChecked = false;
            }
        }

        /// <summary>
        /// Only the spin editors and wrap-side radios are changed here. The style toggle buttons
        /// stay usable so a different style can always be picked.
        /// </summary>
        private void DisableAllControls()
        {
            this.numLeft.Enabled = false;
            this.numRight.Enabled = false;
            this.numTop.Enabled = false;
            this.numBottom.Enabled = false;

            this.radWrapTextBothSides.Enabled = false;
            this.radWrapTextLeft.Enabled = false;
            this.radWrapTextRight.Enabled = false;
        }

        private void EnableAllControls()
        {
            this.numLeft.Enabled = true;
            this.numRight.Enabled = true;
            this.numTop.Enabled = true;
            this.numBottom.Enabled = true;

            this.radWrapTextBothSides.Enabled = true;
            this.radWrapTextLeft.Enabled = true;
            this.radWrapTextRight.Enabled = true;
        }

        private void WrappingStyleButtons_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            // Off transitions are ignored, including the ones caused by the unchecking below, so
            // the handler does not loop or fire the event twice for one choice.
            if (args.ToggleState == Telerik.WinControls.Enumerations.ToggleState.On)
            {
                // The other buttons must be turned off before the update step. GetWrappingStyle
                // returns the first checked button in its fixed order, so if Square were still on
                // when BehindText was clicked, it would read Square and enable the wrong inputs.
                this.UncheckWrappingStyleToggleButtons(sender);
                this.UpdateOnWrappingStyleChanged();
                // The event is raised only after the controls have been enabled or disabled.
                // Subscribers therefore see the final state.
                this.OnWrappingStyleChanged();
            }
        }

        /// <summary>
        /// Occurs when the wrapping style is changed.
        /// </summary>
        public event EventHandler WrappingStyleChanged;

        protected void OnWrappingStyleChanged()
        {
            // The delegate is copied to a local first, so an unsubscribe between the null check
            // and the call cannot leave a null delegate to invoke.
            EventHandler handler = this.WrappingStyleChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }
}
