/*
 * Edits document watermark settings in a modeless form that can be hidden and shown again instead
 * of being destroyed. ShowDialog loads the given settings into the controls, and
 * UpdateDialogButtons then enables only the editors and buttons that fit the chosen watermark
 * type. Every radio toggle, text edit and image pick calls UpdateDialogButtons again. OK and Apply
 * build a fresh DocumentWatermarkSettings from the controls and hand it to the callback given to
 * ShowDialog. The picture stream and its availability flag are shared by image insertion, settings
 * building and OnClosing, which disposes the stream and cancels the real close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Text;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.UI.Extensibility;
using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;
using OpenFileDialog = Telerik.WinControls.RichTextEditor.UI.OpenFileDialog;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public partial class WatermarkSettingsDialog: RadForm, IWatermarkSettingsDialog
    {
        /// <summary>
        /// Assigned on each ShowDialog; OK and Apply skip the call when it is null.
        /// </summary>
        private Action<DocumentWatermarkSettings> applyCallback;
        /// <summary>
        /// Stays true until default text settings have been created once; later showings whose
        /// settings lack text settings keep the control values from the previous showing.
        /// </summary>
        bool isFirstTime;
        /// <summary>
        /// Opened by the image picker and passed into WatermarkImageSettings; OnClosing disposes it
        /// only while isPictureAvailable is true.
        /// </summary>
        Stream watermarkImageStream;
        /// <summary>
        /// Gates OK and Apply for image watermarks; reset on closing, so each new showing needs the
        /// image picked again.
        /// </summary>
        bool isPictureAvailable;
        /// <summary>
        /// Set by ShowDialog, used by Apply to repaint the editor, and cleared on closing.
        /// </summary>
        RadRichTextBox owner;

        public WatermarkSettingsDialog()
        {
            
            this.InitializeComponent();
            this.isFirstTime = true;
            this.isPictureAvailable = false;
            // Only families that offer regular, italic and bold styles are listed, so other
            // installed fonts cannot be chosen.
            InstalledFontCollection installedFontCollection = new InstalledFontCollection();

            List<System.Drawing.FontFamily> installedFonts = new List<System.Drawing.FontFamily>();

            foreach (System.Drawing.FontFamily fontFamily in installedFontCollection.Families)
            {
                if (fontFamily.IsStyleAvailable(System.Drawing.FontStyle.Regular) &&
                    fontFamily.IsStyleAvailable(System.Drawing.FontStyle.Italic) &&
                    fontFamily.IsStyleAvailable(System.Drawing.FontStyle.Bold))
                {
                    installedFonts.Add(fontFamily);
                }
            }

            // With Name as the value member, SelectedValue is a family name string, which
            // GetWatermarkSettings reads with "as string" and SetWatermarkSettingsDialog matches
            // against FontFamily.Source.
            this.radDropDownListFonts.DisplayMember = "Name";
            this.radDropDownListFonts.ValueMember = "Name";
            this.radDropDownListFonts.DataSource = installedFonts;
            this.radDropDownListFonts.AutoCompleteMode = AutoCompleteMode.SuggestAppend;

            // Items are doubles, so SelectedValue is a boxed double and the cast in
            // GetWatermarkSettings holds; sizes outside this list travel through the Text property
            // instead.
            this.radDropDownListSize.DataSource = new List<double> {24, 26, 28, 36, 48, 72, 84, 90, 96, 102, 110, 130, 140};
            LocalizeStrings();
        }

        /// <summary>
        /// Runs from the constructor after InitializeComponent, so these strings replace the
        /// designer captions; overrides can supply other captions.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_Header");

            this.radLabelText.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Text");
            this.radLabelColor.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Color");
            this.radLabelFont.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Font");
            this.radLabelSize.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Size");
            this.radGroupBoxLayout.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Layout");
            this.radLabelTransparency.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Transparency");

            this.radRadioButtonNoWatermark.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_NoWatermark");
            this.radRadioButtonImageWatermark.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_PictureWatermark");
            this.radRadioButtonTextWatermark.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextWatermark");

            this.radRadioButtonHorizontal.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_LayoutHorizontal");
            this.radRadioButtonDiagonal.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_LayoutDiagonal");
            this.radCheckBoxSemitransparent.Text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_TextSettings_Semitransparent");

            this.radButtonApply.Text = LocalizationManager.GetString("Apply");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }

        /// <summary>
        /// Show is modeless, so this returns at once and results arrive only through applyCallback.
        /// The radio changes made while loading fire the toggle handlers, which use neither the
        /// callback nor the owner, so assigning those afterwards is harmless.
        /// </summary>
        public void ShowDialog(DocumentWatermarkSettings watermarkSettings, Action<DocumentWatermarkSettings> applyCallback, RadRichTextBox owner)
        {
            this.Owner = owner.ElementTree.Control.FindForm();
            SetWatermarkSettingsDialog(watermarkSettings);
            UpdateDialogButtons();
            this.applyCallback = applyCallback;
            this.owner = owner;
            this.Show();
        }

        /// <summary>
        /// A null settings object only checks "No watermark"; text, font and size controls keep
        /// whatever they held before.
        /// </summary>
        private void SetWatermarkSettingsDialog(DocumentWatermarkSettings watermarkSettings)
        {
            if(watermarkSettings == null)
            {
                this.radRadioButtonNoWatermark.IsChecked = true;
                return;
            }

            switch (watermarkSettings.Type)
            {
                case WatermarkType.NoWatermark:
                    this.radRadioButtonNoWatermark.IsChecked = true;
                    break;
                case WatermarkType.ImageWatermark:
                    this.radRadioButtonImageWatermark.IsChecked = true;
                    break;
                case WatermarkType.TextWatermark:
                    this.radRadioButtonTextWatermark.IsChecked = true;
                    break;
            }

            // Writes default text settings into the caller's object, on the first showing only, so
            // the text controls start with the localized default text.
            if (watermarkSettings.TextSettings == null && this.isFirstTime)
            {
                watermarkSettings.TextSettings = new WatermarkTextSettings(LocalizationManager.GetString("Documents_WatermarkSettingsDialog_Text"));
                this.isFirstTime = false;
            }

            if(watermarkSettings.TextSettings != null)
            {
                this.radTextBoxText.Text = watermarkSettings.TextSettings.Text;

                FontFamily fontFamily = watermarkSettings.TextSettings.FontFamily;
                this.radDropDownListFonts.SelectedValue = fontFamily.Source;

                double fontSize = watermarkSettings.TextSettings.FontSize;
                this.radDropDownListSize.SelectedValue = fontSize;

                // A size missing from the list, for example 60, leaves SelectedValue null, so it
                // is written as text; GetWatermarkSettings' TryParse then reads 60 back.
                if (this.radDropDownListSize.SelectedValue == null)
                {
                    this.radDropDownListSize.Text = fontSize.ToString();
                }

                this.radColorBoxColor.Value = watermarkSettings.TextSettings.ForegroundColor;

                // Checked only on an exact match with the semitransparent constant; any other
                // opacity shows unchecked and is saved as WATERMARK_OPACITY.
                this.radCheckBoxSemitransparent.IsChecked = watermarkSettings.TextSettings.Opacity ==
                                                            DocumentDefaultSettings.WATERMARK_SEMITRANSPARENT_OPACITY;

                // Any nonzero angle, such as 30, shows as Diagonal and is saved back as
                // WATERMARK_ROTATION_ANGLE, so custom angles are not kept.
                if (watermarkSettings.TextSettings.RotateAngle != 0)
                {
                    this.radRadioButtonDiagonal.IsChecked = true;
                }
                else
                {
                    this.radRadioButtonHorizontal.IsChecked = true;    
                }
            }
        }

        /// <summary>
        /// The image radio is tested before the text radio; if neither is checked the result is
        /// NoWatermark.
        /// </summary>
        private WatermarkType GetWatermarkType()
        {
            WatermarkType watermarkType = WatermarkType.NoWatermark;
            if (this.radRadioButtonImageWatermark.IsChecked)
            {
                watermarkType = WatermarkType.ImageWatermark;
            }
            else if (this.radRadioButtonTextWatermark.IsChecked)
            {
                watermarkType = WatermarkType.TextWatermark;
            }

            return watermarkType;
        }

        /// <summary>
        /// Builds a new object each time. Text settings are filled whatever the type, so text
        /// choices are passed on even for image or no watermark.
        /// </summary>
        private DocumentWatermarkSettings GetWatermarkSettings()
        {
            DocumentWatermarkSettings documentWatermarkSettings = new DocumentWatermarkSettings();
            
            documentWatermarkSettings.Type = this.GetWatermarkType();
            if (documentWatermarkSettings.Type == WatermarkType.ImageWatermark)
            {
                if (isPictureAvailable)
                {
                    // Each OK or Apply wraps the same stream field in new image settings.
                    documentWatermarkSettings.ImageSettings = new WatermarkImageSettings(this.watermarkImageStream);
                }
            }

            documentWatermarkSettings.TextSettings = new WatermarkTextSettings();
            // When the text is null, the text that WatermarkTextSettings starts with is kept.
            if (this.radTextBoxText.Text != null)
            {
                documentWatermarkSettings.TextSettings.Text = this.radTextBoxText.Text;
            }
            documentWatermarkSettings.TextSettings.ForegroundColor = this.radColorBoxColor.Value;

            // With no selection the cast gives null and the default font family stays.
            string fontName = this.radDropDownListFonts.SelectedValue as string;
            if (fontName != null)
            {
                documentWatermarkSettings.TextSettings.FontFamily = new FontFamily(fontName);
            }

            double fontSize;
            // Typed text wins over the selection: "60" gives 60. Text like "abc" falls back to the
            // selected item, and if nothing is selected the default size stays. TryParse uses the
            // current culture.
            if (double.TryParse(this.radDropDownListSize.Text, out fontSize))
            {
                documentWatermarkSettings.TextSettings.FontSize = fontSize;
            }
            else if (this.radDropDownListSize.SelectedValue != null)
            {
                documentWatermarkSettings.TextSettings.FontSize = (double)this.radDropDownListSize.SelectedValue;
            }

            // The layout radios reduce rotation to one of two constants.
            if (this.radRadioButtonDiagonal.IsChecked)
            {
                documentWatermarkSettings.TextSettings.RotateAngle = DocumentDefaultSettings.WATERMARK_ROTATION_ANGLE;
            }
            else
            {
                documentWatermarkSettings.TextSettings.RotateAngle = DocumentDefaultSettings.WATERMARK_NO_ROTATION_ANGLE;
            }

            if (this.radCheckBoxSemitransparent.IsChecked)
            {
                documentWatermarkSettings.TextSettings.Opacity = DocumentDefaultSettings.WATERMARK_SEMITRANSPARENT_OPACITY;
            }
            else
            {
                documentWatermarkSettings.TextSettings.Opacity = DocumentDefaultSettings.WATERMARK_OPACITY;
            }

            return documentWatermarkSettings;
        }

        /// <summary>
        /// No watermark enables OK and Apply and disables every editor. Image enables OK and Apply
        /// only once a picture has been loaded, and leaves only the image button active. Text
        /// enables OK and Apply only when the text box is non-empty and enables the text editors
        /// but not the image button.
        /// </summary>
        private void UpdateDialogButtons()
        {
            WatermarkType watermarkType = this.GetWatermarkType();

            switch (watermarkType)
            {
                case WatermarkType.NoWatermark:
                    this.radButtonOK.Enabled = true;
                    this.radButtonApply.Enabled = true;
                    SetAll(false);
                    return;
                case WatermarkType.ImageWatermark:
                    this.radButtonOK.Enabled = this.isPictureAvailable;
                    this.radButtonApply.Enabled = this.isPictureAvailable;
                    SetAll(false);
                    radButtonInsertImage.Enabled = true;
                    return;
            }


            bool textNotEmpty = !string.IsNullOrEmpty(this.radTextBoxText.Text);

            this.radButtonOK.Enabled = textNotEmpty;
            this.radButtonApply.Enabled = textNotEmpty;
            SetAll(true);
            radButtonInsertImage.Enabled = false;
        }

        /// <summary>
        /// Also toggles the image button, so callers set that button again afterwards.
        /// </summary>
        private void SetAll(bool toValue)
        {
            this.radButtonInsertImage.Enabled = toValue;
            this.radTextBoxText.Enabled = toValue;
            this.radColorBoxColor.Enabled = toValue;
            this.radDropDownListFonts.Enabled = toValue;
            this.radDropDownListSize.Enabled = toValue;
            this.radCheckBoxSemitransparent.Enabled = toValue;
            this.radRadioButtonHorizontal.Enabled = toValue;
            this.radRadioButtonDiagonal.Enabled = toValue;
        }

        private void radButtonOK_Click(object sender, EventArgs e)
        {
            // Repeats the rule that disables the button, so an image type without a picture never
            // reaches the callback.
            if (this.GetWatermarkType() == WatermarkType.ImageWatermark && !isPictureAvailable)
            {
                return;
            }
            DocumentWatermarkSettings settings = this.GetWatermarkSettings();

            if (this.applyCallback != null)
            {
                this.applyCallback(settings);
            }

            this.DialogResult = DialogResult.OK;
            // Close leads to OnClosing, which hides the form instead of disposing it.
            this.Close();
        }

        private void radButtonApply_Click(object sender, EventArgs e)
        {
            if (this.GetWatermarkType() == WatermarkType.ImageWatermark && !isPictureAvailable)
            {
                return;
            }

            // Applies the settings the same way as OK but keeps the dialog open.
            DocumentWatermarkSettings settings = this.GetWatermarkSettings();
            
            if (this.applyCallback != null)
            {
                this.applyCallback(settings);
            }

            this.DialogResult = DialogResult.OK;
            // Repaints the editor so the applied watermark shows while the dialog stays up.
            owner.Invalidate();
        }

        private void radButtonCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void radTextBoxText_TextChanged(object sender, EventArgs e)
        {
            this.UpdateDialogButtons();
        }

        /// <summary>
        /// A picture is stored only when the file dialog returns true and the extension is
        /// supported. Cancelling or picking an unsupported file leaves any earlier picture in
        /// place, and the buttons are refreshed in every case.
        /// </summary>
        private void radButtonInsertImage_Click(object sender, EventArgs e)
        {
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = InsertPictureCommand.GetFilter();
            if (dialog.ShowDialog())
            {
                string extension = System.IO.Path.GetExtension(dialog.FileName);
                if (InsertPictureCommand.IsSupportedImageFormat(extension))
                {
                    Stream fileStream = dialog.OpenFile();
                    this.watermarkImageStream = fileStream;
                    this.isPictureAvailable = true;
                }
            }

            UpdateDialogButtons();
        }

        /// <summary>
        /// The radio toggle handlers all run the same refresh, which fires for the button being
        /// unchecked as well as the one being checked.
        /// </summary>
        private void radRadioButtonNoWatermark_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            this.UpdateDialogButtons();
        }

        private void radRadioButtonTextWatermark_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            this.UpdateDialogButtons();
        }

        private void radRadioButtonImageWatermark_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            this.UpdateDialogButtons();
        }

        /// <summary>
        /// Drops the owner references and disposes the picture stream, so the next showing starts
        /// without an image. The close is then cancelled and the form hidden, so the same instance,
        /// with its font list and isFirstTime state, can be shown again.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
            this.owner = null;
            this.Owner = null;
            if (isPictureAvailable)
            {
                this.isPictureAvailable = false;
                this.watermarkImageStream.Dispose();
            }
            e.Cancel = true;
            this.Hide();
        }
    }
}
