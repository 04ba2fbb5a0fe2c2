/*
 * Runs a reusable caption dialog over a RadDocument. It lets the user pick a caption label, a
 * position, a numbering format and optional chapter numbering, and it keeps a live preview of the
 * resulting caption. ShowInternal stores the context and fills the lists from
 * context.Document.CaptionDefinitions. Every option change then calls UpdateCaptionDocument, which
 * rebuilds the preview as a read-only label prefix from GetLabelText followed by whatever text the
 * user typed. OK copies the chosen options into a new CaptionDefinition and passes it, with the
 * typed text, to the context. Closing only hides the form and clears its state, so the same
 * instance can be shown again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;

using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Data;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// A <see cref="RadForm"/> dialog for inserting caption in the document.
    /// </summary>
    public class InsertCaptionDialog : RadForm, IInsertCaptionDialog
    {
        /// <summary>
        /// Set by ShowInternal and cleared in OnClosing. Most handlers dereference it, so they must
        /// not do real work while it is null.
        /// </summary>
        private InsertCaptionDialogContext context;
        /// <summary>
        /// Gate for UpdateCaptionDocument. It is false until ShowInternal runs and is reset to
        /// false in OnClosing before controls are cleared, so change events raised during teardown
        /// do not rebuild a preview against a null context.
        /// </summary>
        private bool shouldUpdate;
        private System.ComponentModel.IContainer components;
        private RadLabel radLabel1;
        private RadLabel radLabel2;
        private RadLabel radLabel3;
        private RadLabel radLabel4;
        private RadLabel radLabel5;
        private RadLabel radLabel6;
        private RadLabel radLabel7;
        private RadLabel radLabel8;
        private RadLabel radLabel9;
        private RadLabel radLabel10;
        /// <summary>
        /// Preview editor that holds the label prefix as a read-only range, followed by the
        /// editable caption text.
        /// </summary>
        private RadRichTextEditor radRichTextEditorLabel;
        private RadDropDownList radDropDownListLabel;
        private RadDropDownList radDropDownListPosition;
        private RadDropDownList radDropDownListFormat;
        private RadDropDownList radDropDownListStartStyle;
        private RadDropDownList radDropDownListSeparator;
        private RadCheckBox radCheckBoxExcludeLabel;
        private RadCheckBox radCheckBoxIncludeChapterNumber;
        private RadButton radButtonDeleteLabel;
        private RadButton radButtonNewLabel;
        private RadButton radButtonOK;
        private RadButton radButtonCancel;

        /// <summary>
        /// Sets up the preview editor as a single-line field: no Enter, no spell checking, mini
        /// toolbar or context menu. The DocumentChanging/DocumentChanged pair moves the caret
        /// handler from the old preview document to the new one every time UpdateCaptionDocument
        /// replaces it.
        /// </summary>
        public InsertCaptionDialog()
        {
            this.InitializeComponent();

            this.radRichTextEditorLabel.RichTextBoxElement.AcceptsReturn = false;
            this.radRichTextEditorLabel.RichTextBoxElement.IsSpellCheckingEnabled = false;
            this.radRichTextEditorLabel.RichTextBoxElement.DocumentInheritsDefaultStyleSettings = true;
            this.radRichTextEditorLabel.RichTextBoxElement.IsSelectionMiniToolBarEnabled = false;
            this.radRichTextEditorLabel.RichTextBoxElement.IsContextMenuEnabled = false;
            this.radRichTextEditorLabel.RichTextBoxElement.DocumentChanging += this.rtbLabel_DocumentChanging;
            this.radRichTextEditorLabel.RichTextBoxElement.DocumentChanged += this.rtbLabel_DocumentChanged;

            // The item order is relied on: index 0 means above, and buttonOK_Click treats any
            // other index as below.
            this.radDropDownListPosition.Items.Add(new RadListDataItem(LocalizationManager.GetString("Documents_InsertCaptionDialog_InsertAboveSelection")));
            this.radDropDownListPosition.Items.Add(new RadListDataItem(LocalizationManager.GetString("Documents_InsertCaptionDialog_InsertBelowSelection")));

            // Runs after InitializeComponent so the localized texts overwrite the designer
            // defaults.
            this.LocalizeStrings();
        }

        /// <summary>
        /// Virtual so a derived dialog can supply its own texts; it replaces every visible designer
        /// string except the example text's value.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Header");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Caption");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Options");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Label");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Position");
            this.radLabel5.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Numbering");
            this.radLabel6.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Format");
            this.radLabel7.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_ChapterStartsWithStyle");
            this.radLabel8.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_UseSeparator");
            this.radLabel9.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_Examples");
            this.radLabel10.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_CaptionExamples");
            this.radCheckBoxExcludeLabel.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_ExcludeLabelFromCaption");
            this.radCheckBoxIncludeChapterNumber.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_IncludeChapterNumber");
            this.radButtonDeleteLabel.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_DeleteLabel");
            this.radButtonNewLabel.Text = LocalizationManager.GetString("Documents_InsertCaptionDialog_NewLabel");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
        }

        /// <summary>
        /// Shows this dialog form.
        /// </summary>
        public void Show(InsertCaptionDialogContext context, RadRichTextBox owner)
        {
            this.ShowInternal(context, owner);
        }

        /// <summary>
        /// The order matters. The context and shouldUpdate must be set before
        /// ResetLabelComboBoxSource(0), because selecting index 0 raises
        /// comboLabel_SelectionChanged, which reads the context and rebuilds the preview.
        /// </summary>
        private void ShowInternal(InsertCaptionDialogContext context, RadRichTextBox owner)
        {
            this.Owner = owner.ElementTree.Control.FindForm();

            this.ThemeName = owner.ElementTree.ThemeName;
            this.context = context;
            this.shouldUpdate = true;

            this.ResetLabelComboBoxSource(0);

            // Precondition: CaptionDefinitions must hold at least one entry, since the selected
            // label item is dereferenced here.
            var captionDefinition = this.context.Document.CaptionDefinitions[this.radDropDownListLabel.SelectedItem.ToString()];

            // Each list is bound to tuples. Item1 is the shown text and Item2 is the value read
            // back through SelectedValue; for format and separator this is an enum member name.
            this.radDropDownListFormat.DisplayMember = "Item1";
            this.radDropDownListFormat.ValueMember = "Item2";
            this.radDropDownListFormat.DataSource = this.GetFormats();
            this.radDropDownListFormat.SelectedValue = captionDefinition.NumberingFormat.ToString();

            this.radCheckBoxIncludeChapterNumber.IsChecked = captionDefinition.IsLinkedToHeading;

            this.radDropDownListStartStyle.DisplayMember = "Item1";
            this.radDropDownListStartStyle.ValueMember = "Item2";
            this.radDropDownListStartStyle.DataSource = this.GetStartingStyles();
            // Index 0 (Heading 1) is the default, and it is replaced by the definition's heading
            // level only when the definition is linked to a heading.
            this.radDropDownListStartStyle.SelectedIndex = 0;
            if (captionDefinition.IsLinkedToHeading)
            {
                this.radDropDownListStartStyle.SelectedValue = captionDefinition.LinkedHeadingLevel;
            }

            this.radDropDownListSeparator.DisplayMember = "Item1";
            this.radDropDownListSeparator.ValueMember = "Item2";
            this.radDropDownListSeparator.DataSource = this.GetSeparators();
            this.radDropDownListSeparator.SelectedIndex = 0;
            if (captionDefinition.IsLinkedToHeading)
            {
                this.radDropDownListSeparator.SelectedValue = captionDefinition.SeparatorType.ToString();
            }

            this.radDropDownListPosition.SelectedIndex = 0;
            // Above/below only makes sense relative to a selection. With an empty selection the
            // list stays disabled at index 0 (above).
            this.radDropDownListPosition.Enabled = !this.context.Document.Selection.IsEmpty;

            this.Show();
        }

        /// <summary>
        /// Cancels the close and hides the form instead, so the instance survives for the next
        /// Show. shouldUpdate goes false first, so that clearing the data sources and unchecking
        /// the chapter box (both raise change events) leave UpdateCaptionDocument as a no-op.
        /// </summary>
        protected override void OnClosing(CancelEventArgs args)
        {
            base.OnClosing(args);

            this.shouldUpdate = false;

            // Detaches from the current preview document so its caret no longer calls back into
            // this form.
            this.radRichTextEditorLabel.Document.CaretPosition.PositionChanged -= this.CaretPosition_PositionChanged;
            this.radDropDownListLabel.DataSource = null;
            this.radDropDownListFormat.DataSource = null;
            this.context = null;
            this.Owner = null;
            // Unchecking here also raises the toggle handler, which disables the start-style and
            // separator lists again for the next show.
            this.radCheckBoxIncludeChapterNumber.IsChecked = false;

            args.Cancel = true;
            this.Hide();
        }

        /// <summary>
        /// Rebuilds the preview from scratch into a fresh document, then swaps it in. History is
        /// off because the preview is never undone.
        /// </summary>
        private void UpdateCaptionDocument()
        {
            if (!this.shouldUpdate)
            {
                return;
            }

            var editor = new RadDocumentEditor(new RadDocument());
            editor.Document.History.IsEnabled = false;

            // Insert Read only label
            string label = this.GetLabelText();
            // The label is inserted and made read-only first, so the user can only type after it.
            editor.Insert(label);

            // Set as read only
            editor.Document.Selection.SelectAll();
            editor.InsertReadOnlyRange();

            editor.Document.Selection.Clear();
            // The caret goes to the end so the caption text lands after the read-only range.
            editor.Document.CaretPosition.MoveToLastPositionInDocument();

            // Insert a sample caption text
            string captionText = this.GetCaptionText();
            if (!string.IsNullOrEmpty(captionText))
            {
                editor.Insert(captionText);
            }

            editor.Document.Selection.SelectAll();

            Paragraph paragraph = editor.Document.EnumerateChildrenOfType<Paragraph>().FirstOrDefault();
            // The caption style lives in the main document's repository. A new StyleDefinition
            // with copied properties is applied to the preview's first paragraph instead of
            // sharing the original object.
            StyleDefinition captionStyle = this.context.Document.StyleRepository.GetValueOrNull(RadDocumentDefaultStyles.CaptionStyleName, true);

            if (paragraph != null && captionStyle != null)
            {
                StyleDefinition newStyle = new StyleDefinition(RadDocumentDefaultStyles.CaptionStyleName, StyleType.Paragraph);
                newStyle.CopyPropertiesFrom(captionStyle);
                paragraph.Style = newStyle;
            }

            editor.Document.Selection.Clear();
            // Assigning the document raises DocumentChanging/DocumentChanged, which move the caret
            // handler onto this new document.
            this.radRichTextEditorLabel.Document = editor.Document;
        }

        /// <summary>
        /// Builds the read-only prefix: the label plus a space unless excluded, an optional chapter
        /// number and separator, then the formatted sequence number and a trailing space. For
        /// example, with label Figure, chapter numbering on, and two Figure fields between the
        /// previous heading and the caret, the result is "Figure ", then the heading's number and
        /// separator text, then 3, then a space.
        /// </summary>
        private string GetLabelText()
        {
            var currentCaptionDefinition = this.context.Document.CaptionDefinitions[this.radDropDownListLabel.SelectedItem.ToString()];

            string text = this.radCheckBoxExcludeLabel.IsChecked == false ? currentCaptionDefinition.Label + " " : string.Empty;
            Paragraph begginingOfParagraph = this.context.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
            Paragraph paragraph = null;

            // The chapter part needs both a start style and a separator. Without either, only the
            // sequence number is shown.
            if (this.radCheckBoxIncludeChapterNumber.IsChecked && this.radDropDownListStartStyle.SelectedValue != null && this.radDropDownListSeparator.SelectedValue != null)
            {
                paragraph = FieldsHelperMethods.GetPreviousParagraphWithStyle(
                    this.radDropDownListStartStyle.SelectedValue.ToString(),
                    this.context.Document,
                    begginingOfParagraph,
                    false);

                string number = string.Empty;
                // A heading that is not in a list, or no heading at all, counts as chapter 1.
                if (paragraph != null && paragraph.IsInList)
                {
                    number = this.context.Document.ListManager.GetListItemString(paragraph, true);
                }
                else
                {
                    number = "1";
                }

                text += number + FieldsHelperMethods.ConvertSeparatorTypeToString((CaptionSeparatorType)Enum.Parse(typeof(CaptionSeparatorType), this.radDropDownListSeparator.SelectedValue.ToString()));
            }

            // SelectedValue holds the int from the starting-style tuples. When nothing is
            // selected, the definition's stored heading level is used instead.
            int startStyle = 0;
            if (this.radDropDownListStartStyle.SelectedValue != null)
            {
                startStyle = (int)this.radDropDownListStartStyle.SelectedValue;
            }
            else
            {
                startStyle = currentCaptionDefinition.LinkedHeadingLevel;
            }

            DocumentPosition previousHeadingPosition = FieldsHelperMethods.GetStartPositionOfPreviousHeading(startStyle, this.context.Document, begginingOfParagraph, true);
            // Counting starts at 1, so with no earlier matching field the preview shows the first
            // number.
            int number2 = 1;

            DocumentPosition fieldStartPosition = null;
            var fieldStarts = this.context.Document.EnumerateChildrenOfType<FieldRangeStart>().
                Where(f => f.Field is SequentialField);
            
            // Walks SEQ fields in document order. With chapter numbering on, the count restarts at
            // 1 at the first field past the previous heading, and previousHeadingPosition is set
            // to null so that restart happens once. The walk stops at the first field beyond the
            // caret, and each earlier field whose SequenceID equals the label adds one.
            foreach (FieldRangeStart rangeStart in fieldStarts)
            {
                fieldStartPosition = new DocumentPosition(this.context.Document);
                fieldStartPosition.MoveToStartOfDocumentElement(rangeStart);
                if (this.radCheckBoxIncludeChapterNumber.IsChecked && fieldStartPosition > previousHeadingPosition)
                {
                    number2 = 1;
                    previousHeadingPosition = null;
                }

                if (fieldStartPosition > this.context.Document.CaretPosition)
                {
                    break;
                }

                var sequentialField = (SequentialField)rangeStart.Field;
                if (sequentialField.SequenceID == currentCaptionDefinition.Label)
                {
                    number2++;
                }
            }

            // If chapter numbering is on and every examined field lay before the current chapter's
            // heading, none belong to this chapter, so the count starts over at 1.
            if (this.radCheckBoxIncludeChapterNumber.IsChecked && fieldStartPosition != null && previousHeadingPosition != null && fieldStartPosition < previousHeadingPosition)
            {
                number2 = 1;
            }

            // Appending string.Empty turns a null format value into an empty string rather than a
            // null argument.
            string numberResult = FieldsHelperMethods.GetNumberResultWithFormatting(number2, this.radDropDownListFormat.SelectedValue + string.Empty);
            text += numberResult;
            text += " ";

            return text;
        }

        /// <summary>
        /// Returns only the user-typed part of the preview: from just past the read-only range end
        /// to the last position. If there is no read-only range, the whole document text is
        /// returned.
        /// </summary>
        private string GetCaptionText()
        {
            // Positions are only meaningful once the document is laid out, so measuring and
            // arranging comes before any DocumentPosition is built.
            this.radRichTextEditorLabel.Document.EnsureDocumentMeasuredAndArranged();
            DocumentPosition start = new DocumentPosition(this.radRichTextEditorLabel.Document);
            ReadOnlyRangeEnd labelEnd = this.radRichTextEditorLabel.Document.EnumerateChildrenOfType<ReadOnlyRangeEnd>().FirstOrDefault();
            if (labelEnd != null)
            {
                start.MoveToEndOfDocumentElement(labelEnd);
                // One extra step skips past the range end marker itself, so the returned text does
                // not start with the label.
                start.MoveToNext();
            }

            DocumentPosition end = new DocumentPosition(this.radRichTextEditorLabel.Document);
            end.MoveToLastPositionInDocument();

            var selection = new Telerik.WinForms.Documents.Selection.DocumentSelection(this.radRichTextEditorLabel.Document);
            selection.AddSelectionStart(start);
            selection.AddSelectionEnd(end);
            string text = selection.GetSelectedText();

            return text;
        }

        /// <summary>
        /// Item2 must be an exact NumberingFormat member name, because buttonOK_Click parses it
        /// back with Enum.Parse.
        /// </summary>
        private List<Tuple<string, string>> GetFormats()
        {
            var items = new List<Tuple<string, string>>();
            items.Add(new Tuple<string, string>("1, 2, 3, ...", NumberingFormat.Arabic.ToString()));
            items.Add(new Tuple<string, string>("a, b, c, ...", NumberingFormat.AlphabeticLower.ToString()));
            items.Add(new Tuple<string, string>("A, B, C, ...", NumberingFormat.AlphabeticUpper.ToString()));
            items.Add(new Tuple<string, string>("i, ii, iii, ...", NumberingFormat.RomanLower.ToString()));
            items.Add(new Tuple<string, string>("I, II, III, ...", NumberingFormat.RomanUpper.ToString()));

            return items;
        }

        /// <summary>
        /// Values 1 to 9 are heading levels. They are compared against LinkedHeadingLevel and cast
        /// back to int in GetLabelText and buttonOK_Click.
        /// </summary>
        private List<Tuple<string, int>> GetStartingStyles()
        {
            var items = new List<Tuple<string, int>>();
            items.Add(new Tuple<string, int>("Heading 1", 1));
            items.Add(new Tuple<string, int>("Heading 2", 2));
            items.Add(new Tuple<string, int>("Heading 3", 3));
            items.Add(new Tuple<string, int>("Heading 4", 4));
            items.Add(new Tuple<string, int>("Heading 5", 5));
            items.Add(new Tuple<string, int>("Heading 6", 6));
            items.Add(new Tuple<string, int>("Heading 7", 7));
            items.Add(new Tuple<string, int>("Heading 8", 8));
            items.Add(new Tuple<string, int>("Heading 9", 9));

            return items;
        }

        /// <summary>
        /// Item2 must be an exact CaptionSeparatorType member name, because it is parsed back with
        /// Enum.Parse.
        /// </summary>
        private List<Tuple<string, string>> GetSeparators()
        {
            var items = new List<Tuple<string, string>>();
            items.Add(new Tuple<string, string>("- (hyphen)", CaptionSeparatorType.Hyphen.ToString()));
            items.Add(new Tuple<string, string>(". (period)", CaptionSeparatorType.Period.ToString()));
            items.Add(new Tuple<string, string>(": (colon)", CaptionSeparatorType.Colon.ToString()));

            return items;
        }

        /// <summary>
        /// Syncs the controls with the chosen definition. Delete is disabled for default
        /// definitions, and the start style is only changed when the definition is linked to a
        /// heading.
        /// </summary>
        private void UpdateUI(CaptionDefinition currentCaptionDefinition)
        {
            this.radDropDownListFormat.SelectedValue = currentCaptionDefinition.NumberingFormat.ToString();

            this.radButtonDeleteLabel.Enabled = !currentCaptionDefinition.IsDefault;

            this.radCheckBoxIncludeChapterNumber.IsChecked = currentCaptionDefinition.IsLinkedToHeading;
            if (currentCaptionDefinition.IsLinkedToHeading)
            {
                this.radDropDownListStartStyle.SelectedValue = currentCaptionDefinition.LinkedHeadingLevel;
            }
        }

        /// <summary>
        /// Setting the source to null first forces a rebind, so added or removed keys show up. When
        /// no index is passed, the caller chooses the selection itself.
        /// </summary>
        private void ResetLabelComboBoxSource(int? selectedIndex = null)
        {
            this.radDropDownListLabel.DataSource = null;
            this.radDropDownListLabel.DataSource = this.context.Document.CaptionDefinitions.Keys;

            if (selectedIndex.HasValue)
            {
                this.radDropDownListLabel.SelectedIndex = selectedIndex.Value;
            }
        }

        private void comboLabel_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            // The selected item can be null while the data source is being cleared or rebound.
            if (this.radDropDownListLabel.SelectedItem != null)
            {
                var currentCaptionDefinition = this.context.Document.CaptionDefinitions[this.radDropDownListLabel.SelectedItem.ToString()];

                this.UpdateUI(currentCaptionDefinition);
                this.UpdateCaptionDocument();
            }
        }

        private void checkExcludeLabel_Click(object sender, StateChangedEventArgs e)
        {
            this.UpdateCaptionDocument();
        }

        /// <summary>
        /// Unhooks from the outgoing document's caret before the preview document is replaced.
        /// </summary>
        private void rtbLabel_DocumentChanging(object sender, EventArgs e)
        {
            this.radRichTextEditorLabel.Document.CaretPosition.PositionChanged -= this.CaretPosition_PositionChanged;
        }

        /// <summary>
        /// Hooks the incoming document's caret so the handler is only ever attached to the current
        /// preview.
        /// </summary>
        private void rtbLabel_DocumentChanged(object sender, EventArgs e)
        {
            this.radRichTextEditorLabel.Document.CaretPosition.PositionChanged += this.CaretPosition_PositionChanged;
        }

        /// <summary>
        /// A freshly created position is the document start. If the caret lands there, which is
        /// before the read-only label, it is pushed one step forward.
        /// </summary>
        private void CaretPosition_PositionChanged(object sender, EventArgs e)
        {
            DocumentPosition docPosition1 = new DocumentPosition(this.radRichTextEditorLabel.Document);

            if (docPosition1 == this.radRichTextEditorLabel.Document.CaretPosition)
            {
                this.radRichTextEditorLabel.Document.CaretPosition.MoveToNext();
            }
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // The NumberingFormat passed here is a placeholder. CopyFrom then takes the stored
            // definition's settings, and only the options edited in the dialog are overwritten.
            var newCaptionDefinition = new CaptionDefinition(this.radDropDownListLabel.SelectedItem.ToString(), NumberingFormat.Arabic);

            newCaptionDefinition.CopyFrom(this.context.Document.CaptionDefinitions[this.radDropDownListLabel.SelectedItem.ToString()]);
            newCaptionDefinition.NumberingFormat = (NumberingFormat)Enum.Parse(typeof(NumberingFormat), this.radDropDownListFormat.SelectedValue.ToString());

            if (this.radCheckBoxIncludeChapterNumber.IsChecked)
            {
                newCaptionDefinition.IsLinkedToHeading = true;
                newCaptionDefinition.LinkedHeadingLevel = (int)this.radDropDownListStartStyle.SelectedValue;
                newCaptionDefinition.SeparatorType = (CaptionSeparatorType)Enum.Parse(typeof(CaptionSeparatorType), this.radDropDownListSeparator.SelectedValue.ToString());
            }
            else
            {
                // When unlinked, the heading level and separator keep whatever values were copied
                // from the stored definition.
                newCaptionDefinition.IsLinkedToHeading = false;
            }

            // Only the typed text is passed, not the label prefix. The label is sent as a flag,
            // and numbering is described by the definition.
            string captionText = this.GetCaptionText();
            bool includeLabelInCaption = this.radCheckBoxExcludeLabel.IsChecked == false;
            bool insertCaptionBelow = this.radDropDownListPosition.SelectedIndex != 0;
            this.context.InsertCaption(newCaptionDefinition, captionText, includeLabelInCaption, insertCaptionBelow);
            // Close goes through OnClosing, which hides the form and clears the context after
            // InsertCaption has used it.
            this.Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            // Lets the context react to the cancellation before OnClosing clears it.
            this.context.CancelCallback();
            this.Close();
        }

        private void formatComboBox_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            this.UpdateCaptionDocument();
        }

        private void includeChapterNumberCheckBox_Click(object sender, StateChangedEventArgs e)
        {
            // The designer starts both lists disabled, so they only become usable through this
            // toggle. That includes ShowInternal checking the box for a linked definition.
            this.radDropDownListStartStyle.Enabled = this.radCheckBoxIncludeChapterNumber.IsChecked;
            this.radDropDownListSeparator.Enabled = this.radCheckBoxIncludeChapterNumber.IsChecked;
            this.UpdateCaptionDocument();
        }

        private void startStyleComboBox_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            this.UpdateCaptionDocument();
        }

        private void separatorComboBox_SelectionChanged(object sender, PositionChangedEventArgs e)
        {
            this.UpdateCaptionDocument();
        }

        private void newLabelButton_Click(object sender, EventArgs e)
        {
            // Shown modally. The result is handled in the Closed event rather than from the
            // ShowDialog return value.
            var newCaptionLabel = new NewCaptionLabelDialog();
            newCaptionLabel.Closed += new EventHandler(newLabelDialog_Closed);
            newCaptionLabel.ShowDialog();
        }

        private void newLabelDialog_Closed(object sender, EventArgs e)
        {
            var newLabelDialog = sender as NewCaptionLabelDialog;
            if (newLabelDialog != null && newLabelDialog.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                string newCaptionLabelName = ((NewCaptionLabelDialog)sender).NewLabelName;

                // A name that already exists is not added again, but it is still selected below.
                if (!this.context.Document.CaptionDefinitions.ContainsKey(newCaptionLabelName))
                {
                    // New labels start with Arabic numbering and the other settings
                    // CaptionDefinition gives them by default.
                    var captionDefinition = new CaptionDefinition(newCaptionLabelName, NumberingFormat.Arabic);
                    this.context.Document.CaptionDefinitions.Add(newCaptionLabelName, captionDefinition);
                    this.ResetLabelComboBoxSource();
                }

                // Selecting the label raises comboLabel_SelectionChanged, which refreshes the
                // options and the preview.
                this.radDropDownListLabel.SelectedValue = newCaptionLabelName;
            }
        }

        /// <summary>
        /// Removes the label from the main document's definitions and rebinds to the first entry.
        /// Default labels cannot reach here because UpdateUI disables the button for them.
        /// </summary>
        private void deleteLabelButton_Click(object sender, EventArgs e)
        {
            string currentCaptionLabel = this.radDropDownListLabel.SelectedItem.ToString();
            this.context.Document.CaptionDefinitions.Remove(currentCaptionLabel);

            this.ResetLabelComboBoxSource(0);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Builds and positions the controls and wires their change events to the handlers above.
        /// OK and Cancel are registered as the form's accept and cancel buttons.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel4 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel5 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel6 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel7 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel8 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel9 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel10 = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListLabel = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListPosition = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListFormat = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListStartStyle = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListSeparator = new Telerik.WinControls.UI.RadDropDownList();
            this.radCheckBoxExcludeLabel = new Telerik.WinControls.UI.RadCheckBox();
            this.radCheckBoxIncludeChapterNumber = new Telerik.WinControls.UI.RadCheckBox();
            this.radButtonDeleteLabel = new Telerik.WinControls.UI.RadButton();
            this.radButtonNewLabel = new Telerik.WinControls.UI.RadButton();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            this.radRichTextEditorLabel = new Telerik.WinControls.UI.RadRichTextEditor();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel8)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel9)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListPosition)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFormat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListStartStyle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListSeparator)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxExcludeLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxIncludeChapterNumber)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDeleteLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNewLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(1, 12);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(51, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Caption:";
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(1, 144);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(48, 18);
            this.radLabel2.TabIndex = 1;
            this.radLabel2.Text = "Options";
            // 
            // radLabel3
            // 
            this.radLabel3.Location = new System.Drawing.Point(1, 168);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(35, 18);
            this.radLabel3.TabIndex = 2;
            this.radLabel3.Text = "Label:";
            // 
            // radLabel4
            // 
            this.radLabel4.Location = new System.Drawing.Point(1, 192);
            this.radLabel4.Name = "radLabel4";
            this.radLabel4.Size = new System.Drawing.Size(49, 18);
            this.radLabel4.TabIndex = 3;
            this.radLabel4.Text = "Position:";
            // 
            // radLabel5
            // 
            this.radLabel5.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel5.Location = new System.Drawing.Point(1, 253);
            this.radLabel5.Name = "radLabel5";
            this.radLabel5.Size = new System.Drawing.Size(67, 18);
            this.radLabel5.TabIndex = 4;
            this.radLabel5.Text = "Numbering";
            // 
            // radLabel6
            // 
            this.radLabel6.Location = new System.Drawing.Point(1, 277);
            this.radLabel6.Name = "radLabel6";
            this.radLabel6.Size = new System.Drawing.Size(44, 18);
            this.radLabel6.TabIndex = 5;
            this.radLabel6.Text = "Format:";
            // 
            // radLabel7
            // 
            this.radLabel7.Location = new System.Drawing.Point(1, 327);
            this.radLabel7.Name = "radLabel7";
            this.radLabel7.Size = new System.Drawing.Size(126, 18);
            this.radLabel7.TabIndex = 6;
            this.radLabel7.Text = "Chapter starts with style";
            // 
            // radLabel8
            // 
            this.radLabel8.Location = new System.Drawing.Point(1, 353);
            this.radLabel8.Name = "radLabel8";
            this.radLabel8.Size = new System.Drawing.Size(75, 18);
            this.radLabel8.TabIndex = 7;
            this.radLabel8.Text = "Use separator";
            // 
            // radLabel9
            // 
            this.radLabel9.Location = new System.Drawing.Point(1, 393);
            this.radLabel9.Name = "radLabel9";
            this.radLabel9.Size = new System.Drawing.Size(55, 18);
            this.radLabel9.TabIndex = 8;
            this.radLabel9.Text = "Examples:";
            // 
            // radLabel10
            // 
            this.radLabel10.Location = new System.Drawing.Point(78, 393);
            this.radLabel10.Name = "radLabel10";
            this.radLabel10.Size = new System.Drawing.Size(114, 18);
            this.radLabel10.TabIndex = 9;
            this.radLabel10.Text = "Figure 1-III, Table 1-A";
            // 
            // radDropDownListLabel
            // 
            this.radDropDownListLabel.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListLabel.Location = new System.Drawing.Point(108, 166);
            this.radDropDownListLabel.Name = "radDropDownListLabel";
            this.radDropDownListLabel.Size = new System.Drawing.Size(303, 20);
            this.radDropDownListLabel.TabIndex = 11;
            this.radDropDownListLabel.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.comboLabel_SelectionChanged);
            // 
            // radDropDownListPosition
            // 
            this.radDropDownListPosition.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListPosition.Location = new System.Drawing.Point(108, 190);
            this.radDropDownListPosition.Name = "radDropDownListPosition";
            this.radDropDownListPosition.Size = new System.Drawing.Size(303, 20);
            this.radDropDownListPosition.TabIndex = 12;
            // 
            // radDropDownListFormat
            // 
            this.radDropDownListFormat.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListFormat.Location = new System.Drawing.Point(108, 277);
            this.radDropDownListFormat.Name = "radDropDownListFormat";
            this.radDropDownListFormat.Size = new System.Drawing.Size(303, 20);
            this.radDropDownListFormat.TabIndex = 13;
            this.radDropDownListFormat.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.formatComboBox_SelectionChanged);
            // 
            // radDropDownListStartStyle
            // 
            this.radDropDownListStartStyle.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListStartStyle.Enabled = false;
            this.radDropDownListStartStyle.Location = new System.Drawing.Point(133, 327);
            this.radDropDownListStartStyle.Name = "radDropDownListStartStyle";
            this.radDropDownListStartStyle.Size = new System.Drawing.Size(278, 20);
            this.radDropDownListStartStyle.TabIndex = 14;
            this.radDropDownListStartStyle.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.startStyleComboBox_SelectionChanged);
            // 
            // radDropDownListSeparator
            // 
            this.radDropDownListSeparator.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListSeparator.Enabled = false;
            this.radDropDownListSeparator.Location = new System.Drawing.Point(133, 353);
            this.radDropDownListSeparator.Name = "radDropDownListSeparator";
            this.radDropDownListSeparator.Size = new System.Drawing.Size(278, 20);
            this.radDropDownListSeparator.TabIndex = 15;
            this.radDropDownListSeparator.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(this.separatorComboBox_SelectionChanged);
            // 
            // radCheckBoxExcludeLabel
            // 
            this.radCheckBoxExcludeLabel.Location = new System.Drawing.Point(1, 219);
            this.radCheckBoxExcludeLabel.Name = "radCheckBoxExcludeLabel";
            this.radCheckBoxExcludeLabel.Size = new System.Drawing.Size(152, 18);
            this.radCheckBoxExcludeLabel.TabIndex = 16;
            this.radCheckBoxExcludeLabel.Text = "Exclude label from caption";
            this.radCheckBoxExcludeLabel.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.checkExcludeLabel_Click);
            // 
            // radCheckBoxIncludeChapterNumber
            // 
            this.radCheckBoxIncludeChapterNumber.Location = new System.Drawing.Point(1, 303);
            this.radCheckBoxIncludeChapterNumber.Name = "radCheckBoxIncludeChapterNumber";
            this.radCheckBoxIncludeChapterNumber.Size = new System.Drawing.Size(140, 18);
            this.radCheckBoxIncludeChapterNumber.TabIndex = 17;
            this.radCheckBoxIncludeChapterNumber.Text = "Include chapter number";
            this.radCheckBoxIncludeChapterNumber.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.includeChapterNumberCheckBox_Click);
            // 
            // radButtonDeleteLabel
            // 
            this.radButtonDeleteLabel.Location = new System.Drawing.Point(245, 216);
            this.radButtonDeleteLabel.Name = "radButtonDeleteLabel";
            this.radButtonDeleteLabel.Size = new System.Drawing.Size(80, 24);
            this.radButtonDeleteLabel.TabIndex = 18;
            this.radButtonDeleteLabel.Text = "&Delete Label";
            this.radButtonDeleteLabel.Click += new System.EventHandler(this.deleteLabelButton_Click);
            // 
            // radButtonNewLabel
            // 
            this.radButtonNewLabel.Location = new System.Drawing.Point(331, 216);
            this.radButtonNewLabel.Name = "radButtonNewLabel";
            this.radButtonNewLabel.Size = new System.Drawing.Size(80, 24);
            this.radButtonNewLabel.TabIndex = 19;
            this.radButtonNewLabel.Text = "&New label...";
            this.radButtonNewLabel.Click += new System.EventHandler(this.newLabelButton_Click);
            // 
            // radButtonOK
            // 
            this.radButtonOK.Location = new System.Drawing.Point(247, 420);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 24);
            this.radButtonOK.TabIndex = 20;
            this.radButtonOK.Text = "&OK";
            this.radButtonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonCancel.Location = new System.Drawing.Point(331, 420);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
            this.radButtonCancel.TabIndex = 21;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // radRichTextEditorLabel
            // 
            this.radRichTextEditorLabel.Location = new System.Drawing.Point(1, 36);
            this.radRichTextEditorLabel.Name = "radRichTextEditorLabel";
            this.radRichTextEditorLabel.Size = new System.Drawing.Size(410, 90);
            this.radRichTextEditorLabel.TabIndex = 10;
            this.radRichTextEditorLabel.Text = "radRichTextEditor1";
            // 
            // InsertCaptionDialog
            // 
            this.AcceptButton = this.radButtonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ClientSize = new System.Drawing.Size(413, 446);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonNewLabel);
            this.Controls.Add(this.radButtonDeleteLabel);
            this.Controls.Add(this.radCheckBoxIncludeChapterNumber);
            this.Controls.Add(this.radCheckBoxExcludeLabel);
            this.Controls.Add(this.radDropDownListSeparator);
            this.Controls.Add(this.radDropDownListStartStyle);
            this.Controls.Add(this.radDropDownListFormat);
            this.Controls.Add(this.radDropDownListPosition);
            this.Controls.Add(this.radDropDownListLabel);
            this.Controls.Add(this.radRichTextEditorLabel);
            this.Controls.Add(this.radLabel10);
            this.Controls.Add(this.radLabel9);
            this.Controls.Add(this.radLabel8);
            this.Controls.Add(this.radLabel7);
            this.Controls.Add(this.radLabel6);
            this.Controls.Add(this.radLabel5);
            this.Controls.Add(this.radLabel4);
            this.Controls.Add(this.radLabel3);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radLabel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "InsertCaptionDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Caption";
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel8)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel9)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListPosition)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFormat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListStartStyle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListSeparator)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxExcludeLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxIncludeChapterNumber)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDeleteLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNewLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
