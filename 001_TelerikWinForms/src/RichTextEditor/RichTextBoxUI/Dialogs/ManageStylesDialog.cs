/*
 * Shows a modeless window that lists the style definitions of the owner editor's document, keeps
 * the list selection in step with the caret, and hands the new, modify, delete and apply actions
 * to callbacks in a ManageStylesDialogContext. The constructor builds a read-only snapshot editor
 * holding a one-line sample document. ShowInternal passes that editor to ObservableStyleCollection
 * with the owner document, binds the list, and hooks the caret and document-change events. The
 * handlers read context without null checks, so they depend on ShowInternal having run. Closing
 * only hides the form and detaches handlers, so the same instance can be shown again with
 * Show(context).
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Styles;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public partial class ManageStylesDialog : Telerik.WinControls.UI.RadForm, Telerik.WinForms.Documents.UI.Extensibility.IManageStylesDialog
    {
        /// <summary>
        /// Snapshot size handed to ObservableStyleCollection together with the snapshot editor.
        /// </summary>
        private static readonly int snapshotWidth = 180;
        private static readonly int snapshotHeight = 60;

        /// <summary>
        /// Assigned by ShowInternal and cleared by CloseDialog; null means the dialog is not
        /// attached to an editor.
        /// </summary>
        private ManageStylesDialogContext context;
        /// <summary>
        /// A new collection is created on every ShowInternal and bound as the list's DataSource;
        /// CloseDialog calls DetachEvents on it.
        /// </summary>
        private ObservableStyleCollection observableStyleCollection;
      /// <summary>
        /// Initializes a new instance of the <see cref="ManageStylesDialog"/> class.
        /// </summary>
        public ManageStylesDialog()
        {
            this.InitializeComponent();

            // Makes the snapshot editor inert: no mouse input, selection, context menu, spell
            // checking, scroll bars, border or margin, and non-wrapping flow layout, so content
            // sits on one line from the top-left corner.
            this.snapshotRichTextBox.RichTextBoxElement.ShouldHandleMouseInput = false;
            this.snapshotRichTextBox.RichTextBoxElement.BorderThickness = new System.Windows.Forms.Padding(0);
            this.snapshotRichTextBox.RichTextBoxElement.Background = System.Drawing.Brushes.White;
            this.snapshotRichTextBox.RichTextBoxElement.BackColor = System.Drawing.Color.Transparent;
            this.snapshotRichTextBox.RichTextBoxElement.HorizontalAlignment = Telerik.WinControls.RichTextEditor.UI.HorizontalAlignment.Left;
            this.snapshotRichTextBox.RichTextBoxElement.VerticalAlignment = Telerik.WinControls.RichTextEditor.UI.VerticalAlignment.Top;
            this.snapshotRichTextBox.RichTextBoxElement.IsContextMenuEnabled = false;
            this.snapshotRichTextBox.RichTextBoxElement.IsReadOnly = true;
            this.snapshotRichTextBox.RichTextBoxElement.IsSelectionEnabled = false;
            this.snapshotRichTextBox.RichTextBoxElement.IsSpellCheckingEnabled = false;
            this.snapshotRichTextBox.RichTextBoxElement.VerticalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
            this.snapshotRichTextBox.RichTextBoxElement.HorizontalScrollBarVisibility = Telerik.WinControls.RichTextEditor.UI.ScrollBarVisibility.Hidden;
            this.snapshotRichTextBox.RichTextBoxElement.LayoutMode = Documents.Model.DocumentLayoutMode.FlowNoWrap;
            this.snapshotRichTextBox.RichTextBoxElement.Margin = new System.Windows.Forms.Padding(0);

            // Builds the sample document: one section holding one paragraph with a single span,
            // with paragraph spacing and indents zeroed and alignment left.
            RadDocument document = new RadDocument();

            Section section = new Section();

            Paragraph paragraph = new Paragraph();

            Span span = new Span("AaBbCcDd");
            paragraph.Children.Add(span);

            paragraph.SpacingAfter = 0;
            paragraph.SpacingBefore = 0;
            paragraph.LineSpacingType = LineSpacingType.Auto;
            paragraph.LineSpacing = 1;
            paragraph.LeftIndent = 0;
            paragraph.RightIndent = 0;
            paragraph.HangingIndent = 0;
            paragraph.TextAlignment = Telerik.WinForms.Documents.Layout.RadTextAlignment.Left;

            section.Children.Add(paragraph);
            document.Sections.Add(section);

            this.snapshotRichTextBox.Document = document;

            // Document-level defaults are zeroed after the document is assigned, because these
            // settings belong to the editor's Document instance.
            this.snapshotRichTextBox.RichTextBoxElement.Document.CaretPosition.MoveToFirstPositionInDocument();

            this.snapshotRichTextBox.RichTextBoxElement.Document.FlowModePadding = new Telerik.WinForms.Documents.Layout.Padding(0);
            this.snapshotRichTextBox.RichTextBoxElement.Document.ParagraphDefaultSpacingBefore = 0;
            this.snapshotRichTextBox.RichTextBoxElement.Document.ParagraphDefaultSpacingAfter = 0;
            this.snapshotRichTextBox.RichTextBoxElement.Document.LineSpacing = 1.15;
            this.snapshotRichTextBox.RichTextBoxElement.Document.LineSpacingType = LineSpacingType.Auto;

            // Repeats the zeroing for every paragraph in the assigned document and also clears
            // FirstLineIndent, which the paragraph setup above leaves unset.
            foreach (Paragraph p in this.snapshotRichTextBox.Document.EnumerateChildrenOfType<Paragraph>())
            {
                p.SpacingAfter = 0;
                p.SpacingBefore = 0;
                p.FirstLineIndent = 0;
                p.LeftIndent = 0;
            }

            // Updates layout and measures with unbounded size so the snapshot editor has a
            // laid-out document before ShowInternal passes it on.
            this.snapshotRichTextBox.UpdateEditorLayout();
            this.snapshotRichTextBox.RichTextBoxElement.Measure(new System.Drawing.SizeF(float.PositiveInfinity, float.PositiveInfinity));

            // The list view raises ModifyClicked and DeleteClicked with the visual item as sender;
            // the handlers cast the sender to StyleListViewVisualItem.
            this.radListViewStyleDefinitions.VisualItemCreating += this.radListViewStyleDefinitions_VisualItemCreating;
            this.radListViewStyleDefinitions.ModifyClicked += this.radListViewStyleDefinitions_ModifyClicked;
            this.radListViewStyleDefinitions.DeleteClicked += this.radListViewStyleDefinitions_DeleteClicked;

            this.radListViewStyleDefinitions.ToolTipTextNeeded += this.radListViewStyleDefinitions_ToolTipTextNeeded;
            this.LocalizeStrings();
        }

        /// <summary>
        /// Called at the end of the constructor; override it to supply other texts.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_ManageStylesDialog_Header");
            this.radCheckBoxShowPreview.Text = LocalizationManager.GetString("Documents_ManageStylesDialog_ShowPreview");
            this.radButtonNew.Text = LocalizationManager.GetString("Documents_ManageStylesDialog_NewStyle");
        }

        /// <summary>
        /// The sender may be the visual item itself or one of its child elements, so the handler
        /// walks up with FindAncestor. It sets no tooltip when no bound data is found and assumes
        /// any bound item is a StyleData.
        /// </summary>
        private void radListViewStyleDefinitions_ToolTipTextNeeded(object sender, ToolTipTextNeededEventArgs e)
        {
            RadElement element = sender as RadElement;
            if (element == null)
            {
                return;
            }

            StyleListViewVisualItem item = element as StyleListViewVisualItem;
            if (item == null)
            {
                item = element.FindAncestor<StyleListViewVisualItem>();
            }

            if (item == null || item.Data == null || item.Data.DataBoundItem == null)
            {
                return;
            }
            e.ToolTipText = ((StyleData)item.Data.DataBoundItem).RealStyleDefinition.Description;
        }

        public void Show(ManageStylesDialogContext context)
        {
            this.ShowInternal(context);
        }
        /// <summary>
        /// If the owner has no document, the method returns without binding or showing, but context
        /// is already assigned. Otherwise it subscribes to the caret and document-change events and
        /// parents the dialog to the editor's form. It then creates and binds the collection, and
        /// from then on selection changes apply the chosen style through the callback.
        /// </summary>
        private void ShowInternal(Telerik.WinForms.Documents.UI.Extensibility.ManageStylesDialogContext context)
        {
            this.context = context;
            if (this.context.Owner.Document == null)
            {
                return;
            }

            this.radListViewStyleDefinitions.MultiSelect = true;
            this.radListViewStyleDefinitions.ShowCheckBoxes = false;

this.context.Owner.Document.CaretPosition.PositionChanged += this.CaretPosition_PositionChanged;
            this.context.Owner.DocumentChanged += this.Owner_DocumentChanged;

            // Copies the owner document's lists into the snapshot document.
            DocumentList.CopyExactLists(this.context.Owner.Document, this.snapshotRichTextBox.Document);

            this.Owner = context.Owner.ElementTree.Control.FindForm();

            this.observableStyleCollection = new ObservableStyleCollection(
                this.context.Owner.Document,
                this.snapshotRichTextBox,
                snapshotWidth,
                snapshotHeight,
                true,
                false);

            // Names of StyleData properties used for display text and value.
            this.radListViewStyleDefinitions.DisplayMember = "DisplayName";
            this.radListViewStyleDefinitions.ValueMember = "Name";
            this.radListViewStyleDefinitions.DataSource = this.observableStyleCollection;
            this.radListViewStyleDefinitions.SelectedIndexChanged += new EventHandler(this.radListViewStyleDefinitions_SelectedIndexChanged);

            this.Show();
        }

        /// <summary>
        /// Clears the selection, then walks from the inline at the caret up through its parents,
        /// assigning SelectedItem for each listed item whose style name matches. Example: caret in
        /// a span styled "Strong" inside a paragraph styled "Heading1" assigns Strong first, then
        /// Heading1, the outermost match.
        /// </summary>
        private void UpdateSelectedItems()
        {
            DocumentPosition pos = this.context.Owner.Document.CaretPosition;
            DocumentElement currentInline = pos.GetCurrentInline();
            this.radListViewStyleDefinitions.SelectedItems.Clear();

            while (currentInline != null)
            {
                if (currentInline.Style != null)
                {
                    foreach (ListViewDataItem item in this.radListViewStyleDefinitions.Items)
                    {
                        StyleData styleData = item.DataBoundItem as StyleData;
                        if (styleData != null && styleData.RealStyleDefinition.Name == currentInline.Style.Name)
                        {
                            this.radListViewStyleDefinitions.SelectedItem = item;
                        }
                    }
                }
                currentInline = currentInline.Parent;
            }
        }

        private void CloseDialog()
        {
            // A dialog closed before (hidden) has nothing left to detach; closing it again, as the
            // closing of every form on exit does, only keeps it hidden.
            if (this.context == null)
            {
                return;
            }

            // Handlers are removed while context is still set, since removing them needs
            // context.Owner.
            this.context.Owner.DocumentChanged -= this.Owner_DocumentChanged;
            this.context.Owner.Document.CaretPosition.PositionChanged -= this.CaretPosition_PositionChanged;

            this.observableStyleCollection.DetachEvents();
            this.context = null;
            this.Owner = null;
            this.Hide();
        }

        /// <summary>
        /// Calls the base first so Closing subscribers still run, then cancels every close so the
        /// form is never disposed here, only hidden through CloseDialog.
        /// </summary>
        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            base.OnClosing(e);

            e.Cancel = true;
            this.CloseDialog();
        }

        /// <summary>
        /// The deletion is done by the context callback; the dialog passes only the listed style
        /// definition.
        /// </summary>
        private void radListViewStyleDefinitions_DeleteClicked(object sender, EventArgs e)
        {
            StyleListViewVisualItem editor = (StyleListViewVisualItem)sender;
            StyleData item = editor.Data.DataBoundItem as StyleData;

            this.context.DeleteStyleDefinitionCallback(item.RealStyleDefinition);
        }

        /// <summary>
        /// A built-in style that is not yet in the document's repository is registered first, and
        /// the repository's instance is then passed to the callback. Example: an unused built-in
        /// style is registered, so the definition being edited is the one stored in the document.
        /// </summary>
        private void radListViewStyleDefinitions_ModifyClicked(object sender, EventArgs e)
        {
            StyleListViewVisualItem editor = (StyleListViewVisualItem)sender;
            StyleData item = editor.Data.DataBoundItem as StyleData;

            StyleDefinition editedStyle = item.RealStyleDefinition;

            if (Telerik.WinForms.Documents.Model.Styles.BuiltInStyles.IsBuiltInStyle(item.RealStyleDefinition.Name) &&
                this.context.Owner.Document.StyleRepository.GetValueOrNull(item.RealStyleDefinition.Name, false) == null)
            {
                this.context.Owner.Document.StyleRepository.EnsureBuiltInStyleRegistered(item.RealStyleDefinition.Name);
                editedStyle = this.context.Owner.Document.StyleRepository[item.RealStyleDefinition.Name];
            }

            this.context.EditStyleDefinitionCallback(editedStyle);
        }

        /// <summary>
        /// With MultiSelect on, only SelectedItem is read, and its style name is applied through
        /// the callback.
        /// </summary>
        private void radListViewStyleDefinitions_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListViewDataItem item = this.radListViewStyleDefinitions.SelectedItem;
            if (item == null || item.DataBoundItem == null)
            {
                return;
            }

            StyleData styleData = item.DataBoundItem as StyleData;
            this.context.ChangeDocumentElementStyleNameCallback(styleData.RealStyleDefinition.Name);
        }

        /// <summary>
        /// Replaces every visual item with a StyleListViewVisualItem, which the delete, modify and
        /// tooltip handlers rely on.
        /// </summary>
        private void radListViewStyleDefinitions_VisualItemCreating(
            object sender, ListViewVisualItemCreatingEventArgs e)
        {
            StyleListViewVisualItem visualItem = new StyleListViewVisualItem();
            e.VisualItem = visualItem;
        }

        /// <summary>
        /// A replaced document invalidates the bound collection and caret subscription, so the
        /// dialog closes.
        /// </summary>
        private void Owner_DocumentChanged(object sender, EventArgs e)
        {
            this.CloseDialog();
        }

        /// <summary>
        /// Keeps the list selection in step with the style at the caret.
        /// </summary>
        private void CaretPosition_PositionChanged(object sender, EventArgs e)
        {
            this.UpdateSelectedItems();
        }

        private void radButtonNew_Click(object sender, EventArgs e)
        {
            this.context.CreateNewStyleDefinitionCallback();
        }

        /// <summary>
        /// On shows details with 50-pixel-high items; any other state hides them at 20 pixels.
        /// SynchronizeVisualItems makes the visual items already created pick up the change.
        /// </summary>
        private void radCheckBoxShowPreview_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args)
        {
            if (args.ToggleState == Telerik.WinControls.Enumerations.ToggleState.On)
            {
                this.radListViewStyleDefinitions.ShowDetails = true;
                this.radListViewStyleDefinitions.ItemSize = new Size(0, 50);
            }
            else
            {
                this.radListViewStyleDefinitions.ShowDetails = false;
                this.radListViewStyleDefinitions.ItemSize = new Size(0, 20);
            }
            this.radListViewStyleDefinitions.ListViewElement.SynchronizeVisualItems();
        }



        
    }
}
