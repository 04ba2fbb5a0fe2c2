/*
 * Runs the footnote and endnote dialog for a rich text editor: it inserts a new note and changes
 * note numbering and placement settings. When shown, it reads the document's note positions and
 * the caret section's numbering into a baseline, and edits a copy of that baseline. The two radio
 * buttons decide whether the shared format, start-at and restart controls show footnote or endnote
 * values. Values are written back to the copy before each switch. Insert and Apply send only the
 * selected note type's settings to the editor, inside one undo group, and Insert then adds the
 * note.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Styles.Sections;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// Modal form behind INotesDialog. It must be shown through ShowDialog(context, owner), because
    /// the option logic and every button handler read the context field that only that call sets.
    /// </summary>
    public class NotesDialog : Telerik.WinControls.UI.RadForm, INotesDialog
    {
        /// <summary>
        /// Snapshot of the settings at show time. Apply and Insert compare against it, so a setting
        /// the user did not change produces no section-level editor call.
        /// </summary>
        private NoteOptions initialOptions;
        /// <summary>
        /// Working copy edited by the UI. It holds both footnote and endnote values, although the
        /// shared controls display only one note type at a time.
        /// </summary>
        private NoteOptions currentOptions;
        /// <summary>
        /// Editor, document and rich text box for the current showing. It is set in
        /// ShowDialogInternal and cleared in OnClosed.
        /// </summary>
        private NotesDialogContext context;
        /// <summary>
        /// Font for a custom mark. It starts as the caret's span font, is replaced by whatever font
        /// the symbol picker returns, and is passed to the custom mark note factory on insert.
        /// </summary>
        private Telerik.WinControls.RichTextEditor.UI.FontFamily customSymbolFontFamily;

        /// <summary>
        /// Combo boxes are filled here, before any context exists, so UpdateUI can later select
        /// enum values in them without rebuilding the lists.
        /// </summary>
        public NotesDialog()
        {
            this.InitializeComponent();

            this.FillComboBoxesWithItems();
            this.LocalizeStrings();
        }

        /// <summary>
        /// Replaces the designer's English captions with localized strings. It is virtual so a
        /// subclass can supply other text.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_NotesDialog_Header");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_NotesDialog_Location");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_NotesDialog_Format");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_NotesDialog_NumberFormat");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_NotesDialog_CustomMark");
            this.radLabel5.Text = LocalizationManager.GetString("Documents_NotesDialog_StartAt");
            this.radLabel6.Text = LocalizationManager.GetString("Documents_NotesDialog_Numbering");
            this.radLabel7.Text = LocalizationManager.GetString("Documents_NotesDialog_ApplyChanges");
            this.radLabel8.Text = LocalizationManager.GetString("Documents_NotesDialog_ApplyChangesTo");

            this.radRadioButtonFootnotes.Text = LocalizationManager.GetString("Documents_NotesDialog_Footnotes");
            this.radRadioButtonEndnotes.Text = LocalizationManager.GetString("Documents_NotesDialog_Endnotes");

            this.radButtonSymbol.Text = LocalizationManager.GetString("Documents_NotesDialog_Symbol");
            this.radButtonInsert.Text = LocalizationManager.GetString("Insert");
            this.radButtonApply.Text = LocalizationManager.GetString("Apply");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }

        /// <summary>
        /// Public entry point. It takes the note context and the editor control; the parameterless
        /// Form.ShowDialog is a different method.
        /// </summary>
        public void ShowDialog(NotesDialogContext context, RadRichTextBox owner)
        {
            this.ShowDialogInternal(context, owner);
        }

        /// <summary>
        /// The context must be stored first, because GetInitialOptions and UpdateUI read
        /// this.context. The closing Form.ShowDialog call blocks until the dialog closes.
        /// </summary>
        private void ShowDialogInternal(NotesDialogContext context, RadRichTextBox owner)
        {
            this.context = context;
            // The dialog is owned by the form that hosts the editor control, so StartPosition
            // CenterParent centers it over that form.
            this.Owner = owner.ElementTree.Control.FindForm();
            this.ThemeName = owner.ElementTree.ThemeName;
            // The symbol picker opens on the font at the caret, and an inserted custom mark
            // defaults to it if no symbol is picked.
            this.customSymbolFontFamily = this.context.RichTextBox.Document.GetCurrentSpanStyle().FontFamily;

            this.GetInitialOptions();
            this.UpdateUI();
            // The custom mark is cleared on every showing. This raises TextChanged when the text
            // was non-empty, which enables the format controls again.
            this.radTextBoxCustomMark.Text = string.Empty;

            this.ShowDialog();
        }

        /// <summary>
        /// Binds each combo to a list of (value, label) tuples. SelectedValue then yields the enum
        /// itself, which UpdateCurrentOptionsFromUI casts directly. Every combo starts at index 0.
        /// </summary>
        private void FillComboBoxesWithItems()
        {
            List<Tuple<NumberingRestartType, string>> noteNumberingRestartCollection = new List<Tuple<NumberingRestartType, string>>();
            noteNumberingRestartCollection.Add(new Tuple<NumberingRestartType, string>(NumberingRestartType.Continuous, LocalizationManager.GetString("Documents_NotesDialog_NumberingRestart_Continuous")));
            noteNumberingRestartCollection.Add(new Tuple<NumberingRestartType, string>(NumberingRestartType.EachPage, LocalizationManager.GetString("Documents_NotesDialog_NumberingRestart_EachPage")));
            noteNumberingRestartCollection.Add(new Tuple<NumberingRestartType, string>(NumberingRestartType.EachSection, LocalizationManager.GetString("Documents_NotesDialog_NumberingRestart_EachSection")));
            // Item2 is the text shown and Item1 is the enum returned by SelectedValue. The other
            // combos below use the same mapping.
            this.radDropDownListNumberingRestart.DisplayMember = "Item2";
            this.radDropDownListNumberingRestart.ValueMember = "Item1";
            this.radDropDownListNumberingRestart.DataSource = noteNumberingRestartCollection;
            this.radDropDownListNumberingRestart.SelectedIndex = 0;

            List<Tuple<ListNumberingFormat, string>> noteNumberingFormatCollection = new List<Tuple<ListNumberingFormat, string>>();
            noteNumberingFormatCollection.Add(new Tuple<ListNumberingFormat, string>(ListNumberingFormat.Decimal, "1, 2, 3, ..."));
            noteNumberingFormatCollection.Add(new Tuple<ListNumberingFormat, string>(ListNumberingFormat.LowerLetter, "a, b, c, ..."));
            noteNumberingFormatCollection.Add(new Tuple<ListNumberingFormat, string>(ListNumberingFormat.UpperLetter, "A, B, C, ..."));
            noteNumberingFormatCollection.Add(new Tuple<ListNumberingFormat, string>(ListNumberingFormat.LowerRoman, "i, ii, iii, ..."));
            noteNumberingFormatCollection.Add(new Tuple<ListNumberingFormat, string>(ListNumberingFormat.UpperRoman, "I, II, III, ..."));
            this.radDropDownListNumberFormat.DisplayMember = "Item2";
            this.radDropDownListNumberFormat.ValueMember = "Item1";
            this.radDropDownListNumberFormat.DataSource = noteNumberingFormatCollection;
            this.radDropDownListNumberFormat.SelectedIndex = 0;

            List<Tuple<NotesDialogContext.ApplyType, string>> notesApplyTypeCollection = new List<Tuple<NotesDialogContext.ApplyType, string>>();
            notesApplyTypeCollection.Add(new Tuple<NotesDialogContext.ApplyType, string>(NotesDialogContext.ApplyType.CurrentSections, LocalizationManager.GetString("Documents_NotesDialog_ApplyToSection")));
            notesApplyTypeCollection.Add(new Tuple<NotesDialogContext.ApplyType, string>(NotesDialogContext.ApplyType.WholeDocument, LocalizationManager.GetString("Documents_NotesDialog_ApplyToDecument")));
            this.radDropDownListApplyChangesTo.DisplayMember = "Item2";
            this.radDropDownListApplyChangesTo.ValueMember = "Item1";
            this.radDropDownListApplyChangesTo.DataSource = notesApplyTypeCollection;
            this.radDropDownListApplyChangesTo.SelectedIndex = 0;

            // The footnote location list offers a single choice, page bottom.
            List<Tuple<FootnotesPosition, string>> footnotesFormatCollection = new List<Tuple<FootnotesPosition, string>>();
            footnotesFormatCollection.Add(new Tuple<FootnotesPosition, string>(FootnotesPosition.PageBottom, LocalizationManager.GetString("Documents_NotesDialog_BottomOfPage")));
            this.radDropDownListFootnoteLocation.DisplayMember = "Item2";
            this.radDropDownListFootnoteLocation.ValueMember = "Item1";
            this.radDropDownListFootnoteLocation.DataSource = footnotesFormatCollection;
            this.radDropDownListFootnoteLocation.SelectedIndex = 0;

            List<Tuple<EndnotesPosition, string>> endnotesFormatCollection = new List<Tuple<EndnotesPosition, string>>();
            endnotesFormatCollection.Add(new Tuple<EndnotesPosition, string>(EndnotesPosition.DocumentEnd, LocalizationManager.GetString("Documents_NotesDialog_DocumentEnd")));
            endnotesFormatCollection.Add(new Tuple<EndnotesPosition, string>(EndnotesPosition.SectionEnd, LocalizationManager.GetString("Documents_NotesDialog_SectionEnd")));
            this.radDropDownListEndnoteLocation.DisplayMember = "Item2";
            this.radDropDownListEndnoteLocation.ValueMember = "Item1";
            this.radDropDownListEndnoteLocation.DataSource = endnotesFormatCollection;
            this.radDropDownListEndnoteLocation.SelectedIndex = 0;
        }

        /// <summary>
        /// Builds the baseline. The two positions come from document-level properties, and the
        /// first number, format and restart type come from the section that holds the caret.
        /// currentOptions then starts equal to it.
        /// </summary>
        private void GetInitialOptions()
        {
            // The section is found through the caret's section box, so the settings shown depend
            // on where the caret sits when the dialog opens.
            Section currentSection = this.context.Document.CaretPosition.GetCurrentSectionBox().AssociatedSection;

            this.initialOptions = new NoteOptions();
            this.initialOptions.EndnotesPosition = this.context.Document.EndnotesPosition;
            this.initialOptions.EndnotesFirstNumber = currentSection.EndnotesFirstNumber;
            this.initialOptions.EndnotesNumberingFormat = currentSection.EndnotesNumberingFormat;
            this.initialOptions.EndnotesNumberingRestartType = currentSection.EndnotesNumberingRestartType;
            this.initialOptions.FootnotesPosition = this.context.Document.FootnotesPosition;
            this.initialOptions.FootnotesFirstNumber = currentSection.FootnotesFirstNumber;
            this.initialOptions.FootnotesNumberingFormat = currentSection.FootnotesNumberingFormat;
            this.initialOptions.FootnotesNumberingRestartType = currentSection.FootnotesNumberingRestartType;
            // NoteOptions holds only ints and enums, so the copy is independent. Edits to
            // currentOptions never alter initialOptions.
            this.currentOptions = this.initialOptions.CreateCopy();
        }

        /// <summary>
        /// Pushes currentOptions into the controls. Both location combos are always set; the shared
        /// numbering controls take footnote or endnote values depending on the checked radio.
        /// </summary>
        private void UpdateUI()
        {
            this.radDropDownListFootnoteLocation.SelectedValue = this.currentOptions.FootnotesPosition;
            this.radDropDownListEndnoteLocation.SelectedValue = this.currentOptions.EndnotesPosition;

            // A footnotes radio that is not checked means endnotes. No third state is handled.
            if (this.radRadioButtonFootnotes.IsChecked)
            {
                this.radDropDownListNumberFormat.SelectedValue = this.currentOptions.FootnotesNumberingFormat;
                this.radSpinEditorStartAt.Value = this.currentOptions.FootnotesFirstNumber;
                this.radDropDownListNumberingRestart.SelectedValue = this.currentOptions.FootnotesNumberingRestartType;
            }
            else 
            {
                this.radDropDownListNumberFormat.SelectedValue = this.currentOptions.EndnotesNumberingFormat;
                this.radSpinEditorStartAt.Value = this.currentOptions.EndnotesFirstNumber;
                this.radDropDownListNumberingRestart.SelectedValue = this.currentOptions.EndnotesNumberingRestartType;
            }

            this.EnableDisableCombos();
            // Always enables the format and start-at controls, whatever the custom mark box holds.
            this.UpdateNumberingFormatUI(true);
        }

        /// <summary>
        /// Enables or disables the number format combo and the start-at spinner together.
        /// </summary>
        private void UpdateNumberingFormatUI(bool enableForamttingOptions)
        {
            this.radDropDownListNumberFormat.Enabled = enableForamttingOptions;
            this.radSpinEditorStartAt.Enabled = enableForamttingOptions;
        }

        /// <summary>
        /// Reads the controls into currentOptions. With savePreviousNoteTypeValues true, the values
        /// go to the note type that is no longer checked. For example, with footnotes checked and
        /// start-at set to 5, clicking Endnotes flips the radio first. The handler then calls this
        /// with true, so the 5 goes to FootnotesFirstNumber before UpdateUI loads the endnote
        /// values into the controls.
        /// </summary>
        private void UpdateCurrentOptionsFromUI(bool savePreviousNoteTypeValues = false)
        {
            this.currentOptions.FootnotesPosition = (FootnotesPosition)this.radDropDownListFootnoteLocation.SelectedValue;
            this.currentOptions.EndnotesPosition = (EndnotesPosition)this.radDropDownListEndnoteLocation.SelectedValue;

            bool updateFootnoteProperties = this.radRadioButtonFootnotes.IsChecked;
            // Without this inversion, the previous type's edits would be written into the newly
            // selected type and lost from the previous one.
            if (savePreviousNoteTypeValues)
            {
                updateFootnoteProperties = !updateFootnoteProperties;
            }

            if (updateFootnoteProperties)
            {
                this.currentOptions.FootnotesFirstNumber = (int)this.radSpinEditorStartAt.Value;
                this.currentOptions.FootnotesNumberingFormat = (ListNumberingFormat)this.radDropDownListNumberFormat.SelectedValue;
                this.currentOptions.FootnotesNumberingRestartType = (NumberingRestartType)this.radDropDownListNumberingRestart.SelectedValue;
            }
            else
            {
                this.currentOptions.EndnotesFirstNumber = (int)this.radSpinEditorStartAt.Value;
                this.currentOptions.EndnotesNumberingFormat = (ListNumberingFormat)this.radDropDownListNumberFormat.SelectedValue;
                this.currentOptions.EndnotesNumberingRestartType = (NumberingRestartType)this.radDropDownListNumberingRestart.SelectedValue;
            }
        }

        /// <summary>
        /// Only the location combo of the checked note type can be edited. The other stays visible
        /// but disabled.
        /// </summary>
        private void EnableDisableCombos() 
        {
            if (this.radRadioButtonFootnotes.IsChecked)
            {
                this.radDropDownListFootnoteLocation.Enabled = true;
                this.radDropDownListEndnoteLocation.Enabled = false;
            }
            else 
            {
                this.radDropDownListFootnoteLocation.Enabled = false;
                this.radDropDownListEndnoteLocation.Enabled = true;
            }
        }

        #region Event Handlers

        /// <summary>
        /// Shared ToggleStateChanged handler for both radios. The order matters: the controls still
        /// hold the old type's values, so they are saved before UpdateUI overwrites them.
        /// </summary>
        private void radioNoteType_Click(object sender, Telerik.WinControls.UI.StateChangedEventArgs e)
        {
            // Only the button being turned on handles the switch, so it runs once per change.
            if (e.ToggleState != Telerik.WinControls.Enumerations.ToggleState.On)
            {
                return;
            }

            this.EnableDisableCombos();
            // The true argument tells UpdateCurrentOptionsFromUI to store into the type just
            // turned off.
            this.UpdateCurrentOptionsFromUI(true);
            this.UpdateUI();
        }

        /// <summary>
        /// Numbering controls are enabled only while the custom mark is empty. Typing "*" disables
        /// format and start-at, and deleting it enables them again.
        /// </summary>
        private void txtCustomMark_TextChanged(object sender, EventArgs e)
        {
            bool updateNumberingFormatUI = string.IsNullOrEmpty(this.radTextBoxCustomMark.Text);
            this.UpdateNumberingFormatUI(updateNumberingFormatUI);
        }

        /// <summary>
        /// Applying the options and inserting the note share one undo group, so a single undo
        /// reverts both. The group name is the localized footnote command name even for endnotes.
        /// </summary>
        private void buttonInsert_Click(object sender, EventArgs e)
        {
            this.context.DocumentEditor.BeginUndoGroup();
            this.ExecuteApplyOptions();
            this.ExecuteInsertNote();
            this.context.DocumentEditor.EndUndoGroup(LocalizationManager.GetString("Documents_Commands_FootnoteCommand_Name"));

            // Selection happens after the undo group closes, so it is not part of the undoable
            // step.
            this.context.SelectInsertedNote();
            this.Close();
        }

        /// <summary>
        /// Applies settings without inserting a note, as its own undo group. Enter triggers it,
        /// because this button is the AcceptButton.
        /// </summary>
        private void buttonApply_Click(object sender, EventArgs e)
        {
            this.context.DocumentEditor.BeginUndoGroup();
            this.ExecuteApplyOptions();
            this.context.DocumentEditor.EndUndoGroup(LocalizationManager.GetString("Documents_Commands_FootnoteCommand_Name"));

            this.Close();
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Does nothing if the rich text box has no insert-symbol window. Otherwise it opens the
        /// window with the current mark font and this dialog's callback.
        /// </summary>
        private void buttonSymbol_Click(object sender, EventArgs e)
        {
            if (this.context.RichTextBox.InsertSymbolWindow != null)
            {
                this.context.RichTextBox.InsertSymbolWindow.Show(this.InsertSymbolCallback, this.customSymbolFontFamily, this.context.RichTextBox);
            }
        }

        /// <summary>
        /// Called by the symbol window with the picked character and its font. Each call appends,
        /// so several picks build a multi-character mark.
        /// </summary>
        private void InsertSymbolCallback(char c, Telerik.WinControls.RichTextEditor.UI.FontFamily fontFamily)
        {
            this.radTextBoxCustomMark.Text += c;
            // The text box is switched to the picked family, so the mark looks the way it will be
            // inserted. The font is rebuilt only when the family name differs.
            if (this.radTextBoxCustomMark.Font.FontFamily.Name != fontFamily.Source)
            {
                this.radTextBoxCustomMark.Font = new System.Drawing.Font(fontFamily, this.radTextBoxCustomMark.Font.Size, this.radTextBoxCustomMark.Font.Style, this.radTextBoxCustomMark.Font.Unit);
            }

            // Remembered for ExecuteInsertNote and for the next time the picker opens.
            this.customSymbolFontFamily = fontFamily;

            // close the dialog anyway
            // could be that the insert symbol dialog was not closed if the user double clicked a symbol in the table of symbols
            System.Windows.Forms.Form form = this.context.RichTextBox.InsertSymbolWindow as System.Windows.Forms.Form;
            if (form != null)
            {
                form.Close();
            }
        }

        /// <summary>
        /// Drops the context and the owner form once the dialog closes. A later ShowDialog call
        /// sets both again.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            this.context = null;
            this.Owner = null;
        }

        #endregion

        #region Apply Changes

        /// <summary>
        /// The checked radio chooses footnote or endnote. An empty custom mark gives a default
        /// numbered note; otherwise the mark text and customSymbolFontFamily are used.
        /// </summary>
        private void ExecuteInsertNote()
        {
            Note note = null;

            if (this.radRadioButtonFootnotes.IsChecked)
            {
                if (string.IsNullOrEmpty(this.radTextBoxCustomMark.Text))
                {
                    note = Note.CreateDefaultFootnote();
                }
                else
                {
                    note = Note.CreateCustomMarkFootnote(this.radTextBoxCustomMark.Text, this.customSymbolFontFamily);
                }

                this.context.DocumentEditor.InsertFootnote(note);
            }
            else
            {
                if (string.IsNullOrEmpty(this.radTextBoxCustomMark.Text))
                {
                    note = Note.CreateDefaultEndnote();
                }
                else
                {
                    note = Note.CreateCustomMarkEndnote(this.radTextBoxCustomMark.Text, this.customSymbolFontFamily);
                }

                this.context.DocumentEditor.InsertEndnote(note);
            }
        }

        /// <summary>
        /// Reads the controls first, so currentOptions matches what is on screen. It then applies
        /// only the checked note type. Endnote values stored in currentOptions during a footnote
        /// session are not sent, and the reverse holds too. A position change is sent only when it
        /// differs from the baseline.
        /// </summary>
        private void ExecuteApplyOptions()
        {
            this.UpdateCurrentOptionsFromUI();

            // The scope comes from the Apply-to combo. CurrentSections leads to the
            // compare-and-change section path, and WholeDocument to the all-sections path.
            NotesDialogContext.ApplyType applyType = (NotesDialogContext.ApplyType)this.radDropDownListApplyChangesTo.SelectedValue;
            
            if (this.radRadioButtonFootnotes.IsChecked)
            {
                if (this.initialOptions.FootnotesPosition != this.currentOptions.FootnotesPosition)
                {
                    this.context.DocumentEditor.ChangeDocumentFootnotesPosition(this.currentOptions.FootnotesPosition);
                }

                if (applyType == NotesDialogContext.ApplyType.CurrentSections)
                {
                    this.ApplyFootnoteSettingsToSections();
                }
                else
                {
                    this.ApplyFootnoteSettingsToDocument();
                }
            }
            else
            {
                if (this.initialOptions.EndnotesPosition != this.currentOptions.EndnotesPosition)
                {
                    this.context.DocumentEditor.ChangeDocumentEndnotesPosition(this.currentOptions.EndnotesPosition);
                }
                
                if (applyType == NotesDialogContext.ApplyType.CurrentSections)
                {
                    this.ApplyEndnoteSettingsToSections();
                }
                else
                {
                    this.ApplyEndnoteSettingsToDocument();
                }
            }
        }

        /// <summary>
        /// Issues a section-level change for each endnote property that differs from the baseline,
        /// and skips the rest. For example, if only start-at moves from 1 to 3, only
        /// ChangeSectionEndnotesFirstNumber(3) is called.
        /// </summary>
        private void ApplyEndnoteSettingsToSections()
        {
            if (this.initialOptions.EndnotesFirstNumber != this.currentOptions.EndnotesFirstNumber)
            {
                this.context.DocumentEditor.ChangeSectionEndnotesFirstNumber(this.currentOptions.EndnotesFirstNumber);
            }

            if (this.initialOptions.EndnotesNumberingRestartType != this.currentOptions.EndnotesNumberingRestartType)
            {
                this.context.DocumentEditor.ChangeSectionEndnotesNumberingRestartType(this.currentOptions.EndnotesNumberingRestartType);
            }

            if (this.initialOptions.EndnotesNumberingFormat !=  this.currentOptions.EndnotesNumberingFormat)
            {
                this.context.DocumentEditor.ChangeSectionEndnotesNumberingFormat(this.currentOptions.EndnotesNumberingFormat);
            }
        }

        /// <summary>
        /// Footnote counterpart of ApplyEndnoteSettingsToSections, with the same per-property
        /// comparison against initialOptions.
        /// </summary>
        private void ApplyFootnoteSettingsToSections()
        {
            if (this.initialOptions.FootnotesFirstNumber != this.currentOptions.FootnotesFirstNumber)
            {
                this.context.DocumentEditor.ChangeSectionFootnotesFirstNumber(this.currentOptions.FootnotesFirstNumber);
            }

            if (this.initialOptions.FootnotesNumberingRestartType != this.currentOptions.FootnotesNumberingRestartType)
            {
                this.context.DocumentEditor.ChangeSectionFootnotesNumberingRestartType(this.currentOptions.FootnotesNumberingRestartType);
            }

            if (this.initialOptions.FootnotesNumberingFormat !=  this.currentOptions.FootnotesNumberingFormat)
            {
                this.context.DocumentEditor.ChangeSectionFootnotesNumberingFormat(this.currentOptions.FootnotesNumberingFormat);
            }
        }

        /// <summary>
        /// Runs the three section endnote commands over every section in the document. It then sets
        /// the document-level endnote first number, restart type and format from currentOptions.
        /// Unlike the section path, all three document-level calls run whether or not the values
        /// changed.
        /// </summary>
        private void ApplyEndnoteSettingsToDocument()
        {
            SectionCollection allSections = this.context.Document.Sections;

            // The local named context is a different variable from the this.context field. Each
            // command context is built from the document and the full section collection only.
            ChangeSectionStylePropertyCommandContext<ListNumberingFormat> context = new ChangeSectionStylePropertyCommandContext<ListNumberingFormat>(this.context.Document, allSections);
            Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeSectionEndnotesNumberingFormat.Execute(context);

            ChangeSectionStylePropertyCommandContext<NumberingRestartType> context2 = new ChangeSectionStylePropertyCommandContext<NumberingRestartType>(this.context.Document, allSections);
            Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeSectionEndnotesNumberingRestartType.Execute(context2);

            ChangeSectionStylePropertyCommandContext<int> context3 = new ChangeSectionStylePropertyCommandContext<int>(this.context.Document, allSections);
            Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeSectionEndnotesFirstNumber.Execute(context3);

            // The document-level values are always taken from currentOptions, so they reflect the
            // controls read at the start of ExecuteApplyOptions.
            this.context.DocumentEditor.ChangeDocumentEndnotesFirstNumber(this.currentOptions.EndnotesFirstNumber);
            this.context.DocumentEditor.ChangeDocumentEndnotesNumberingRestartType(this.currentOptions.EndnotesNumberingRestartType);
            this.context.DocumentEditor.ChangeDocumentEndnotesNumberingFormat(this.currentOptions.EndnotesNumberingFormat);
        }

        /// <summary>
        /// Footnote counterpart of ApplyEndnoteSettingsToDocument: the same three section commands
        /// over all sections, then the three document-level footnote values.
        /// </summary>
        private void ApplyFootnoteSettingsToDocument()
        {
            SectionCollection allSections = this.context.Document.Sections;

            ChangeSectionStylePropertyCommandContext<ListNumberingFormat> context = new ChangeSectionStylePropertyCommandContext<ListNumberingFormat>(this.context.Document, allSections);
            Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeSectionFootnotesNumberingFormat.Execute(context);

            ChangeSectionStylePropertyCommandContext<NumberingRestartType> context2 = new ChangeSectionStylePropertyCommandContext<NumberingRestartType>(this.context.Document, allSections);
            Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeSectionFootnotesNumberingRestartType.Execute(context2);

            ChangeSectionStylePropertyCommandContext<int> context3 = new ChangeSectionStylePropertyCommandContext<int>(this.context.Document, allSections);
            Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeSectionFootnotesFirstNumber.Execute(context3);

            this.context.DocumentEditor.ChangeDocumentFootnotesFirstNumber(this.currentOptions.FootnotesFirstNumber);
            this.context.DocumentEditor.ChangeDocumentFootnotesNumberingRestartType(this.currentOptions.FootnotesNumberingRestartType);
            this.context.DocumentEditor.ChangeDocumentFootnotesNumberingFormat(this.currentOptions.FootnotesNumberingFormat);
        }

        #endregion

        #region Private classes

        /// <summary>
        /// Plain value holder for both note types, each with a numbering format, a first number, a
        /// restart type and a position. The dialog keeps two instances, a baseline and a working
        /// copy.
        /// </summary>
        private class NoteOptions
        {
            public NoteOptions() 
            {
            }
            
            public ListNumberingFormat FootnotesNumberingFormat { get; set; }
            public int FootnotesFirstNumber { get; set; }
            public NumberingRestartType FootnotesNumberingRestartType { get; set; }
            public FootnotesPosition FootnotesPosition { get; set; }

            public ListNumberingFormat EndnotesNumberingFormat { get; set; }
            public int EndnotesFirstNumber { get; set; }
            public NumberingRestartType EndnotesNumberingRestartType { get; set; }
            public EndnotesPosition EndnotesPosition { get; set; }

            /// <summary>
            /// Member-by-member copy of all eight properties. A property added to the class must
            /// also be copied here, or the baseline comparison will see it as changed.
            /// </summary>
            public NoteOptions CreateCopy()
            {
                NoteOptions options = new NoteOptions();
                options.FootnotesNumberingFormat = this.FootnotesNumberingFormat;
                options.FootnotesFirstNumber = this.FootnotesFirstNumber;
                options.FootnotesNumberingRestartType = this.FootnotesNumberingRestartType;
                options.FootnotesPosition = this.FootnotesPosition;
                options.EndnotesNumberingFormat = this.EndnotesNumberingFormat;
                options.EndnotesFirstNumber = this.EndnotesFirstNumber;
                options.EndnotesNumberingRestartType = this.EndnotesNumberingRestartType;
                options.EndnotesPosition = this.EndnotesPosition;

                return options;
            }
        }

        #endregion

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. The footnotes radio starts checked, so the dialog opens in footnote
        /// mode. Both radios route to radioNoteType_Click. Apply is the AcceptButton and Cancel is
        /// the CancelButton.
        /// </summary>
        private void InitializeComponent()
        {
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radRadioButtonFootnotes = new Telerik.WinControls.UI.RadRadioButton();
            this.radRadioButtonEndnotes = new Telerik.WinControls.UI.RadRadioButton();
            this.radDropDownListFootnoteLocation = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListEndnoteLocation = new Telerik.WinControls.UI.RadDropDownList();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel4 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel5 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel6 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel7 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel8 = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListNumberFormat = new Telerik.WinControls.UI.RadDropDownList();
            this.radTextBoxCustomMark = new Telerik.WinControls.UI.RadTextBox();
            this.radButtonSymbol = new Telerik.WinControls.UI.RadButton();
            this.radSpinEditorStartAt = new Telerik.WinControls.UI.RadSpinEditor();
            this.radDropDownListNumberingRestart = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListApplyChangesTo = new Telerik.WinControls.UI.RadDropDownList();
            this.radButtonInsert = new Telerik.WinControls.UI.RadButton();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            this.radButtonApply = new Telerik.WinControls.UI.RadButton();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonFootnotes)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonEndnotes)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFootnoteLocation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListEndnoteLocation)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel8)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListNumberFormat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxCustomMark)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonSymbol)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSpinEditorStartAt)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListNumberingRestart)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListApplyChangesTo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonInsert)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonApply)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel1.Location = new System.Drawing.Point(2, 2);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(52, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Location";
            // 
            // radRadioButtonFootnotes
            // 
            this.radRadioButtonFootnotes.CheckState = System.Windows.Forms.CheckState.Checked;
            this.radRadioButtonFootnotes.Location = new System.Drawing.Point(3, 24);
            this.radRadioButtonFootnotes.Name = "radRadioButtonFootnotes";
            this.radRadioButtonFootnotes.Size = new System.Drawing.Size(70, 18);
            this.radRadioButtonFootnotes.TabIndex = 1;
            this.radRadioButtonFootnotes.TabStop = true;
            this.radRadioButtonFootnotes.Text = "Footnotes";
            this.radRadioButtonFootnotes.ToggleState = Telerik.WinControls.Enumerations.ToggleState.On;
            this.radRadioButtonFootnotes.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radioNoteType_Click);
            // 
            // radRadioButtonEndnotes
            // 
            this.radRadioButtonEndnotes.Location = new System.Drawing.Point(3, 49);
            this.radRadioButtonEndnotes.Name = "radRadioButtonEndnotes";
            this.radRadioButtonEndnotes.Size = new System.Drawing.Size(67, 18);
            this.radRadioButtonEndnotes.TabIndex = 2;
            this.radRadioButtonEndnotes.Text = "Endnotes";
            this.radRadioButtonEndnotes.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radioNoteType_Click);
            // 
            // radDropDownListFootnoteLocation
            // 
            this.radDropDownListFootnoteLocation.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListFootnoteLocation.Location = new System.Drawing.Point(125, 24);
            this.radDropDownListFootnoteLocation.Name = "radDropDownListFootnoteLocation";
            this.radDropDownListFootnoteLocation.Size = new System.Drawing.Size(187, 20);
            this.radDropDownListFootnoteLocation.TabIndex = 3;
            // 
            // radDropDownListEndnoteLocation
            // 
            this.radDropDownListEndnoteLocation.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListEndnoteLocation.Location = new System.Drawing.Point(125, 49);
            this.radDropDownListEndnoteLocation.Name = "radDropDownListEndnoteLocation";
            this.radDropDownListEndnoteLocation.Size = new System.Drawing.Size(187, 20);
            this.radDropDownListEndnoteLocation.TabIndex = 4;
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(3, 77);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(44, 18);
            this.radLabel2.TabIndex = 0;
            this.radLabel2.Text = "Format";
            // 
            // radLabel3
            // 
            this.radLabel3.Location = new System.Drawing.Point(3, 102);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(86, 18);
            this.radLabel3.TabIndex = 0;
            this.radLabel3.Text = "Number format:";
            // 
            // radLabel4
            // 
            this.radLabel4.Location = new System.Drawing.Point(3, 129);
            this.radLabel4.Name = "radLabel4";
            this.radLabel4.Size = new System.Drawing.Size(75, 18);
            this.radLabel4.TabIndex = 0;
            this.radLabel4.Text = "Custom mark:";
            // 
            // radLabel5
            // 
            this.radLabel5.Location = new System.Drawing.Point(3, 156);
            this.radLabel5.Name = "radLabel5";
            this.radLabel5.Size = new System.Drawing.Size(45, 18);
            this.radLabel5.TabIndex = 0;
            this.radLabel5.Text = "Start at:";
            // 
            // radLabel6
            // 
            this.radLabel6.Location = new System.Drawing.Point(3, 185);
            this.radLabel6.Name = "radLabel6";
            this.radLabel6.Size = new System.Drawing.Size(66, 18);
            this.radLabel6.TabIndex = 0;
            this.radLabel6.Text = "Numbering:";
            // 
            // radLabel7
            // 
            this.radLabel7.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel7.Location = new System.Drawing.Point(3, 217);
            this.radLabel7.Name = "radLabel7";
            this.radLabel7.Size = new System.Drawing.Size(84, 18);
            this.radLabel7.TabIndex = 0;
            this.radLabel7.Text = "Apply changes";
            // 
            // radLabel8
            // 
            this.radLabel8.Location = new System.Drawing.Point(3, 241);
            this.radLabel8.Name = "radLabel8";
            this.radLabel8.Size = new System.Drawing.Size(95, 18);
            this.radLabel8.TabIndex = 0;
            this.radLabel8.Text = "Apply changes to:";
            // 
            // radDropDownListNumberFormat
            // 
            this.radDropDownListNumberFormat.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListNumberFormat.Location = new System.Drawing.Point(125, 101);
            this.radDropDownListNumberFormat.Name = "radDropDownListNumberFormat";
            this.radDropDownListNumberFormat.Size = new System.Drawing.Size(187, 20);
            this.radDropDownListNumberFormat.TabIndex = 5;
            // 
            // radTextBoxCustomMark
            // 
            this.radTextBoxCustomMark.Location = new System.Drawing.Point(125, 128);
            this.radTextBoxCustomMark.Name = "radTextBoxCustomMark";
            this.radTextBoxCustomMark.Size = new System.Drawing.Size(100, 20);
            this.radTextBoxCustomMark.TabIndex = 6;
            this.radTextBoxCustomMark.TextChanged += new System.EventHandler(this.txtCustomMark_TextChanged);
            // 
            // radButtonSymbol
            // 
            this.radButtonSymbol.Location = new System.Drawing.Point(232, 128);
            this.radButtonSymbol.Name = "radButtonSymbol";
            this.radButtonSymbol.Size = new System.Drawing.Size(80, 20);
            this.radButtonSymbol.TabIndex = 7;
            this.radButtonSymbol.Text = "&Symbol...";
            this.radButtonSymbol.Click += new System.EventHandler(this.buttonSymbol_Click);
            // 
            // radSpinEditorStartAt
            // 
            this.radSpinEditorStartAt.Location = new System.Drawing.Point(125, 155);
            this.radSpinEditorStartAt.Name = "radSpinEditorStartAt";
            this.radSpinEditorStartAt.Size = new System.Drawing.Size(100, 20);
            this.radSpinEditorStartAt.TabIndex = 8;
            this.radSpinEditorStartAt.TabStop = false;
            // 
            // radDropDownListNumberingRestart
            // 
            this.radDropDownListNumberingRestart.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListNumberingRestart.Location = new System.Drawing.Point(125, 183);
            this.radDropDownListNumberingRestart.Name = "radDropDownListNumberingRestart";
            this.radDropDownListNumberingRestart.Size = new System.Drawing.Size(187, 20);
            this.radDropDownListNumberingRestart.TabIndex = 9;
            // 
            // radDropDownListApplyChangesTo
            // 
            this.radDropDownListApplyChangesTo.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListApplyChangesTo.Location = new System.Drawing.Point(125, 239);
            this.radDropDownListApplyChangesTo.Name = "radDropDownListApplyChangesTo";
            this.radDropDownListApplyChangesTo.Size = new System.Drawing.Size(187, 20);
            this.radDropDownListApplyChangesTo.TabIndex = 10;
            // 
            // radButtonInsert
            // 
            this.radButtonInsert.Location = new System.Drawing.Point(3, 282);
            this.radButtonInsert.Name = "radButtonInsert";
            this.radButtonInsert.Size = new System.Drawing.Size(80, 24);
            this.radButtonInsert.TabIndex = 11;
            this.radButtonInsert.Text = "&Insert";
            this.radButtonInsert.Click += new System.EventHandler(this.buttonInsert_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonCancel.Location = new System.Drawing.Point(232, 282);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
            this.radButtonCancel.TabIndex = 13;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // radButtonApply
            // 
            this.radButtonApply.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonApply.Location = new System.Drawing.Point(145, 282);
            this.radButtonApply.Name = "radButtonApply";
            this.radButtonApply.Size = new System.Drawing.Size(80, 24);
            this.radButtonApply.TabIndex = 12;
            this.radButtonApply.Text = "&Apply";
            this.radButtonApply.Click += new System.EventHandler(this.buttonApply_Click);
            // 
            // NotesDialog
            // 
            this.AcceptButton = this.radButtonApply;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ClientSize = new System.Drawing.Size(314, 308);
            this.Controls.Add(this.radSpinEditorStartAt);
            this.Controls.Add(this.radButtonApply);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonInsert);
            this.Controls.Add(this.radButtonSymbol);
            this.Controls.Add(this.radTextBoxCustomMark);
            this.Controls.Add(this.radDropDownListApplyChangesTo);
            this.Controls.Add(this.radDropDownListNumberingRestart);
            this.Controls.Add(this.radDropDownListNumberFormat);
            this.Controls.Add(this.radDropDownListEndnoteLocation);
            this.Controls.Add(this.radDropDownListFootnoteLocation);
            this.Controls.Add(this.radRadioButtonEndnotes);
            this.Controls.Add(this.radRadioButtonFootnotes);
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
            this.Name = "NotesDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Footnote and Endnote";
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonFootnotes)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRadioButtonEndnotes)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListFootnoteLocation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListEndnoteLocation)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel8)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListNumberFormat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxCustomMark)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonSymbol)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radSpinEditorStartAt)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListNumberingRestart)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListApplyChangesTo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonInsert)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonApply)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        /// <summary>
        /// Designer-created controls. They are constructed in InitializeComponent, which the
        /// constructor calls before any other member touches them.
        /// </summary>
        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonFootnotes;
        private Telerik.WinControls.UI.RadRadioButton radRadioButtonEndnotes;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListFootnoteLocation;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListEndnoteLocation;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadLabel radLabel3;
        private Telerik.WinControls.UI.RadLabel radLabel4;
        private Telerik.WinControls.UI.RadLabel radLabel5;
        private Telerik.WinControls.UI.RadLabel radLabel6;
        private Telerik.WinControls.UI.RadLabel radLabel7;
        private Telerik.WinControls.UI.RadLabel radLabel8;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListNumberFormat;
        private Telerik.WinControls.UI.RadTextBox radTextBoxCustomMark;
        private Telerik.WinControls.UI.RadButton radButtonSymbol;
        private Telerik.WinControls.UI.RadSpinEditor radSpinEditorStartAt;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListNumberingRestart;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListApplyChangesTo;
        private Telerik.WinControls.UI.RadButton radButtonInsert;
        private Telerik.WinControls.UI.RadButton radButtonCancel;
        private Telerik.WinControls.UI.RadButton radButtonApply;
    }
}
