/*
 * Runs a modal dialog that creates or edits one document style (paragraph, character, linked,
 * table or list), shows it live in an embedded rich text editor, and passes the result to the
 * context when OK is pressed. ShowDialog stores the context, decides between creating and editing,
 * and picks the style type. The type drop-down then drives
 * ProcessChangedSelectionOfradDropDownListStyleType, which shows the matching property panel,
 * rebuilds the based-on and next-style lists, and regenerates the preview. Every handler works on
 * the shared styleDefinition or listStyle field. Each preview document is new; it receives the
 * previous preview's styles and lists plus the working style chain.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Data;

using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Styles;
using Paragraph = Telerik.WinForms.Documents.Model.Paragraph;
using Telerik.WinForms.Documents.Model.Themes;

using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// One instance can be shown repeatedly, because ShowDialogInternal resets the per-show state
    /// (context, previous type, list style, edit flag) before building anything.
    /// </summary>
    public class StyleFormattingPropertiesDialog : RadForm, IStyleFormattingPropertiesDialog
    {
        /// <summary>
        /// Assigned on every show. It supplies the owner control, the source document, the
        /// candidate style collection, the default-style factories and the add or edit callbacks
        /// that OK calls.
        /// </summary>
        StyleFormattingPropertiesDialogContext context;

        /// <summary>
        /// Holds the five entries bound to the type drop-down. Positions in this list are drop-down
        /// indexes, so ShowDialogInternal finds an entry by value and then uses IndexOf to select
        /// it.
        /// </summary>
        List<StyleTypeToStringMapping> styleTypesCollection;

        /// <summary>
        /// True when the context carries an existing list style or style definition. It blocks the
        /// creation of fresh defaults on type changes, skips the duplicate-name check, and makes OK
        /// call Edit instead of Add.
        /// </summary>
        bool isEdit = false;
        /// <summary>
        /// ChangePreviewEditorContent builds a new preview document only when the selected type
        /// differs from this value. Resetting it to None on each show makes the first pass always
        /// build one.
        /// </summary>
        EditableStyleType previousSelectedItem = EditableStyleType.None;
        /// <summary>
        /// The working style for every type except lists. When creating, each type change replaces
        /// it with a new default from the context; when editing, it is a copy of the real style
        /// made in ShowDialogInternal.
        /// </summary>
        StyleDefinition styleDefinition;
        /// <summary>
        /// When this is non-null, OK saves a list style rather than a style definition. It is
        /// cleared at the start of each show and filled only by the list paths.
        /// </summary>
        ListStyle listStyle;
        /// <summary>
        /// The next-style entry that stands for the style being edited or created. The name text
        /// box keeps its label current, and OK treats selecting it as "no separate next style".
        /// </summary>
        ClassPair<string, string> currentStylePair = null;

        // Flag which is used when the style type is changed and the two drop-down lists' selection has to be updated
        bool suspendBasedOnChanged = false;
        /// <summary>
        /// The designer position of the formatting label, captured before any layout moves it. The
        /// paragraph, character and linked layouts restore it after the table or list layouts have
        /// moved the label up.
        /// </summary>
        Point formattingLabelOriginalLocation;
        /// <summary>
        /// Name and display name of the placeholder entry at index 0 of the based-on list.
        /// SetBasedOnToStyle turns it into a null BasedOnName.
        /// </summary>
        internal static readonly string DefaultBasedOnStyle = "NO_STYLE";

        /// <summary>
        /// Falls back to the style's own name when NextStyleName is null or empty. For example,
        /// "Heading1" with no next style yields "Heading1", so the next-style drop-down selects the
        /// style itself.
        /// </summary>
        static string GetNextStyleName(StyleDefinition styleDefinition)
        {
            if (!string.IsNullOrEmpty(styleDefinition.NextStyleName))
            {
                return styleDefinition.NextStyleName;
            }
            return styleDefinition.Name;
        }

        /// <summary>
        /// Binds the five type mappings and hooks the panel events and control events. The type
        /// drop-down's SelectedIndexChanged handler is attached only after its DataSource is bound,
        /// so a selection raised by the binding does not reach the processing method while context
        /// is still null.
        /// </summary>
        public StyleFormattingPropertiesDialog()
        {
            this.InitializeComponent();
            // Captured here, before any type layout moves the label, so it can be restored later.
            this.formattingLabelOriginalLocation = this.radLabelFormatting.Location;
            // The character panel takes the paragraph panel's slot. Only one of the two is visible
            // at a time, so both share the same place in the layout.
            this.characterProperties1.Location = this.paragraphProperties1.Location;
            this.styleTypesCollection = new List<StyleTypeToStringMapping>();
            this.styleTypesCollection.Add(new StyleTypeToStringMapping(EditableStyleType.Paragraph, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Paragraph")));
            this.styleTypesCollection.Add(new StyleTypeToStringMapping(EditableStyleType.Character, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Character")));
            this.styleTypesCollection.Add(new StyleTypeToStringMapping(EditableStyleType.Linked, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_LinkedStyle")));
            this.styleTypesCollection.Add(new StyleTypeToStringMapping(EditableStyleType.Table, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Table")));
            this.styleTypesCollection.Add(new StyleTypeToStringMapping(EditableStyleType.Numbering, LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_List")));
            // These member names refer to the properties of StyleTypeToStringMapping. The
            // drop-down shows the localized text and its value is the EditableStyleType.
            this.radDropDownListStyleType.DisplayMember = "Description";
            this.radDropDownListStyleType.ValueMember = "Value";
            this.radDropDownListStyleType.DataSource = this.styleTypesCollection;
            // The three style panels share one handler that only refreshes the layout. The list
            // panel needs its own handler, because its preview has to be rebuilt.
            this.paragraphProperties1.StyleDefinitionChanged += this.StyleDefinitionChanged;
            this.characterProperties1.StyleDefinitionChanged += this.StyleDefinitionChanged;
            this.tableProperties1.StyleDefinitionChanged += this.StyleDefinitionChanged;
            this.numberingProperties1.StyleDefinitionChanged += this.ListStyleChanged;

            this.radDropDownListStyleType.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(radDropDownListStyleType_SelectedIndexChanged);
            this.radDropDownListStyleBasedOn.SelectedIndexChanged += new Telerik.WinControls.UI.Data.PositionChangedEventHandler(radDropDownListStyleBasedOn_SelectedIndexChanged);
            this.radTextBoxControlStyleName.TextChanged += new EventHandler(radTextBoxControlStyleName_TextChanged);
            this.radCheckBoxAddToQuickStyleList.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(radCheckBoxAddToQuickStyleList_ToggleStateChanged);
            this.radButtonCancel.Click += new EventHandler(radButtonCancel_Click);
            this.radButtonOK.Click += new EventHandler(radButtonOK_Click);
            this.LocalizeStrings();
        }

        /// <summary>
        /// Replaces the designer's fixed texts with localized strings. It is called last in the
        /// constructor, so an override sees all controls created.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.radLabelProperties.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Properties");
            this.radLabelName.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_StyleName");
            this.radLabelStyleType.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_StyleType");
            this.radLabelStyleBasedOn.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_StyleBasedOn");
            this.radLabelNextStyle.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_StyleForFollowingParagraph");
            this.radLabelFormatting.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Formatting");
            this.radCheckBoxAddToQuickStyleList.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_AddToQuickStyleList");
            this.radDropDownButtonFormat.Text = LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Format");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }

        /// <summary>
        /// Public entry point for the interface. It only works after construction, when the
        /// drop-downs are bound.
        /// </summary>
        public void ShowDialog(StyleFormattingPropertiesDialogContext context)
        {
            this.ShowDialogInternal(context);
        }

        /// <summary>
        /// Opens the banding dialog seeded with the working table style's current column and row
        /// band sizes. The callback writes the chosen sizes back. This needs context and
        /// styleDefinition to be set, and the menu item that reaches it is enabled only for the
        /// Table type.
        /// </summary>
        public void ShowTableStyleBandingDialog()
        {
            ModifyTableStyleBandingContext context = new ModifyTableStyleBandingContext(this.context.Owner, this.styleDefinition.TableProperties.ColumnBandSize, this.styleDefinition.TableProperties.RowBandSize, this.TableStyleBandingDialogCallback);
            ModifyTableStyleBanding dialog = new ModifyTableStyleBanding();
            dialog.ShowDialogInternal(context);
        }

        /// <summary>
        /// The type has not changed, so ChangePreviewEditorContent keeps the current preview
        /// document and only lays it out again. The working style already sits in that document's
        /// repository, so its edited properties show up.
        /// </summary>
        protected void StyleDefinitionChanged(object sender, EventArgs e)
        {
            this.ChangePreviewEditorContent();
        }

        /// <summary>
        /// NumberingContent renders a modified copy of listStyle, so panel edits reach the preview
        /// only through this full rebuild. The new document has no bold, so the selected level is
        /// bolded again before layout.
        /// </summary>
        protected void ListStyleChanged(object sender, EventArgs e)
        {
            this.radRichTextEditorPreview.Document = this.NumberingContent();
            int selectedListLevel = this.numberingProperties1.GetSelectedListLevel();
            this.SetBoldToSelectedListLevel(selectedListLevel);
            this.radRichTextEditorPreview.UpdateEditorLayout();
        }

        /// <summary>
        /// Only the bold highlight moves; the preview content stays as it is.
        /// ChangePreviewEditorContent subscribes this handler when the type switches to Numbering.
        /// </summary>
        protected void ListLevelChanged(object sender, ListLevelChangedEventArgs args)
        {
            this.SetBoldToSelectedListLevel(args.SelectedListLevelIndex);
        }

        /// <summary>
        /// Order matters here. First the state is reset and the edit flag computed, then the
        /// working object and its EditableStyleType are prepared, then the type drop-down selection
        /// triggers the panel and preview setup, and only then is the form shown.
        /// </summary>
        void ShowDialogInternal(StyleFormattingPropertiesDialogContext context)
        {
            this.context = context;
            // The owner is the form that hosts the context's owner control. OnClosed clears it
            // again.
            this.Owner = context.Owner.ElementTree.Control.FindForm();
            this.Text = this.context.DialogTitle;
            this.previousSelectedItem = EditableStyleType.None;
            this.listStyle = null;

            // Editing means the context passed in either an existing list style or an existing
            // style definition.
            this.isEdit = this.context.RealListStyle != null || this.context.RealStyleDefinition != null;

            // The type can be changed only while creating a style whose type the context left as
            // Unknown.
            this.radDropDownListStyleType.Enabled = !this.isEdit && this.context.StyleType == StyleType.Unknown;

            EditableStyleType styleType;
            // An existing list style takes priority. A Numbering type with no existing list gets a
            // new list style from the context.
            if (this.context.RealListStyle != null)
            {
                this.SetInitialListStyle(this.context.RealListStyle);
                styleType = EditableStyleType.Numbering;
            }
            else if (this.context.StyleType == StyleType.Numbering)
            {
                this.SetInitialListStyle(this.context.GetListStyle());
                styleType = EditableStyleType.Numbering;
            }
            else
            {
                // When editing, the working copy is added to a preview repository that first gets
                // clones of the source document's styles and lists. That way the copy's base and
                // linked styles resolve in the first preview.
                if (this.context.RealStyleDefinition != null)
                {
                    this.styleDefinition = new StyleDefinition(this.context.RealStyleDefinition);
                    this.radRichTextEditorPreview.Document.StyleRepository.CloneStylesFrom(this.context.Document.StyleRepository);
                    DocumentList.CopyExactLists(this.context.Document, this.radRichTextEditorPreview.Document);
                    this.radRichTextEditorPreview.Document.StyleRepository.Add(this.styleDefinition);
                }
                else
                {
                    // Unknown falls back to Paragraph, which also matches the first drop-down
                    // entry.
                    StyleType type = this.context.StyleType == StyleType.Unknown ? StyleType.Paragraph : this.context.StyleType;
                    this.styleDefinition = this.context.GetStyle(type);
                }
                this.radTextBoxControlStyleName.Text = this.styleDefinition.DisplayName;
                this.radDropDownListStyleBasedOn.Enabled = true;
                // When editing a built-in (non-custom) style, the based-on choice is locked.
                // Custom styles and new styles keep it editable.
                if (this.isEdit && !this.styleDefinition.IsCustom)
                {
                    this.radDropDownListStyleBasedOn.Enabled = false;
                }
                // Setting the check box raises its handler, which writes the same value back to
                // styleDefinition.
                this.radCheckBoxAddToQuickStyleList.IsChecked = this.styleDefinition.IsPrimary;

                // A real style that has a linked style is shown as Linked, whatever its own Type
                // maps to.
                styleType = StyleTypeToStringMapping.ConvertToEditableStyleType(this.styleDefinition.Type);
                if (this.context.RealStyleDefinition != null 
                    && this.context.RealStyleDefinition.LinkedStyle != null)
                {
                    styleType = EditableStyleType.Linked;

                    // The working copy must carry a linked style that matches the real one. It is
                    // created from that style when missing, or overwritten with its properties
                    // otherwise.
                    if (this.styleDefinition.LinkedStyle == null)
                    {
                        this.styleDefinition.LinkedStyle = new StyleDefinition(this.context.RealStyleDefinition.LinkedStyle);
                    }
                    else
                    {
                        this.styleDefinition.LinkedStyle.CopyPropertiesFrom(this.context.RealStyleDefinition.LinkedStyle);
                    }
                }
            }

            // If the type is not among the five mappings, item is null, IndexOf returns -1, and
            // the dialog shows a message instead of opening.
            var item = this.styleTypesCollection.Where(s => s.Value == styleType).FirstOrDefault();
            int index = this.styleTypesCollection.IndexOf(item);
            if (index > -1)
            {
                // Setting the same index raises no SelectedIndexChanged event. The processing
                // method is then called directly, so the panels and preview are always prepared
                // before the form appears.
                if (this.radDropDownListStyleType.SelectedIndex != index)
                {
                    this.radDropDownListStyleType.SelectedIndex = index;
                }
                else
                {
                    ProcessChangedSelectionOfradDropDownListStyleType();
                }
                // The parameterless, inherited modal ShowDialog. It blocks until OK or Cancel
                // closes the form.
                this.ShowDialog();
            }
            else
            {
                // The unsupported EditableStyleType is formatted into the localized message text.
                RadMessageBox.Show(String.Format(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_NotSupportedStyleEditing"), styleType), this.Text);
            }
        }

        /// <summary>
        /// Works on a copy of the given list. The ID and both links are assigned explicitly after
        /// the copy. The name box shows the linked style's display name, a generated next name when
        /// there is no link, or keeps its text when the link is not found.
        /// </summary>
        void SetInitialListStyle(ListStyle list)
        {
            this.listStyle = new ListStyle(list);
            this.listStyle.ID = list.ID;
            this.listStyle.StyleLink = list.StyleLink;
            this.listStyle.NumStyleLink = list.NumStyleLink;

            if (string.IsNullOrEmpty(this.listStyle.StyleLink))
            {
                this.radTextBoxControlStyleName.Text = TelerikUtils.GetNextStyleName(this.context.Document.StyleRepository);
            }
            else
            {
                StyleDefinition style = this.context.Document.StyleRepository.GetValueOrNull(this.listStyle.StyleLink, true);
                if (style != null)
                {
                    this.radTextBoxControlStyleName.Text = style.DisplayName;
                }
            }
        }

        /// <summary>
        /// Only the paragraph and linked types get choices: the paragraph styles from the context,
        /// sorted by display name. Every other type clears the list and currentStylePair.
        /// </summary>
        void FillradDropDownListNextStyle(EditableStyleType selectedEditableStyleType)
        {
            switch (selectedEditableStyleType)
            {
                case EditableStyleType.Paragraph:
                case EditableStyleType.Linked:
                    var paragraphStyles = this.context.StyleCollection.Where(style => style.Type == StyleType.Paragraph)
                        .Select(style => new ClassPair<string, string>(style.DisplayName, style.Name))
                        .OrderBy(pair => pair.First).ToList();
                    
                    // When creating, an entry for the new style is put first. Its label is the
                    // typed name and its value is an empty string, which stands for the style
                    // itself.
                    if (this.isEdit == false)
                    {
                        this.currentStylePair = new ClassPair<string, string>(this.radTextBoxControlStyleName.Text, String.Empty);
                        paragraphStyles.Insert(0, this.currentStylePair);
                    }
                    else
                    {
                        // When editing, the entry matching the real style's name plays this role.
                        // It is null when no paragraph style in the collection has that name.
                        this.currentStylePair = paragraphStyles.FirstOrDefault(classPair => classPair.Second == this.context.RealStyleDefinition.Name);
                    }

                    // Read before the DataSource is replaced, so that a choice made under one type
                    // survives a switch to another type that also lists next styles.
                    var selectedValue = (string)this.radDropDownListNextStyle.SelectedValue;
                    this.radDropDownListNextStyle.DisplayMember = "first";
                    this.radDropDownListNextStyle.ValueMember = "second";
                    this.radDropDownListNextStyle.DataSource = paragraphStyles;

                    // Selection order: when editing, the saved next style (or the style itself);
                    // when creating, the previous choice; otherwise the empty-string value, which
                    // is the new-style entry inserted at position 0.
                    if (this.isEdit)
                    {
                        string nextStyleName = GetNextStyleName(this.context.RealStyleDefinition);
                        this.radDropDownListNextStyle.SelectedValue = nextStyleName;
                    }
                    else if (selectedValue != null)
                    {
                        this.radDropDownListNextStyle.SelectedValue = selectedValue;
                    }
                    else
                    {
                        this.radDropDownListNextStyle.SelectedValue = string.Empty;
                    }
                    break;
                // Without a paired entry, OK's comparison cannot match, so NextStyleName takes
                // whatever SelectedValue is for the emptied list.
                default:
                    this.radDropDownListNextStyle.DataSource = null;
                    this.currentStylePair = null;
                    break;
            }
        }

        /// <summary>
        /// Candidates are the styles of the selected type other than the working style. A paragraph
        /// style that has a linked style name only offers other paragraph styles that also have
        /// one. The placeholder goes at index 0; for example, three candidates give an array of
        /// length 4 with the styles at 1 to 3.
        /// </summary>
        void PrepareAndSetBasedOnCollection(StyleType selectedType)
        {
            // This placeholder is a standalone object that is never added to any repository. It
            // only exists to fill the first slot of the list.
            StyleDefinition defaultBasedOnStyle = new StyleDefinition { Name = DefaultBasedOnStyle, DisplayName = DefaultBasedOnStyle };
            StyleDefinition[] basedOnStylesCollection;
            if (selectedType == StyleType.Paragraph && !string.IsNullOrEmpty(this.styleDefinition.LinkedStyleName))
            {
                basedOnStylesCollection = this.context.StyleCollection.Where(s => s.Type == selectedType
                    && s.Name != this.styleDefinition.Name
                    && !string.IsNullOrEmpty(s.LinkedStyleName)).ToArray();
            }
            else
            {
                basedOnStylesCollection = this.context.StyleCollection.Where(s => s.Type == selectedType
                    && s.Name != this.styleDefinition.Name).ToArray();
            }
            StyleDefinition[] basedOnStylesCollectionWithDefaultStyle = new StyleDefinition[basedOnStylesCollection.Length + 1];
            basedOnStylesCollectionWithDefaultStyle[0] = defaultBasedOnStyle;
            // CopyTo is skipped for an empty result, which leaves just the placeholder.
            if (basedOnStylesCollection.Length > 0)
            {
                basedOnStylesCollection.CopyTo(basedOnStylesCollectionWithDefaultStyle, 1);
            }
            this.radDropDownListStyleBasedOn.DisplayMember = "DisplayName";
            // Both the displayed text and the value are DisplayName. The real Name is read from
            // the bound StyleDefinition, not from SelectedValue.
            this.radDropDownListStyleBasedOn.ValueMember = "DisplayName";
            this.radDropDownListStyleBasedOn.DataSource = basedOnStylesCollectionWithDefaultStyle;
            // Selection happens after binding, so the Items collection already wraps the new
            // array.
            this.SetSelectedBasedOn(basedOnStylesCollectionWithDefaultStyle);
        }

        /// <summary>
        /// Selects the bound entry whose Name equals the working style's BasedOnName, matching data
        /// items by object equality. An empty BasedOnName, or a base not among the candidates,
        /// selects index 0, the placeholder.
        /// </summary>
        void SetSelectedBasedOn(StyleDefinition[] basedOnStylesCollection)
        {
            StyleDefinition initialSelected = null;
            if (!string.IsNullOrEmpty(this.styleDefinition.BasedOnName))
            {
                initialSelected = basedOnStylesCollection.Where(s => s.Name == this.styleDefinition.BasedOnName).FirstOrDefault();
            }
            if (initialSelected != null)
            {
                foreach (RadListDataItem item in this.radDropDownListStyleBasedOn.Items)
                {
                    if (object.Equals(item.DataBoundItem, initialSelected))
                    {
                        this.radDropDownListStyleBasedOn.SelectedItem = item;
                        return;
                    }
                }
            }
            else if (this.radDropDownListStyleBasedOn.Items.Count > 0)
            {
                this.radDropDownListStyleBasedOn.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// A null selection leaves BasedOnName unchanged. The placeholder clears it, and any other
        /// entry stores its Name (not its display name).
        /// </summary>
        void SetBasedOnToStyle(StyleDefinition selectedBasedOn)
        {
            if (selectedBasedOn != null)
            {
                if (selectedBasedOn.Name == StyleFormattingPropertiesDialog.DefaultBasedOnStyle)
                {
                    this.styleDefinition.BasedOnName = null;
                }
                else
                {
                    this.styleDefinition.BasedOnName = selectedBasedOn.Name;
                }
            }
        }

        /// <summary>
        /// First hides every optional control, then shows and positions only those the chosen type
        /// needs. After that it refreshes the based-on and next-style lists for non-list types,
        /// rebuilds the preview, and enables the banding menu item only for tables. Form and
        /// preview sizes are fixed pixel values for each type.
        /// </summary>
        void ProcessChangedSelectionOfradDropDownListStyleType()
        {
            if (this.radDropDownListStyleType.SelectedItem != null)
            {
                this.paragraphProperties1.Visible = false;
                this.characterProperties1.Visible = false;
                this.tableProperties1.Visible = false;
                this.radLabelStyleBasedOn.Visible = false;
                this.radDropDownListStyleBasedOn.Visible = false;
                this.numberingProperties1.Visible = false;
                this.radCheckBoxAddToQuickStyleList.Visible = false;
                this.radDropDownListNextStyle.Visible = false;
                this.radLabelNextStyle.Visible = false;

                EditableStyleType editableStyleType = ((StyleTypeToStringMapping)this.radDropDownListStyleType.SelectedItem.DataBoundItem).Value;
                // This initial value is a placeholder. Every handled case assigns its own value.
                StyleType basedOnStyleType = StyleType.Character;
                switch (editableStyleType)
                {
                    case EditableStyleType.Character:
                        basedOnStyleType = StyleType.Character;
                        // The fresh default style is created before the panel receives
                        // styleDefinition, so the panel binds to the object that OK will save.
                        this.CreateNewStyleWithDefaultSettings(editableStyleType);
                        this.radLabelNextStyle.Visible = true;
                        this.radDropDownListNextStyle.Visible = true;
                        this.radCheckBoxAddToQuickStyleList.Visible = true;
                        this.radLabelStyleBasedOn.Visible = true;
                        this.radDropDownListStyleBasedOn.Visible = true;
                        this.characterProperties1.Visible = true;
                        this.characterProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                        this.radLabelFormatting.Location = this.formattingLabelOriginalLocation;
                        this.characterProperties1.Location = this.paragraphProperties1.Location;
                        // The character panel now shares the paragraph panel's location, so the
                        // preview is placed 6 pixels below that shared slot.
                        this.radRichTextEditorPreview.Location = new Point(this.radRichTextEditorPreview.Location.X, this.paragraphProperties1.Bottom + 6);
                        this.radRichTextEditorPreview.Size = new Size(617, 270);
                        this.Size = new Size(650, 600);
                        break;
                    case EditableStyleType.Paragraph:
                        basedOnStyleType = StyleType.Paragraph;
                        this.CreateNewStyleWithDefaultSettings(editableStyleType);
                        this.radLabelNextStyle.Visible = true;
                        this.radDropDownListNextStyle.Visible = true;
                        this.radCheckBoxAddToQuickStyleList.Visible = true;
                        this.radLabelStyleBasedOn.Visible = true;
                        this.radDropDownListStyleBasedOn.Visible = true;
                        this.paragraphProperties1.Visible = true;
                        this.paragraphProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                        this.radLabelFormatting.Location = this.formattingLabelOriginalLocation;
                        this.radRichTextEditorPreview.Location = new Point(this.radRichTextEditorPreview.Location.X, this.paragraphProperties1.Bottom + 6);
                        this.radRichTextEditorPreview.Size = new Size(617, 270);
                        this.Size = new Size(650, 600);
                        break;
                    // Linked styles use the paragraph panel and paragraph-type based-on
                    // candidates.
                    case EditableStyleType.Linked:
                        basedOnStyleType = StyleType.Paragraph;
                        this.CreateNewStyleWithDefaultSettings(editableStyleType);
                        this.radLabelNextStyle.Visible = true;
                        this.radDropDownListNextStyle.Visible = true;
                        this.radCheckBoxAddToQuickStyleList.Visible = true;
                        this.radLabelStyleBasedOn.Visible = true;
                        this.radDropDownListStyleBasedOn.Visible = true;
                        this.paragraphProperties1.Visible = true;
                        this.paragraphProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                        this.radLabelFormatting.Location = this.formattingLabelOriginalLocation;
                        this.radRichTextEditorPreview.Location = new Point(this.radRichTextEditorPreview.Location.X, this.paragraphProperties1.Bottom + 6);
                        this.radRichTextEditorPreview.Size = new Size(617, 270);
                        this.Size = new Size(650, 600);
                        break;
                    case EditableStyleType.Table:
                        basedOnStyleType = StyleType.Table;
                        this.CreateNewStyleWithDefaultSettings(editableStyleType);
                        this.radLabelStyleBasedOn.Visible = true;
                        this.radDropDownListStyleBasedOn.Visible = true;
                        this.tableProperties1.Visible = true;
                        this.tableProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                        // Tables have no next-style row, so the formatting label moves up into
                        // that row. The table panel follows 6 pixels below the label and the
                        // preview 6 pixels below the panel.
                        this.radLabelFormatting.Location = this.radLabelNextStyle.Location;
                        this.tableProperties1.Location = new Point(this.tableProperties1.Location.X, this.radLabelFormatting.Bottom + 6);
                        this.radRichTextEditorPreview.Location = new Point(this.radRichTextEditorPreview.Location.X, this.tableProperties1.Bottom + 6);
                        this.radRichTextEditorPreview.Size = new Size(617, 270);
                        this.Size = new Size(650, 580);
                        break;
                    case EditableStyleType.Numbering:
                        basedOnStyleType = StyleType.Numbering;
                        // An existing list style (from editing or from an earlier switch) is kept.
                        // Otherwise a new one is taken from the context.
                        // CreateNewStyleWithDefaultSettings is not called for lists.
                        if (this.listStyle == null)
                        {
                            this.listStyle = this.context.GetListStyle();
                        }
                        this.numberingProperties1.Visible = true;
                        this.numberingProperties1.SetCurrentListStyle(this.listStyle, this.context.GetShowInsertSymbolDialogAction(), this.context.Owner);
                        // Lists hide the based-on row, so the formatting label moves up into it.
                        // The preview is 50 pixels taller here than for the other types.
                        this.radLabelFormatting.Location = this.radLabelStyleBasedOn.Location;
                        this.numberingProperties1.Location = new Point(this.numberingProperties1.Location.X, this.radLabelFormatting.Bottom + 6);
                        this.radRichTextEditorPreview.Location = new Point(this.radRichTextEditorPreview.Location.X, this.numberingProperties1.Bottom + 6);
                        this.radRichTextEditorPreview.Size = new Size(617, 320);
                        this.Size = new Size(650, 600);
                        break;
                    default:
                        // Returning here skips the list refresh, the preview rebuild and the
                        // banding item.
                        RadMessageBox.Show(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_NotSupportedStyleType"), this.Text);
                        return;
                }

                // The next-style choice applies only to paragraph and linked styles. For character
                // styles it is visible but disabled.
                this.radDropDownListNextStyle.Enabled = editableStyleType == EditableStyleType.Paragraph || editableStyleType == EditableStyleType.Linked;
                this.radLabelNextStyle.Enabled = this.radDropDownListNextStyle.Enabled;

                if (editableStyleType != EditableStyleType.Numbering)
                {
                    // Rebinding the based-on list raises its SelectedIndexChanged event. The flag
                    // lets that handler store BasedOnName but stops it from pushing the style into
                    // panels and relaying out a preview that has not been rebuilt yet.
                    this.suspendBasedOnChanged = true;
                    this.PrepareAndSetBasedOnCollection(basedOnStyleType);
                    this.suspendBasedOnChanged = false;

                    this.FillradDropDownListNextStyle(editableStyleType);
                }

                // Runs after the lists are set, so the preview uses the based-on name just stored.
                this.ChangePreviewEditorContent();

                // The Format menu gets its single banding item on the first pass only. Item 0 is
                // then toggled for each type.
                if (this.radDropDownButtonFormat.Items.Count == 0)
                {
                    RadMenuItem bandingItem = new RadMenuItem(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_Banding"));
                    bandingItem.Click += this.bandingItem_Click;
                    this.radDropDownButtonFormat.Items.Add(bandingItem);
                }
                this.radDropDownButtonFormat.Items[0].Enabled = editableStyleType == EditableStyleType.Table;
            }
        }

        /// <summary>
        /// When creating, each type switch discards the previous working style and takes a fresh
        /// default from the context. Lists are not handled here and keep styleDefinition as it is.
        /// </summary>
        void CreateNewStyleWithDefaultSettings(EditableStyleType editableStyleType)
        {
            // There is no need to create new Style Definition when we are editting existing Style Definition
            if (this.isEdit)
            {
                return;
            }

            switch (editableStyleType)
            {
                case EditableStyleType.Character:
                    this.styleDefinition = this.context.GetCharacterStyle();
                    break;
                case EditableStyleType.Paragraph:
                    this.styleDefinition = this.context.GetParagraphStyle();
                    break;
                case EditableStyleType.Linked:
                    this.styleDefinition = this.context.GetLinkedStyle();
                    break;
                case EditableStyleType.Table:
                    this.styleDefinition = this.context.GetTableStyle();
                    break;
            }
        }

        /// <summary>
        /// Builds a new preview document only when the type differs from the last one shown, then
        /// always relays out. The level handler is removed first, so at most one subscription
        /// exists, and only a switch into Numbering adds it back.
        /// </summary>
        void ChangePreviewEditorContent()
        {
            if (this.radDropDownListStyleType.SelectedItem != null)
            {
                this.numberingProperties1.ListLevelChanged -= this.ListLevelChanged;
                EditableStyleType editableStyleType = ((StyleTypeToStringMapping)this.radDropDownListStyleType.SelectedItem.DataBoundItem).Value;
                if (editableStyleType != this.previousSelectedItem)
                {
                    switch (editableStyleType)
                    {
                        case EditableStyleType.Character:
                        case EditableStyleType.Paragraph:
                        case EditableStyleType.Linked:
                            this.radRichTextEditorPreview.Document = this.TextContent();
                            break;
                        case EditableStyleType.Table:
                            this.radRichTextEditorPreview.Document = this.TableContent();
                            break;
                        case EditableStyleType.Numbering:
                            this.radRichTextEditorPreview.Document = this.NumberingContent();
                            // A new list preview starts with level 0 highlighted, which matches
                            // the first paragraph.
                            this.SetBoldToSelectedListLevel(0);
                            this.numberingProperties1.ListLevelChanged += this.ListLevelChanged;
                            break;
                        default:
                            this.radRichTextEditorPreview.Document = this.TextContent();
                            break;
                    }
                }
                this.previousSelectedItem = editableStyleType;

                this.radRichTextEditorPreview.UpdateEditorLayout();
            }
        }

        /// <summary>
        /// Builds three paragraphs from a cumulatively growing text. The gray first paragraph has
        /// 14 repeats, the styled middle paragraph 18 (14 + 4), and the gray last paragraph 28 (18
        /// + 10). Only the middle paragraph or its span gets the working style, chosen by the
        /// selected type.
        /// </summary>
        RadDocument TextContent()
        {
            this.radRichTextEditorPreview.Padding = (Padding)new Telerik.WinControls.RichTextEditor.UI.Thickness();
            string innerText = "Simple Text ";
            StringBuilder splittedText = new StringBuilder();
            for (int i = 0; i < 14; i++)
            {
                splittedText.Append(innerText);
            }

            // The span is taken at 14 repeats. The builder keeps growing for the later paragraphs.
            Span firstSpan = new Span(splittedText.ToString());
            firstSpan.ForeColor = Telerik.WinControls.RichTextEditor.UI.Colors.Gray;

            for (int i = 0; i < 4; i++)
            {
                splittedText.Append(innerText);
            }

            Paragraph firstParagraph = new Paragraph();
            Span secondSpan = new Span(splittedText.ToString());
            firstParagraph.Inlines.Add(secondSpan);

            for (int i = 0; i < 10; i++)
            {
                splittedText.Append(innerText);
            }

            Span thirdSpan = new Span(splittedText.ToString());
            thirdSpan.ForeColor = Telerik.WinControls.RichTextEditor.UI.Colors.Gray;

            // The paragraph variable names do not match their order. The section order set below
            // is what decides the layout: gray, styled, gray.
            Paragraph secondParagraph = new Paragraph();
            secondParagraph.Inlines.Add(firstSpan);
            secondParagraph.SpacingAfter = 6;

            Paragraph thirdParagraph = new Paragraph();
            thirdParagraph.Inlines.Add(thirdSpan);
            thirdParagraph.SpacingAfter = 7;

            Section section = new Section();
            section.Blocks.Add(secondParagraph);
            section.Blocks.Add(firstParagraph);
            section.Blocks.Add(thirdParagraph);

            RadDocument document = new RadDocument();
            // Styles and lists are copied from the preview document that is about to be replaced,
            // and the working style chain is moved in. That way the StyleName set below resolves
            // to the working object.
            this.SynchronizeDocumentStylesAndLists(this.radRichTextEditorPreview.Document, document);

            document.ParagraphDefaultSpacingAfter = 5;
            document.Sections.Add(section);

            StyleTypeToStringMapping currentMapping = null;
            if (this.radDropDownListStyleType.SelectedItem != null)
            {
                currentMapping = (StyleTypeToStringMapping)this.radDropDownListStyleType.SelectedItem.DataBoundItem;
            }

            // Paragraph and linked types style the whole middle paragraph, the character type
            // styles only its span, and other types leave the text unstyled.
            if (currentMapping != null)
            {
                if (currentMapping.Value == EditableStyleType.Paragraph || currentMapping.Value == EditableStyleType.Linked)
                {
                    firstParagraph.StyleName = this.styleDefinition.Name;
                }
                else if (currentMapping.Value == EditableStyleType.Character)
                {
                    secondSpan.StyleName = this.styleDefinition.Name;
                }
            }

            return document;
        }

        /// <summary>
        /// Clones the source repository and lists into the target, then moves the working style,
        /// with its base chain and linked style, into the target so that it replaces any cloned
        /// style with the same name.
        /// </summary>
        void SynchronizeDocumentStylesAndLists(RadDocument from, RadDocument to)
        {
            to.StyleRepository.CloneStylesFrom(from.StyleRepository);
            DocumentList.CopyExactLists(from, to);

            if (this.styleDefinition != null)
            {
                this.RecursiveCall(this.styleDefinition, to);
            }
        }

        /// <summary>
        /// Recurses up BasedOn first, so ancestors enter the target before their descendants. For
        /// example, "MyStyle" based on "Normal" moves "Normal" first and then "MyStyle". Each style
        /// is removed from the repository of the document it belongs to, together with its linked
        /// style.
        /// </summary>
        void RecursiveCall(StyleDefinition styleDefinition, RadDocument to)
        {
            if (styleDefinition.BasedOn != null)
            {
                this.RecursiveCall(styleDefinition.BasedOn, to);
            }

            StyleDefinition linkedStyleDefinition = null;
            RadDocument styleDefinitionOwner = styleDefinition.Document;
            if (styleDefinitionOwner != null)
            {
                styleDefinitionOwner.StyleRepository.Remove(styleDefinition.Name);
                if (styleDefinition.LinkedStyle != null)
                {
                    linkedStyleDefinition = styleDefinition.LinkedStyle;
                    styleDefinitionOwner.StyleRepository.Remove(styleDefinition.LinkedStyle.Name);
                }
            }

            // The cloned style with the same name is removed first, so the target ends up holding
            // the working object itself under that name.
            StyleDefinition oldDefinition = to.StyleRepository.GetValueOrNull(styleDefinition.Name, true);
            if (oldDefinition != null)
            {
                to.StyleRepository.Remove(styleDefinition.Name);
            }
            to.StyleRepository.Add(styleDefinition);

            if (linkedStyleDefinition != null)
            {
                StyleDefinition oldLinkedDefinition = to.StyleRepository.GetValueOrNull(linkedStyleDefinition.Name, true);
                if (oldLinkedDefinition != null)
                {
                    to.StyleRepository.Remove(linkedStyleDefinition.Name);
                }
                // The link name is set again from the moved linked style, so the pair stays
                // connected in the target repository.
                styleDefinition.LinkedStyleName = linkedStyleDefinition.Name;
                to.StyleRepository.Add(linkedStyleDefinition);
            }
        }

        /// <summary>
        /// Builds a five-by-five sample table with a header row, three region rows and a totals
        /// row, with all six TableLook options on, so that the first and last rows and columns and
        /// both bandings of the working style show. The figures add up: East 7+7+5=19, and the
        /// total column 19+17+24=60.
        /// </summary>
        RadDocument TableContent()
        {
            // Tables get a 20-unit padding. TextContent sets it back to zero.
            this.radRichTextEditorPreview.Padding = (Padding)new Telerik.WinControls.RichTextEditor.UI.Thickness(20);

            RadDocument document = new RadDocument();

            this.SynchronizeDocumentStylesAndLists(this.radRichTextEditorPreview.Document, document);
            Section section = new Section();
            Table table = new Table();
            table.TableLook.ApplyFirstRow = true;
            table.TableLook.ApplyLastRow = true;
            table.TableLook.ApplyFirstColumn = true;
            table.TableLook.ApplyLastColumn = true;
            table.TableLook.ApplyColumnBanding = true;
            table.TableLook.ApplyRowBanding = true;
            TableRow row = new TableRow();
            row.Cells.Add(this.GetCell(" "));
            row.Cells.Add(this.GetCell("Jan"));
            row.Cells.Add(this.GetCell("Feb"));
            row.Cells.Add(this.GetCell("Mar"));
            row.Cells.Add(this.GetCell("Total"));
            table.Rows.Add(row);
            TableRow row1 = new TableRow();
            row1.Cells.Add(this.GetCell("East"));
            row1.Cells.Add(this.GetCell("7"));
            row1.Cells.Add(this.GetCell("7"));
            row1.Cells.Add(this.GetCell("5"));
            row1.Cells.Add(this.GetCell("19"));
            table.Rows.Add(row1);
            TableRow row2 = new TableRow();
            // The row is added before its cells are filled. For the preview the order makes no
            // difference.
            table.Rows.Add(row2);
            row2.Cells.Add(this.GetCell("West"));
            row2.Cells.Add(this.GetCell("6"));
            row2.Cells.Add(this.GetCell("4"));
            row2.Cells.Add(this.GetCell("7"));
            row2.Cells.Add(this.GetCell("17"));
            TableRow row3 = new TableRow();
            table.Rows.Add(row3);
            row3.Cells.Add(this.GetCell("South"));
            row3.Cells.Add(this.GetCell("8"));
            row3.Cells.Add(this.GetCell("7"));
            row3.Cells.Add(this.GetCell("9"));
            row3.Cells.Add(this.GetCell("24"));
            TableRow row4 = new TableRow();
            table.Rows.Add(row4);
            row4.Cells.Add(this.GetCell("Total"));
            row4.Cells.Add(this.GetCell("21"));
            row4.Cells.Add(this.GetCell("18"));
            row4.Cells.Add(this.GetCell("21"));
            row4.Cells.Add(this.GetCell("60"));

            document.Sections.Add(section);
            section.Blocks.Add(table);
            // The working style is assigned to the table after the table is in the document.
            table.Style = this.styleDefinition;

            return document;
        }

        /// <summary>
        /// Creates one paragraph per list level, 0 to 8, in order, so that paragraph i shows level
        /// i. SetBoldToSelectedListLevel relies on this when it steps forward i paragraphs.
        /// </summary>
        RadDocument NumberingContent()
        {
            ListStyle activeListStyle = this.GetFakedListStyle();
            RadDocument document = new RadDocument();
            this.SynchronizeDocumentStylesAndLists(this.radRichTextEditorPreview.Document, document);

            Section section = new Section();
            document.Sections.Add(section);

            // The modified copy is registered with this document's list manager before a
            // DocumentList is built on it, and all nine paragraphs use that list's ID.
            document.ListManager.RegisterListStyleIfNecessary(activeListStyle);
            var documentList = new DocumentList(activeListStyle, document);
            Paragraph firstParagraph = this.GetParagraphForList(documentList, 0);
            Paragraph secondParagraph = this.GetParagraphForList(documentList, 1);
            Paragraph thirdParagraph = this.GetParagraphForList(documentList, 2);
            Paragraph fourthParagraph = this.GetParagraphForList(documentList, 3);
            Paragraph fifthParagraph = this.GetParagraphForList(documentList, 4);
            Paragraph sixthParagraph = this.GetParagraphForList(documentList, 5);
            Paragraph seventhParagraph = this.GetParagraphForList(documentList, 6);
            Paragraph eigthParagraph = this.GetParagraphForList(documentList, 7);
            Paragraph ninthParagraph = this.GetParagraphForList(documentList, 8);
            section.Blocks.Add(firstParagraph);
            section.Blocks.Add(secondParagraph);
            section.Blocks.Add(thirdParagraph);
            section.Blocks.Add(fourthParagraph);
            section.Blocks.Add(fifthParagraph);
            section.Blocks.Add(sixthParagraph);
            section.Blocks.Add(seventhParagraph);
            section.Blocks.Add(eigthParagraph);
            section.Blocks.Add(ninthParagraph);
            return document;
        }

        /// <summary>
        /// Works on a copy so that the enlarged preview font (18.67 on every level) never reaches
        /// listStyle, which OK saves.
        /// </summary>
        ListStyle GetFakedListStyle()
        {
            ListStyle activeListStyle = new ListStyle(this.listStyle);

            foreach (ListLevelStyle style in activeListStyle.Levels)
            {
                style.SpanProperties.FontSize = 18.67;
            }
            return activeListStyle;
        }

        /// <summary>
        /// First clears bold across the whole preview, then moves forward selectedListLevelIndex
        /// paragraphs from the start and bolds that paragraph. For example, index 2 moves twice, to
        /// the third paragraph, which shows level 2.
        /// </summary>
        void SetBoldToSelectedListLevel(int selectedListLevelIndex)
        {
            // Remove all bold
            DocumentPosition startPosition = this.radRichTextEditorPreview.Document.CaretPosition;
            // The caret position is moved to the start of the document and becomes the start of
            // the selection.
            startPosition.MoveToFirstPositionInDocument();
            // A separate position is used for the end, so that moving it does not move the start.
            DocumentPosition endPosition = new DocumentPosition(startPosition);
            endPosition.MoveToLastPositionInDocument();
            this.radRichTextEditorPreview.Document.Selection.AddSelectionStart(startPosition);
            this.radRichTextEditorPreview.Document.Selection.AddSelectionEnd(endPosition);
            // Bold is toggled twice over the whole document instead of being set, so the result
            // does not depend on whether bold was on before.
            this.radRichTextEditorPreview.ToggleBold();
            this.radRichTextEditorPreview.ToggleBold();
            this.radRichTextEditorPreview.Document.Selection.Clear();

            // Add bold to selected list level
            for (int i = 0; i < selectedListLevelIndex; i++)
            {
                startPosition.MoveToFirstPositionInNextParagraph();
            }
            // A new end position is created at the reached paragraph, so only that paragraph is
            // selected.
            endPosition = new DocumentPosition(startPosition);
            endPosition.MoveToLastPositionInParagraph();
            this.radRichTextEditorPreview.Document.Selection.AddSelectionStart(startPosition);
            this.radRichTextEditorPreview.Document.Selection.AddSelectionEnd(endPosition);
            this.radRichTextEditorPreview.ToggleBold();
            this.radRichTextEditorPreview.Document.Selection.Clear();
        }

        /// <summary>
        /// Every list paragraph has the same text. Only its level changes, so the preview differs
        /// only in numbering and indentation.
        /// </summary>
        Paragraph GetParagraphForList(DocumentList documentList, int listLevel)
        {
            string text = "Simple Text Simple Text";

            Span firstSpan = new Span(text);
            Paragraph item = new Paragraph();
            item.ListId = documentList.ID;
            item.ListLevel = listLevel;
            item.Inlines.Add(firstSpan);
            return item;
        }

        /// <summary>
        /// Each cell holds one paragraph with a single span of the given text.
        /// </summary>
        TableCell GetCell(string text)
        {
            TableCell cell = new TableCell();
            Paragraph paragraph = new Paragraph();
            Span span = new Span(text);
            paragraph.Inlines.Add(span);
            cell.Blocks.Add(paragraph);
            return cell;
        }

        /// <summary>
        /// Called by the banding dialog with the chosen sizes. It writes them to the working table
        /// style and relays out, because the preview table already uses that style.
        /// </summary>
        internal void TableStyleBandingDialogCallback(int columnBandSize, int rowBandSize)
        {
            this.styleDefinition.TableProperties.ColumnBandSize = columnBandSize;
            this.styleDefinition.TableProperties.RowBandSize = rowBandSize;
            this.radRichTextEditorPreview.UpdateEditorLayout();
        }

        /// <summary>
        /// Clears the owner set in ShowDialogInternal, so the form no longer refers to the owner's
        /// form after it closes.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            this.Owner = null;
            base.OnClosed(e);
        }

        /// <summary>
        /// Nothing is passed to the context, so the working copies are dropped. The level handler
        /// is removed so that the preview list does not stay subscribed.
        /// </summary>
        private void radButtonCancel_Click(object sender, EventArgs e)
        {
            this.numberingProperties1.ListLevelChanged -= this.ListLevelChanged;
            this.Close();
        }

        /// <summary>
        /// The stripped name becomes the internal Name and is used for the duplicate lookup, while
        /// the raw text becomes the display name. A duplicate is rejected only when creating;
        /// editing may keep its own name.
        /// </summary>
        private void radButtonOK_Click(object sender, EventArgs e)
        {
            string styleName = this.radTextBoxControlStyleName.Text;
            string stripped = TelerikUtils.StripString(styleName);

            StyleDefinition style = this.context.StyleCollection.GetValueOrNull(stripped, true);
            if (!this.isEdit && style != null)
            {
                RadMessageBox.Show(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_DuplicatedStyleName"), this.Text);
                return;
            }

            // An empty name shows a message and leaves the dialog open. A duplicate name returns
            // before this check.
            if (!string.IsNullOrEmpty(styleName))
            {
                if (this.listStyle == null)
                {
                    this.styleDefinition.Name = stripped;
                    this.styleDefinition.DisplayName = styleName;
                    StyleDefinition selectedBasedOn = null;
                    if (this.radDropDownListStyleBasedOn.SelectedItem != null)
                    {
                        selectedBasedOn = this.radDropDownListStyleBasedOn.SelectedItem.DataBoundItem as StyleDefinition;
                    }
                    // The based-on choice is applied again from the current selection, in case the
                    // handler did not run for it.
                    this.SetBasedOnToStyle(selectedBasedOn);
                    // Choosing the entry that stands for the style itself stores null. For
                    // example, a new "My Style" pointing to itself gets null rather than the
                    // entry's empty value. Any other entry stores that style's Name.
                    if (this.radDropDownListNextStyle.SelectedItem != null && 
                        this.radDropDownListNextStyle.SelectedItem.DataBoundItem.Equals(currentStylePair))
                    {
                        this.styleDefinition.NextStyleName = null;
                    }
                    else
                    {
                        this.styleDefinition.NextStyleName = (string)this.radDropDownListNextStyle.SelectedValue;
                    }

                    if (!this.isEdit)
                    {
                        this.context.AddStyleDefinition(this.styleDefinition);
                    }
                    else
                    {
                        this.context.EditStyleDefinition(this.styleDefinition);
                    }
                }
                else
                {
                    // Lists store the raw typed text as their style link, not the stripped form.
                    this.listStyle.StyleLink = styleName;
                    if (!this.isEdit)
                    {
                        this.context.AddListStyle(this.listStyle);
                    }
                    else
                    {
                        this.context.EditListStyle(this.listStyle);
                    }
                }
                // Unsubscribed before closing, as in Cancel.
                this.numberingProperties1.ListLevelChanged -= this.ListLevelChanged;
                this.Close();
            }
            else
            {
                RadMessageBox.Show(LocalizationManager.GetString("Documents_StyleFormattingPropertiesDialog_EmptyStyleName"), this.Text);
            }
        }

        /// <summary>
        /// Always stores the chosen base in BasedOnName. Only a user-driven change, which is not
        /// suspended, also pushes the working style back into the visible panel and relays out the
        /// preview.
        /// </summary>
        void radDropDownListStyleBasedOn_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
        {
            StyleDefinition selectedBasedOn = null;
            if (this.radDropDownListStyleBasedOn.SelectedItem != null)
            {
                selectedBasedOn = this.radDropDownListStyleBasedOn.SelectedItem.DataBoundItem as StyleDefinition;
            }
            this.SetBasedOnToStyle(selectedBasedOn);

            // Update the preview of the style definition only if this method is not called when the selected style type changes.
            if (!this.suspendBasedOnChanged)
            {
                // The panels are refreshed only for a real selection and a known type.
                if (selectedBasedOn != null && this.radDropDownListStyleType.SelectedItem != null)
                {
                    EditableStyleType editableStyleType = ((StyleTypeToStringMapping)this.radDropDownListStyleType.SelectedItem.DataBoundItem).Value;
                    switch (editableStyleType)
                    {
                        case EditableStyleType.Character:
                            this.characterProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                            break;
                        case EditableStyleType.Paragraph:
                        case EditableStyleType.Linked:
                            this.paragraphProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                            break;
                        case EditableStyleType.Table:
                            this.tableProperties1.SetCurrentStyleDefinition(this.styleDefinition);
                            break;
                        case EditableStyleType.Numbering:
                            // For lists, the same list style is set on the list panel again.
                            this.numberingProperties1.SetCurrentListStyle(this.listStyle, this.context.GetShowInsertSymbolDialogAction(), this.context.Owner);
                            break;
                        default:
                            break;
                    }
                }
                // Relayout shows the style with its new base, because the preview already holds
                // the working style object.
                this.radRichTextEditorPreview.UpdateEditorLayout();
            }
        }

        void radDropDownListStyleType_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
        {
            this.ProcessChangedSelectionOfradDropDownListStyleType();
        }

        /// <summary>
        /// Writes the check box state into the current working style. A style created later by a
        /// type switch keeps the value from its factory until the box is toggled again.
        /// </summary>
        void radCheckBoxAddToQuickStyleList_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            this.styleDefinition.IsPrimary = this.radCheckBoxAddToQuickStyleList.IsChecked;
        }

        /// <summary>
        /// Updates the label of the self entry in the next-style list as the user types the name.
        /// Nothing happens when there is no such entry.
        /// </summary>
        void radTextBoxControlStyleName_TextChanged(object sender, EventArgs e)
        {
            if (this.currentStylePair != null)
            {
                this.currentStylePair.First = this.radTextBoxControlStyleName.Text;
            }
        }

        private void bandingItem_Click(object sender, EventArgs e)
        {
            this.ShowTableStyleBandingDialog();
        }

        /// <summary>
        /// Disposes the designer component container when it was set, then lets the base form
        /// dispose its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer generated code

        /// <summary>
        /// Designer layout. The positions and sizes of the panels, preview and form set here are
        /// starting values that ProcessChangedSelectionOfradDropDownListStyleType overwrites for
        /// each type.
        /// </summary>
        void InitializeComponent()
        {
            this.radLabelProperties = new Telerik.WinControls.UI.RadLabel();
            this.radLabelName = new Telerik.WinControls.UI.RadLabel();
            this.radLabelStyleType = new Telerik.WinControls.UI.RadLabel();
            this.radLabelStyleBasedOn = new Telerik.WinControls.UI.RadLabel();
            this.radLabelNextStyle = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListStyleType = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListStyleBasedOn = new Telerik.WinControls.UI.RadDropDownList();
            this.radDropDownListNextStyle = new Telerik.WinControls.UI.RadDropDownList();
            this.radTextBoxControlStyleName = new Telerik.WinControls.UI.RadTextBoxControl();
            this.radLabelFormatting = new Telerik.WinControls.UI.RadLabel();
            this.radCheckBoxAddToQuickStyleList = new Telerik.WinControls.UI.RadCheckBox();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            this.radDropDownButtonFormat = new Telerik.WinControls.UI.RadDropDownButton();
            this.radRichTextEditorPreview = new Telerik.WinControls.UI.RadRichTextEditor();
            this.numberingProperties1 = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties.NumberingProperties();
            this.tableProperties1 = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties.TableProperties();
            this.characterProperties1 = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties.CharacterProperties();
            this.paragraphProperties1 = new Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties.ParagraphProperties();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelProperties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelStyleType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelStyleBasedOn)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelNextStyle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListStyleType)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListStyleBasedOn)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListNextStyle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlStyleName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelFormatting)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxAddToQuickStyleList)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownButtonFormat)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabelProperties
            // 
            this.radLabelProperties.Location = new System.Drawing.Point(11, 13);
            this.radLabelProperties.Name = "radLabelProperties";
            this.radLabelProperties.Size = new System.Drawing.Size(57, 18);
            this.radLabelProperties.TabIndex = 0;
            this.radLabelProperties.Text = "Properties";
            // 
            // radLabelName
            // 
            this.radLabelName.Location = new System.Drawing.Point(11, 35);
            this.radLabelName.Name = "radLabelName";
            this.radLabelName.Size = new System.Drawing.Size(39, 18);
            this.radLabelName.TabIndex = 0;
            this.radLabelName.Text = "Name:";
            // 
            // radLabelStyleType
            // 
            this.radLabelStyleType.Location = new System.Drawing.Point(11, 59);
            this.radLabelStyleType.Name = "radLabelStyleType";
            this.radLabelStyleType.Size = new System.Drawing.Size(58, 18);
            this.radLabelStyleType.TabIndex = 0;
            this.radLabelStyleType.Text = "Style type:";
            // 
            // radLabelStyleBasedOn
            // 
            this.radLabelStyleBasedOn.Location = new System.Drawing.Point(11, 85);
            this.radLabelStyleBasedOn.Name = "radLabelStyleBasedOn";
            this.radLabelStyleBasedOn.Size = new System.Drawing.Size(82, 18);
            this.radLabelStyleBasedOn.TabIndex = 0;
            this.radLabelStyleBasedOn.Text = "Style based on:";
            // 
            // radLabelNextStyle
            // 
            this.radLabelNextStyle.Location = new System.Drawing.Point(11, 111);
            this.radLabelNextStyle.Name = "radLabelNextStyle";
            this.radLabelNextStyle.Size = new System.Drawing.Size(149, 18);
            this.radLabelNextStyle.TabIndex = 0;
            this.radLabelNextStyle.Text = "Style the followin paragraph:";
            // 
            // radDropDownListStyleType
            // 
            this.radDropDownListStyleType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.radDropDownListStyleType.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListStyleType.Location = new System.Drawing.Point(180, 59);
            this.radDropDownListStyleType.Name = "radDropDownListStyleType";
            this.radDropDownListStyleType.Size = new System.Drawing.Size(450, 20);
            this.radDropDownListStyleType.TabIndex = 1;
            this.radDropDownListStyleType.Text = "radDropDownList1";
            // 
            // radDropDownListStyleBasedOn
            // 
            this.radDropDownListStyleBasedOn.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.radDropDownListStyleBasedOn.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListStyleBasedOn.Location = new System.Drawing.Point(180, 85);
            this.radDropDownListStyleBasedOn.Name = "radDropDownListStyleBasedOn";
            this.radDropDownListStyleBasedOn.Size = new System.Drawing.Size(450, 20);
            this.radDropDownListStyleBasedOn.TabIndex = 1;
            this.radDropDownListStyleBasedOn.Text = "radDropDownList1";
            // 
            // radDropDownListNextStyle
            // 
            this.radDropDownListNextStyle.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.radDropDownListNextStyle.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListNextStyle.Location = new System.Drawing.Point(180, 111);
            this.radDropDownListNextStyle.Name = "radDropDownListNextStyle";
            this.radDropDownListNextStyle.Size = new System.Drawing.Size(450, 20);
            this.radDropDownListNextStyle.TabIndex = 1;
            this.radDropDownListNextStyle.Text = "radDropDownList1";
            // 
            // radTextBoxControlStyleName
            // 
            this.radTextBoxControlStyleName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.radTextBoxControlStyleName.Location = new System.Drawing.Point(180, 33);
            this.radTextBoxControlStyleName.Name = "radTextBoxControlStyleName";
            this.radTextBoxControlStyleName.Size = new System.Drawing.Size(450, 20);
            this.radTextBoxControlStyleName.TabIndex = 2;
            // 
            // radLabelFormatting
            // 
            this.radLabelFormatting.Location = new System.Drawing.Point(11, 135);
            this.radLabelFormatting.Name = "radLabelFormatting";
            this.radLabelFormatting.Size = new System.Drawing.Size(61, 18);
            this.radLabelFormatting.TabIndex = 0;
            this.radLabelFormatting.Text = "Formatting";
            // 
            // radCheckBoxAddToQuickStyleList
            // 
            this.radCheckBoxAddToQuickStyleList.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.radCheckBoxAddToQuickStyleList.Location = new System.Drawing.Point(12, 750);
            this.radCheckBoxAddToQuickStyleList.Name = "radCheckBoxAddToQuickStyleList";
            this.radCheckBoxAddToQuickStyleList.Size = new System.Drawing.Size(130, 18);
            this.radCheckBoxAddToQuickStyleList.TabIndex = 7;
            this.radCheckBoxAddToQuickStyleList.Text = "Add to Quick Style list";
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.radButtonCancel.Location = new System.Drawing.Point(550, 780);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 22);
            this.radButtonCancel.TabIndex = 8;
            this.radButtonCancel.Text = "Cancel";
            // 
            // radButtonOK
            // 
            this.radButtonOK.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            this.radButtonOK.Location = new System.Drawing.Point(464, 780);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 22);
            this.radButtonOK.TabIndex = 8;
            this.radButtonOK.Text = "OK";
            // 
            // radDropDownButtonFormat
            // 
            this.radDropDownButtonFormat.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.radDropDownButtonFormat.Location = new System.Drawing.Point(12, 780);
            this.radDropDownButtonFormat.Name = "radDropDownButtonFormat";
            this.radDropDownButtonFormat.Size = new System.Drawing.Size(80, 22);
            this.radDropDownButtonFormat.TabIndex = 9;
            this.radDropDownButtonFormat.Text = "Format";
            // 
            // radRichTextEditorPreview
            // 
            this.radRichTextEditorPreview.Location = new System.Drawing.Point(13, 473);
            this.radRichTextEditorPreview.Name = "radRichTextEditorPreview";
            this.radRichTextEditorPreview.Size = new System.Drawing.Size(617, 270);
            this.radRichTextEditorPreview.TabIndex = 10;
            this.radRichTextEditorPreview.Text = "radRichTextEditor1";
            // 
            // numberingProperties1
            // 
            this.numberingProperties1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.numberingProperties1.Location = new System.Drawing.Point(10, 384);
            this.numberingProperties1.Name = "numberingProperties1";
            this.numberingProperties1.Size = new System.Drawing.Size(618, 88);
            this.numberingProperties1.StyleDefinition = null;
            this.numberingProperties1.TabIndex = 6;
            // 
            // tableProperties1
            // 
            this.tableProperties1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.tableProperties1.Location = new System.Drawing.Point(10, 291);
            this.tableProperties1.Name = "tableProperties1";
            this.tableProperties1.Size = new System.Drawing.Size(623, 87);
            this.tableProperties1.TabIndex = 5;
            // 
            // characterProperties1
            // 
            this.characterProperties1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.characterProperties1.Location = new System.Drawing.Point(10, 225);
            this.characterProperties1.Name = "characterProperties1";
            this.characterProperties1.Size = new System.Drawing.Size(620, 60);
            this.characterProperties1.StyleDefinition = null;
            this.characterProperties1.TabIndex = 4;
            // 
            // paragraphProperties1
            // 
            this.paragraphProperties1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.paragraphProperties1.Location = new System.Drawing.Point(10, 159);
            this.paragraphProperties1.Name = "paragraphProperties1";
            this.paragraphProperties1.Size = new System.Drawing.Size(620, 60);
            this.paragraphProperties1.StyleDefinition = null;
            this.paragraphProperties1.TabIndex = 3;
            // 
            // StyleFormattingPropertiesDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(642, 814);
            this.Controls.Add(this.radRichTextEditorPreview);
            this.Controls.Add(this.radDropDownButtonFormat);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radCheckBoxAddToQuickStyleList);
            this.Controls.Add(this.numberingProperties1);
            this.Controls.Add(this.tableProperties1);
            this.Controls.Add(this.characterProperties1);
            this.Controls.Add(this.paragraphProperties1);
            this.Controls.Add(this.radTextBoxControlStyleName);
            this.Controls.Add(this.radDropDownListNextStyle);
            this.Controls.Add(this.radDropDownListStyleBasedOn);
            this.Controls.Add(this.radDropDownListStyleType);
            this.Controls.Add(this.radLabelNextStyle);
            this.Controls.Add(this.radLabelStyleBasedOn);
            this.Controls.Add(this.radLabelStyleType);
            this.Controls.Add(this.radLabelName);
            this.Controls.Add(this.radLabelFormatting);
            this.Controls.Add(this.radLabelProperties);
            this.Name = "StyleFormattingPropertiesDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "StyleFormattingPropertiesDialog";
            ((System.ComponentModel.ISupportInitialize)(this.radLabelProperties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelStyleType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelStyleBasedOn)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelNextStyle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListStyleType)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListStyleBasedOn)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListNextStyle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxControlStyleName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelFormatting)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxAddToQuickStyleList)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownButtonFormat)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditorPreview)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion        

        System.ComponentModel.IContainer components = null;
        RadLabel radLabelProperties;
        RadLabel radLabelName;
        RadLabel radLabelStyleType;
        RadLabel radLabelStyleBasedOn;
        RadLabel radLabelNextStyle;
        RadDropDownList radDropDownListStyleType;
        RadDropDownList radDropDownListStyleBasedOn;
        RadDropDownList radDropDownListNextStyle;
        RadTextBoxControl radTextBoxControlStyleName;
        RadLabel radLabelFormatting;
        /// <summary>
        /// The paragraph and character panels share one screen location. Only the one matching the
        /// chosen type is made visible.
        /// </summary>
        StyleFormattingProperties.ParagraphProperties paragraphProperties1;
        CharacterProperties characterProperties1;
        StyleFormattingProperties.TableProperties tableProperties1;
        NumberingProperties numberingProperties1;
        RadCheckBox radCheckBoxAddToQuickStyleList;
        RadButton radButtonCancel;
        RadButton radButtonOK;
        RadDropDownButton radDropDownButtonFormat;
        RadRichTextEditor radRichTextEditorPreview;
    }
}
