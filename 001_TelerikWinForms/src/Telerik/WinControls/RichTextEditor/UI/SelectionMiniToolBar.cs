/*
 * Popup formatting toolbar for a RadRichTextBox that keeps two-way sync with the editor. Show
 * binds it to an owner editor, loads the registered fonts, pushes the current formatting into the
 * controls through StyleUIHelper, and then subscribes two sets of events. Control events turn
 * clicks and selections into editor commands. Command events write the editor's new formatting
 * back into the controls. Each control handler unsubscribes the matching command event around its
 * Execute call so the two directions don't feed each other, and hiding the toolbar removes both
 * sets of subscriptions until the next Show.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public partial class SelectionMiniToolBar : MiniToolBarBase, ISelectionMiniToolBar
    {
        /// <summary>
        /// Win32 message sent when a mouse click lands on a window that is not active; WndProc
        /// answers it instead of the base class.
        /// </summary>
        private const int WM_MOUSEACTIVATE = 0x0021;
        /// <summary>
        /// Reply value for WM_MOUSEACTIVATE that tells Windows not to activate this window while
        /// still delivering the click to the control under the cursor.
        /// </summary>
        private const int MA_NOACTIVATE = 3;

        /// <summary>
        /// Font sizes in points shown by the size dropdown. The list starts ascending and stays
        /// ascending because SetFontSizeComboValue inserts any unlisted size at its sorted
        /// position; inserted sizes remain for the lifetime of this toolbar instance.
        /// </summary>
        private BindingList<int> sizes;

        #region Constructor

        /// <summary>
        /// Creates the toolbar with no editor attached; Show assigns the editor the handlers act on
        /// and is the only place the handlers are subscribed, so nothing reacts before it is
        /// called.
        /// </summary>
        public SelectionMiniToolBar()
        {
            this.sizes = new BindingList<int>() { 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72 };

            this.InitializeComponent();

            // The dropdown exists only after InitializeComponent, so binding waits until here;
            // because the source is a BindingList, later inserts by SetFontSizeComboValue appear
            // as dropdown items.
            this.radDropDownListFontSize.DataSource = this.sizes;
        }

        #endregion

        #region StyleUIHelper

        /// <summary>
        /// Reads the formatting at the owner editor's current selection once through a
        /// StyleUIHelper and pushes it into every control. When a getter returns null, the toggle
        /// is unchecked or the dropdown selection is cleared. Show calls this before attaching the
        /// control handlers, so these assignments execute no editor commands.
        /// </summary>
        private void UpdateUI()
        {
            if (this.radRichTextBox == null)
            {
                return;
            }

            StyleUIHelper styleUIHelper = new StyleUIHelper(this.radRichTextBox);

            FontWeight? fontWeight = styleUIHelper.GetFontWeightOfSpanStyle();
            if (this.radToggleButtonBold != null)
            {
                // Checked only for exactly Bold; a null weight or any other weight unchecks the
                // button.
                this.radToggleButtonBold.IsChecked = fontWeight.HasValue && fontWeight.Value == FontWeights.Bold;
            }

            FontStyle? fontStyle = styleUIHelper.GetFontStyleOfSpanStyle();
            if (this.radToggleButtonItalic != null)
            {
                this.radToggleButtonItalic.IsChecked = fontStyle.HasValue && fontStyle.Value == FontStyles.Italic;
            }

            if (this.radToggleButtonUnderline != null)
            {
                bool? underline = styleUIHelper.GetUnderline();
                // A null underline result counts as not underlined.
                this.radToggleButtonUnderline.IsChecked = underline.HasValue && styleUIHelper.GetUnderline().Value;
            }

            FontFamily fontFamily = styleUIHelper.GetFontFamilyOfSpanStyle();
            if (this.radDropDownListFontFamily != null)
            {
                // The dropdown values are display names of registered fonts (see Show), so a null
                // family, or one FontManager has no registration for, clears the selection instead
                // of matching an item.
                FontFamilyInfo fontFamilyInfo = fontFamily == null ? null : FontManager.GetRegisteredFontFamilyInfo(fontFamily);
                this.radDropDownListFontFamily.SelectedValue = fontFamilyInfo == null ? null : fontFamilyInfo.DisplayName;
            }

            double? fontSize = styleUIHelper.GetFontSizeOfSpanStyle();
            if (this.radDropDownListFontSize != null)
            {
                this.SetFontSizeComboValue(fontSize);
            }

            RadTextAlignment? textAlignment = styleUIHelper.GetTextAlignmentOfParagraphStyle();
            if (this.radToggleButtonCenterTextAlign != null)
            {
                // Only centered alignment is reflected; any other alignment or null leaves the
                // toggle unchecked.
                this.radToggleButtonCenterTextAlign.IsChecked = textAlignment.HasValue && textAlignment.Value == RadTextAlignment.Center;
            }

            if (this.radToggleButtonNumberedList != null)
            {
                this.radToggleButtonNumberedList.IsChecked = styleUIHelper.GetIsNumbered();
            }

            if (this.radToggleButtonBulletedList != null)
            {
                this.radToggleButtonBulletedList.IsChecked = styleUIHelper.GetIsBulleted();
            }
        }

        /// <summary>
        /// Selects a size that arrives in DIPs in the points-based size dropdown, adding it to the
        /// list when it is missing. Shared by UpdateUI and the FontSizeChanged command handler.
        /// </summary>
        private void SetFontSizeComboValue(double? fontSize)
        {
            // Null and double.MaxValue are both treated as no size, so the dropdown shows no item.
            if (!fontSize.HasValue || fontSize.Value == double.MaxValue)
            {
                this.radDropDownListFontSize.SelectedItem = null;
                return;
            }

            // Converts to points and rounds to a whole number because the list holds ints; a
            // fractional size therefore displays as the nearest whole point value.
            var fontSizeInPoints = (int)System.Math.Round(Unit.DipToPoint(fontSize.Value));

            // This is the same BindingList assigned in the constructor, so an insert here changes
            // the field and the dropdown items together.
            var sizes = this.radDropDownListFontSize.DataSource as BindingList<int>;

            if (!sizes.Contains(fontSizeInPoints))
            {
                // Finds the first listed size larger than the new one; i ends at Count when none
                // is larger. Example: for 15 the loop stops at index 6 (value 16) and 15 goes in
                // before it, giving 14, 15, 16; for 100 the loop runs out and 100 is appended
                // after 72.
                int i = 0;
                for (; i < sizes.Count; i++)
                {
                    if (sizes[i] > fontSizeInPoints)
                    {
                        break;
                    }
                }

                sizes.Insert(i, fontSizeInPoints);
            }

            // After the insert the value is present in the list, so SelectedValue finds a matching
            // item.
            this.radDropDownListFontSize.SelectedValue = fontSizeInPoints;
        }

        #region Event Handlers

        /// <summary>
        /// Subscribes to the owner editor's command notifications so the controls follow style
        /// changes made through these commands by any caller, not only by this toolbar. Does
        /// nothing when no editor is attached.
        /// </summary>
        private void AttachCommandsAndEventHandlers()
        {
            if (radRichTextBox == null)
            {
                return;
            }

            radRichTextBox.Commands.ToggleBoldCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleBoldCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleItalicCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleItalicCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleUnderlineCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleUnderlineCommand_ToggleStateChanged);
            radRichTextBox.Commands.ChangeTextAlignmentCommand.TextAlignmentChanged += new EventHandler<StylePropertyChangedEventArgs<RadTextAlignment?>>(this.ChangeTextAlignmentCommand_TextAlignmentChanged);
            radRichTextBox.Commands.ToggleBulletsCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleBulletsCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleNumberedCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleNumberedCommand_ToggleStateChanged);
            radRichTextBox.Commands.ChangeFontSizeCommand.FontSizeChanged += new EventHandler<StylePropertyChangedEventArgs<double>>(this.ChangeFontSizeCommand_FontSizeChanged);
            radRichTextBox.Commands.ChangeFontFamilyCommand.FontFamilyChanged += new EventHandler<StylePropertyChangedEventArgs<FontFamily>>(this.ChangeFontFamilyCommand_FontFamilyChanged);
        }

        /// <summary>
        /// Removes exactly the handlers the attach method adds. Show calls it before attaching, so
        /// a repeated Show leaves one subscription per event, and OnVisibleChanged calls it so the
        /// editor's commands stop updating a hidden toolbar.
        /// </summary>
        private void DetachCommandsAndEventHandlers()
        {
            if (radRichTextBox == null)
            {
                return;
            }

            radRichTextBox.Commands.ToggleBoldCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleBoldCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleItalicCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleItalicCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleUnderlineCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleUnderlineCommand_ToggleStateChanged);
            radRichTextBox.Commands.ChangeTextAlignmentCommand.TextAlignmentChanged -= new EventHandler<StylePropertyChangedEventArgs<RadTextAlignment?>>(this.ChangeTextAlignmentCommand_TextAlignmentChanged);
            radRichTextBox.Commands.ToggleBulletsCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleBulletsCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleNumberedCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(this.ToggleNumberedCommand_ToggleStateChanged);
            radRichTextBox.Commands.ChangeFontSizeCommand.FontSizeChanged -= new EventHandler<StylePropertyChangedEventArgs<double>>(this.ChangeFontSizeCommand_FontSizeChanged);
            radRichTextBox.Commands.ChangeFontFamilyCommand.FontFamilyChanged -= new EventHandler<StylePropertyChangedEventArgs<FontFamily>>(this.ChangeFontFamilyCommand_FontFamilyChanged);
        }

        /// <summary>
        /// Connects user actions on each control to the handlers at the end of the class that
        /// execute editor commands. It needs no editor check because the controls exist from
        /// construction on.
        /// </summary>
        private void AttachControlsEvents()
        {
            this.radDropDownListFontFamily.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFontFamily_SelectedIndexChanged);
            this.radDropDownListFontSize.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFontSize_SelectedIndexChanged);
            this.radButtonIncreaseFontSize.Click += new EventHandler(this.radButtonIncreaseFontSize_Click);
            this.radButtonDecreaseFontSize.Click += new EventHandler(this.radButtonDecreaseFontSize_Click);
            this.radButtonOutdent.Click += new EventHandler(this.radButtonOutdent_Click);
            this.radButtonIndent.Click += new EventHandler(this.radButtonIndent_Click);
            this.radToggleButtonBold.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonBold_ToggleStateChanged);
            this.radToggleButtonItalic.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonItalic_ToggleStateChanged);
            this.radToggleButtonUnderline.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonUnderline_ToggleStateChanged);
            this.radToggleButtonCenterTextAlign.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonCenterTextAlign_ToggleStateChanged);
            this.radButtonHighlightColor.Click += new EventHandler(this.radButtonHighlightColor_Click);
            this.radButtonForeColor.Click += new EventHandler(this.radButtonForeColor_Click);
            this.radToggleButtonBulletedList.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonBulletedList_ToggleStateChanged);
            this.radToggleButtonNumberedList.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonNumberedList_ToggleStateChanged);
        }

        /// <summary>
        /// Removes the control handlers; called on hide and before re-attaching in Show.
        /// </summary>
        private void DetachControlsEvents()
        {
            this.radDropDownListFontFamily.SelectedIndexChanged -= new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFontFamily_SelectedIndexChanged);
            this.radDropDownListFontSize.SelectedIndexChanged -= new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.radDropDownListFontSize_SelectedIndexChanged);
            this.radButtonIncreaseFontSize.Click -= new EventHandler(this.radButtonIncreaseFontSize_Click);
            this.radButtonDecreaseFontSize.Click -= new EventHandler(this.radButtonDecreaseFontSize_Click);
            this.radButtonOutdent.Click -= new EventHandler(this.radButtonOutdent_Click);
            this.radButtonIndent.Click -= new EventHandler(this.radButtonIndent_Click);
            this.radToggleButtonBold.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonBold_ToggleStateChanged);
            this.radToggleButtonItalic.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonItalic_ToggleStateChanged);
            this.radToggleButtonUnderline.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonUnderline_ToggleStateChanged);
            this.radToggleButtonCenterTextAlign.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonCenterTextAlign_ToggleStateChanged);
            this.radButtonHighlightColor.Click -= new EventHandler(this.radButtonHighlightColor_Click);
            this.radButtonForeColor.Click -= new EventHandler(this.radButtonForeColor_Click);
            this.radToggleButtonBulletedList.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonBulletedList_ToggleStateChanged);
            this.radToggleButtonNumberedList.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(this.radToggleButtonNumberedList_ToggleStateChanged);
        }

        #region Command Event Handlers

        /// <summary>
        /// Each command handler writes the value the command reports into the matching control.
        /// They run only while subscribed by Show, and the control handlers unsubscribe the
        /// relevant one around their own Execute calls.
        /// </summary>
        private void ToggleBoldCommand_ToggleStateChanged(object sender, StylePropertyChangedEventArgs<bool> e)
        {
            this.radToggleButtonBold.IsChecked = e.NewValue;
        }

        private void ToggleItalicCommand_ToggleStateChanged(object sender, StylePropertyChangedEventArgs<bool> e)
        {
            this.radToggleButtonItalic.IsChecked = e.NewValue;
        }

        private void ToggleUnderlineCommand_ToggleStateChanged(object sender, StylePropertyChangedEventArgs<bool> e)
        {
            this.radToggleButtonUnderline.IsChecked = e.NewValue;
        }

        private void ChangeTextAlignmentCommand_TextAlignmentChanged(object sender, StylePropertyChangedEventArgs<RadTextAlignment?> e)
        {
            // Same rule as UpdateUI: only Center checks the toggle.
            this.radToggleButtonCenterTextAlign.IsChecked = e.NewValue.HasValue && e.NewValue.Value == RadTextAlignment.Center;
        }

        private void ToggleBulletsCommand_ToggleStateChanged(object sender, StylePropertyChangedEventArgs<bool> e)
        {
            this.radToggleButtonBulletedList.IsChecked = e.NewValue;
        }

        private void ToggleNumberedCommand_ToggleStateChanged(object sender, StylePropertyChangedEventArgs<bool> e)
        {
            this.radToggleButtonNumberedList.IsChecked = e.NewValue;
        }

        private void ChangeFontSizeCommand_FontSizeChanged(object sender, StylePropertyChangedEventArgs<double> e)
        {
            // Reuses the DIP-to-points logic, so a reported size that is not yet listed gets
            // inserted into the dropdown.
            this.SetFontSizeComboValue(e.NewValue);
        }

        private void ChangeFontFamilyCommand_FontFamilyChanged(object sender, StylePropertyChangedEventArgs<FontFamily> e)
        {
            // Same mapping as UpdateUI: a family without a registration clears the dropdown
            // selection.
            FontFamilyInfo info = FontManager.GetRegisteredFontFamilyInfo(e.NewValue);
            this.radDropDownListFontFamily.SelectedValue = info == null ? null : info.DisplayName;
        }

        #endregion

        /// <summary>
        /// Once the toolbar becomes invisible, both subscription sets are removed so neither the
        /// editor's commands nor the controls call into it until the next Show.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);

            if (!this.Visible)
            {
                this.DetachCommandsAndEventHandlers();
                this.DetachControlsEvents();
            }
        }

        /// <summary>
        /// Opens the toolbar at location for owner and syncs it with owner's current formatting.
        /// The fonts are loaded before UpdateUI so a family can be selected, and UpdateUI runs
        /// before the handlers are attached so filling the controls executes no commands.
        /// </summary>
        public void Show(Point location, RadRichTextBox owner)
        {
            // Calling Show while the popup is open hides it first, so it reopens at the new
            // location.
            if (this.IsPopupOpen)
            {
                this.Hide();
            }

            // DataSource is cleared before DisplayMember and ValueMember are set, then the
            // registered fonts are bound again, so the list includes fonts registered since the
            // last Show. Both members are DisplayName, so SelectedValue is the display name that
            // the family handler passes to ChangeFontFamilyCommand.
            this.radDropDownListFontFamily.DataSource = null;
            this.radDropDownListFontFamily.DisplayMember = "DisplayName";
            this.radDropDownListFontFamily.ValueMember = "DisplayName";
            this.radDropDownListFontFamily.DataSource = FontManager.GetRegisteredFonts();

            // Every handler acts on this editor; the reference stays assigned after the toolbar
            // hides.
            this.radRichTextBox = owner;

            this.UpdateUI();

            // Detaching before attaching keeps each handler subscribed once even when Show is
            // called again without a hide in between.
            this.DetachControlsEvents();
            this.DetachCommandsAndEventHandlers();

            this.ShowPopup(location, this.radRichTextBox);

            this.AttachCommandsAndEventHandlers();

            this.AttachControlsEvents();

            // For a read-only editor every child control is disabled, so the toolbar shows the
            // formatting but cannot change it; otherwise all are enabled again, undoing an earlier
            // read-only Show.
            foreach (Control control in this.Controls)
            {
                control.Enabled = !this.radRichTextBox.IsReadOnly;
            }
        }

        #endregion

        #region ISelectionMiniToolBar Members

        /// <summary>
        /// Width and Height expose the control's current pixel size as doubles for
        /// ISelectionMiniToolBar.
        /// </summary>
        public double Width
        {
            get
            {
                return this.Size.Width;
            }
        }

        public double Height
        {
            get
            {
                return this.Size.Height;
            }
        }

        /// <summary>
        /// Explicit interface implementation that forwards callers holding ISelectionMiniToolBar to
        /// the class's own Hide.
        /// </summary>
        void ISelectionMiniToolBar.Hide()
        {
            this.Hide();
        }

        #endregion
        #endregion

        /// <summary>
        /// Applies the chosen family by its display name. FontFamilyChanged is unsubscribed during
        /// Execute so the command's notification does not write back into this dropdown while its
        /// own selection change is being handled, then it is subscribed again.
        /// </summary>
        private void radDropDownListFontFamily_SelectedIndexChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            this.radRichTextBox.Commands.ChangeFontFamilyCommand.FontFamilyChanged -= new EventHandler<StylePropertyChangedEventArgs<FontFamily>>(ChangeFontFamilyCommand_FontFamilyChanged);

            this.radRichTextBox.Commands.ChangeFontFamilyCommand.Execute(this.radDropDownListFontFamily.SelectedValue);
            this.radRichTextBox.Commands.ChangeFontFamilyCommand.FontFamilyChanged += new EventHandler<StylePropertyChangedEventArgs<FontFamily>>(ChangeFontFamilyCommand_FontFamilyChanged);

        }

        /// <summary>
        /// Same unsubscribe, execute, resubscribe pattern for size. The size is read from the
        /// dropdown text in points, converted back to DIPs and rounded, the reverse of
        /// SetFontSizeComboValue.
        /// </summary>
        private void radDropDownListFontSize_SelectedIndexChanged(object sender, Telerik.WinControls.UI.Data.PositionChangedEventArgs e)
        {
            radRichTextBox.Commands.ChangeFontSizeCommand.FontSizeChanged -= new EventHandler<StylePropertyChangedEventArgs<double>>(ChangeFontSizeCommand_FontSizeChanged);
            double fontSize;
            double.TryParse(radDropDownListFontSize.Text, out fontSize);
            radRichTextBox.Commands.ChangeFontSizeCommand.Execute(System.Math.Round(Unit.PointToDip(fontSize)));

            radRichTextBox.Commands.ChangeFontSizeCommand.FontSizeChanged += new EventHandler<StylePropertyChangedEventArgs<double>>(ChangeFontSizeCommand_FontSizeChanged);
        }

        /// <summary>
        /// The increase, decrease, indent and outdent buttons run parameterless commands on the
        /// selection and leave the toolbar's own controls untouched.
        /// </summary>
        private void radButtonIncreaseFontSize_Click(object sender, EventArgs e)
        {
            this.radRichTextBox.Commands.IncrementFontSizeCommand.Execute();
        }

        private void radButtonDecreaseFontSize_Click(object sender, EventArgs e)
        {
            this.radRichTextBox.Commands.DecrementFontSizeCommand.Execute();
        }

        private void radButtonIndent_Click(object sender, EventArgs e)
        {
            this.radRichTextBox.Commands.IncrementParagraphLeftIndentCommand.Execute();
        }

        private void radButtonOutdent_Click(object sender, EventArgs e)
        {
            this.radRichTextBox.Commands.DecrementParagraphLeftIndentCommand.Execute();
        }

        /// <summary>
        /// The command toggles the selection's bold state itself, and the button's new state is not
        /// passed to it. Its notification is unsubscribed during Execute so the result is not
        /// written back into the button while the button's own event is still being handled.
        /// </summary>
        private void radToggleButtonBold_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            radRichTextBox.Commands.ToggleBoldCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleBoldCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleBoldCommand.Execute();
            radRichTextBox.Commands.ToggleBoldCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleBoldCommand_ToggleStateChanged);
        }

        /// <summary>
        /// Same unsubscribe, execute, resubscribe pattern as bold.
        /// </summary>
        private void radToggleButtonItalic_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            radRichTextBox.Commands.ToggleItalicCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleItalicCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleItalicCommand.Execute();
            radRichTextBox.Commands.ToggleItalicCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleItalicCommand_ToggleStateChanged);
        }

        /// <summary>
        /// Same pattern as bold, for underline.
        /// </summary>
        private void radToggleButtonUnderline_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            radRichTextBox.Commands.ToggleUnderlineCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleUnderlineCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleUnderlineCommand.Execute();
            radRichTextBox.Commands.ToggleUnderlineCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleUnderlineCommand_ToggleStateChanged);
        }

        /// <summary>
        /// Same pattern, using the alignment notification; the command receives Center as its
        /// argument.
        /// </summary>
        private void radToggleButtonCenterTextAlign_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            radRichTextBox.Commands.ChangeTextAlignmentCommand.TextAlignmentChanged -= new EventHandler<StylePropertyChangedEventArgs<RadTextAlignment?>>(ChangeTextAlignmentCommand_TextAlignmentChanged);
            radRichTextBox.Commands.ChangeTextAlignmentCommand.Execute(RadTextAlignment.Center);
            radRichTextBox.Commands.ChangeTextAlignmentCommand.TextAlignmentChanged += new EventHandler<StylePropertyChangedEventArgs<RadTextAlignment?>>(ChangeTextAlignmentCommand_TextAlignmentChanged);
        }

        /// <summary>
        /// Opens a new color dialog on each click and applies the picked color to the text
        /// foreground only when the user confirms with OK; cancelling changes nothing.
        /// SelectedColor is cast to System.Drawing.Color for the command.
        /// </summary>
        private void radButtonForeColor_Click(object sender, EventArgs e)
        {
            RadColorDialog dialog = new RadColorDialog();
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                this.radRichTextBox.Commands.ChangeFontForeColorCommand.Execute((Color)dialog.SelectedColor);
            }
        }

        /// <summary>
        /// Same flow as the foreground button, applied through the highlight command.
        /// </summary>
        private void radButtonHighlightColor_Click(object sender, EventArgs e)
        {
            RadColorDialog dialog = new RadColorDialog();
            if (dialog.ShowDialog() == DialogResult.OK)
            {
                this.radRichTextBox.Commands.ChangeFontHighlightColorCommand.Execute((Color)dialog.SelectedColor);
            }
        }

        /// <summary>
        /// Makes bullets and numbering exclusive in the toolbar. Both list notifications and the
        /// numbered button's handler are unsubscribed first, so unchecking the numbered button here
        /// runs no ToggleNumberedCommand and the bullet command's result is not written back into
        /// the buttons. Everything is subscribed again after Execute.
        /// </summary>
        private void radToggleButtonBulletedList_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            radRichTextBox.Commands.ToggleNumberedCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleNumberedCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleBulletsCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleBulletsCommand_ToggleStateChanged);
            radToggleButtonNumberedList.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(radToggleButtonNumberedList_ToggleStateChanged);
            radToggleButtonNumberedList.IsChecked = false;
            radRichTextBox.Commands.ToggleBulletsCommand.Execute();
            radToggleButtonNumberedList.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(radToggleButtonNumberedList_ToggleStateChanged);
            radRichTextBox.Commands.ToggleNumberedCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleNumberedCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleBulletsCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleBulletsCommand_ToggleStateChanged);

        }

        /// <summary>
        /// Same as the bulleted handler with the roles swapped: it silently unchecks the bulleted
        /// button, then toggles numbering.
        /// </summary>
        private void radToggleButtonNumberedList_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            radRichTextBox.Commands.ToggleNumberedCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleNumberedCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleBulletsCommand.ToggleStateChanged -= new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleBulletsCommand_ToggleStateChanged);
            radToggleButtonBulletedList.ToggleStateChanged -= new Telerik.WinControls.UI.StateChangedEventHandler(radToggleButtonBulletedList_ToggleStateChanged);
            radToggleButtonBulletedList.IsChecked = false;
            radRichTextBox.Commands.ToggleNumberedCommand.Execute();
            radToggleButtonBulletedList.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(radToggleButtonBulletedList_ToggleStateChanged);
            radRichTextBox.Commands.ToggleNumberedCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleNumberedCommand_ToggleStateChanged);
            radRichTextBox.Commands.ToggleBulletsCommand.ToggleStateChanged += new EventHandler<StylePropertyChangedEventArgs<bool>>(ToggleBulletsCommand_ToggleStateChanged);

        }

        /// <summary>
        /// Answers WM_MOUSEACTIVATE with MA_NOACTIVATE instead of passing it on, so a click on the
        /// toolbar leaves the previously active window active; every other message goes to the base
        /// handler.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_MOUSEACTIVATE)
            {
                m.Result = (IntPtr)MA_NOACTIVATE;
            }
            else
            {
                base.WndProc(ref m);
            }
        }
    }
}
