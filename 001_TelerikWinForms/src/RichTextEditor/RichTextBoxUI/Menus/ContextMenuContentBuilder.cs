/*
 * Builds the right-click menu for a RadRichTextBox as an ordered collection of groups, chosen from
 * header/footer click state, the caret position, the selection and an optional misspelled word.
 * Construct is the entry point. A header or footer click, or a caret inside a fixed-structure
 * table, ends it early with a single group. Otherwise it appends spell-check, clipboard, image,
 * list, revision, table, field or hyperlink, and text groups in that order. Each virtual Create
 * method returns a new group whose items come from RichTextEditorContextMenuItemFactory, pairing a
 * localized label and resource icon with a command from RadRichTextBox.Commands. RadRichTextBox
 * must be assigned before Construct runs.
 */
using System.ComponentModel.Composition;
using System.Linq;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus;
using Properties = Telerik.WinControls.UI.Properties;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
	/// <summary>
	/// Class, resposible for constructing the context menu for <see cref="RadRichTextBox"/>
	/// </summary>
	public class ContextMenuContentBuilder : IContextMenuContentBuilder
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="ContextMenuContentBuilder"/> class.
		/// </summary>
		public ContextMenuContentBuilder()
		{
		}

		/// <summary>
		/// Gets or sets the associated <see cref="RadRichTextBox"/>
		/// </summary>
		public RadRichTextBox RadRichTextBox { get; set; }

		/// <summary>
		/// Gets or sets the misspelled word under the caret if any. This property is used
		/// for constructing of <see cref="SpellCheckerMenuBuilder"/>
		/// </summary>
		public WordInfo IncorrectWordInfo { get; set; }

		/// <summary>
		/// Constructs the context menu <see cref="ContextMenuGroup">groups</see>
		/// </summary>
		public virtual ContextMenuGroupCollection Construct()
		{
			// A new collection is built on every call, so groups from an earlier menu never carry
			// over.
			var groups = new ContextMenuGroupCollection();
			// The header/footer click state is reached through the presenter-container interface
			// rather than the public control surface.
			var commandsHost = this.RadRichTextBox as IDocumentEditorPresenterContainer;

			// Header is tested before footer, so the header wins if both flags are set. The flags
			// are cleared before returning so the next right-click is not treated as another
			// header click.
			if (commandsHost.HeaderFooterUIContext.IsHeaderLastRightClickSource)
			{
				// Resetting both flags here means a later right-click in the body goes through the
				// full path below.
				commandsHost.HeaderFooterUIContext.SetLastRightClickSource(false, false);
				groups.Add(this.CreateHeaderFooterCommands(true));
				return groups;
			}

			// Mirrors the header branch. The returned collection holds only the footer edit group
			// and none of the clipboard or text groups.
			if (commandsHost.HeaderFooterUIContext.IsFooterLastRightClickSource)
			{
				 commandsHost.HeaderFooterUIContext.SetLastRightClickSource(false, false);
				 groups.Add(this.CreateHeaderFooterCommands(false));
				 return groups;
			}

			// The table box is null when the caret is not in a table, so the table stays null and
			// the code-block check below fails.
			TableLayoutBox tableLayoutBox = this.RadRichTextBox.Document.CaretPosition.GetCurrentTableBox();
			Table table = null;

			if (tableLayoutBox != null)
			{
				table = tableLayoutBox.AssociatedTable;
			}

			// A table with fixed structure stands for a code block. Only the code-block group is
			// returned, so clipboard, table and text commands are hidden for it.
			if (this.RadRichTextBox.Document.CaretPosition.IsPositionInsideTable && table != null && table.HasFixedStructure)
			{
				groups.Add(this.CreateCodeBlockCommands());
				return groups;
			}

			// Suggestions are offered only when a misspelled word was supplied and the box is
			// editable. When present, this group is always first.
			if (this.IncorrectWordInfo != null && !this.RadRichTextBox.IsReadOnly)
			{
				// insert spellchecking suggestions
				groups.Add(this.CreateSpellCheckingSuggestions());
			}

			// Clipboard commands appear in every menu that reaches this point, whatever the caret
			// position.
			groups.Add(this.CreateClipboardCommands());

			// Image and floating-block groups are added or skipped together, on the same check.
			if (ImageContextCommandBase.CanExecuteImageContextCommand(this.RadRichTextBox.Document))
			{
				groups.Add(this.CreateImageCommands());
				groups.Add(this.CreateFloatingBlockCommands());
			}

			if (this.RadRichTextBox.Document != null)
			{
				// The list group needs a paragraph box at the caret that belongs to a list.
				// CreateListCommands relies on this check and does not repeat it.
				ParagraphLayoutBox paragraphLayoutBox = this.RadRichTextBox.Document.CaretPosition.GetCurrentParagraphBox();

				if (paragraphLayoutBox != null && paragraphLayoutBox.AssociatedParagraph.IsInList)
				{
					groups.Add(this.CreateListCommands());
				}
			}

			// Accept/Reject appear only when a revision exists at the current position.
			if (this.RadRichTextBox.Document != null && this.RadRichTextBox.Document.GetCurrentRevision() != null)
			{
				groups.Add(this.CreateTrackChangesCommands());
			}

			// Fixed-structure tables already returned above, so this branch covers only ordinary
			// tables.
			if (this.RadRichTextBox.Document.CaretPosition.IsPositionInsideTable)
			{
				groups.Add(this.CreateTableCommands());
			}

			// Records whether field commands were shown, so the hyperlink group is suppressed for
			// the same caret.
			bool fieldCommandsGroupAdded = false;
			// The inline at the caret feeds both the field decision and the hyperlink lookup
			// below.
			Inline inline = this.RadRichTextBox.Document.CaretPosition.GetCurrentInline();
			if (this.ShouldShowFieldCommands(inline))
			{
				groups.Add(this.CreateFieldCommands());
				fieldCommandsGroupAdded = true;
			}

			// A non-empty selection whose text is empty counts as no text selection. With such a
			// selection the hyperlink and text-edit groups are both left out.
			bool hasActiveTextSelection = !this.RadRichTextBox.Document.Selection.IsEmpty && !string.IsNullOrEmpty(this.RadRichTextBox.Document.Selection.GetSelectedText());

			// Hyperlink and text-edit groups appear when nothing is selected or the selection
			// contains text.
			if (this.RadRichTextBox.Document.Selection.IsEmpty || hasActiveTextSelection)
			{
				if (!fieldCommandsGroupAdded)
				{
					// The hyperlink variant is chosen by whether a HyperlinkRangeStart encloses
					// the caret inline. The null comparison turns that lookup into a bool.
					bool inHyperlink = null != this.GetFieldRangeStartBase<HyperlinkRangeStart>(inline);
					groups.Add(this.CreateHyperlinkCommands(inHyperlink));
				}

				groups.Add(this.CreateTextEditCommands());
			}

			return groups;
		}

		/// <summary>
		/// Decides whether field commands replace the hyperlink group. Any selection gives false
		/// and a caret in a table of contents gives true. Otherwise the decision rests on the
		/// fields enclosing the inline. None gives false. A lone hyperlink gives true only while it
		/// shows its code. Any other lone field gives true, and two or more nested fields give
		/// true. Example: a caret in a hyperlink in result mode has count 1, takes the hyperlink
		/// branch and returns false, so the hyperlink group is shown instead.
		/// </summary>
		private bool ShouldShowFieldCommands(Inline currentInline)
		{
			if (!this.RadRichTextBox.Document.Selection.IsEmpty)
			{
				return false;
			}

			// The table-of-contents check comes first, so such a caret gets field commands even
			// when no containing field range is found.
			if (currentInline.IsInsideToc(false))
			{
				return true;
			}

			// The enclosing field starts are materialized into a list so the count can be tested.
			// Reverse reverses the order in which the document returns them.
			var containingFields = currentInline.GetRootDocument().GetContainingAnnotationRanges<FieldRangeStart>(currentInline, true).Reverse().ToList();

			if (containingFields.Count == 0)
			{
				return false;
			}

			// Only the single-field case inspects the field type. With nested fields the method
			// returns true without looking at which fields they are.
			if (containingFields.Count == 1)
			{
				var field = containingFields.First();
				if (field.Field is HyperlinkField)
				{
					// A hyperlink in result mode returns false so the hyperlink commands are used.
					// Once toggled to code mode, field commands take over.
					return field.Field.DisplayMode == FieldDisplayMode.Code;
				}

				return true;
			}

			return true;
		}

		/// <summary>
		/// Constructs the image commands <see cref="ContextMenuGroup"/>. This method is called
		/// only if <see cref="ImageContextCommandBase.CanExecuteImageContextCommand"/> returns true.
		/// </summary>
		protected virtual ContextMenuGroup CreateImageCommands()
		{
			// The image group has a single item that opens the insert-caption dialog.
			var group = new ContextMenuGroup(ContextMenuGroupType.ImageCommands);

			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Image_InsertCaption"),
				Properties.Resources.InsertCaption16,
				this.RadRichTextBox.Commands.ShowInsertCaptionDialogCommand,
				null));
			return group;
		}

		/// <summary>
		/// Constructs the list command <see cref="ContextMenuGroup"/>. This method is called
		/// only if the caret is placed inside a list.
		/// </summary>
		protected virtual ContextMenuGroup CreateListCommands()
		{
			// The group is always returned, even empty, so a bulleted list still adds a
			// ListCommands group with no items.
			var group = new ContextMenuGroup(ContextMenuGroupType.ListCommands);

			// This assumes a current paragraph box exists. Construct adds this group only after
			// confirming one whose paragraph is in a list.
			Paragraph paragraph = this.RadRichTextBox.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;

			// The list is looked up through the document's list manager by the paragraph's list
			// id.
			DocumentList list = this.RadRichTextBox.Document.ListManager.GetDocumentListById(paragraph.ListId);

			// Numbering items make sense only for non-bulleted styles, so bulleted lists get none
			// of the three.
			if (list.ActualStyle != DefaultListStyles.Bulleted)
			{
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(
					LocalizationManager.GetString("Documents_ContextMenu_Lists_RestartAt"),
					Properties.Resources.RestartNumbering16,
					this.RadRichTextBox.Commands.RestartNumberingCommand,
					null));

				// Continue Numbering is offered only on the list's first paragraph. Restart and
				// Set Value appear on every paragraph of a numbered list.
				if (paragraph == list.FirstParagraph)
				{
					group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(
						LocalizationManager.GetString("Documents_ContextMenu_Lists_ContinueNumbering"),
						Properties.Resources.ContinueNumbering16,
						this.RadRichTextBox.Commands.ContinueNumberingCommand,
						null));
				}

				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(
					LocalizationManager.GetString("Documents_ContextMenu_Lists_SetNumberingValue"),
					Properties.Resources.SetNumberingValue16,
					this.RadRichTextBox.Commands.ShowSetNumberingValueDialogCommand,
					null));
			}

			return group;
		}


		/// <summary>
		/// Constructs the floating block command <see cref="ContextMenuGroup"/>. This method is called
		/// only if <see cref="ImageContextCommandBase.CanExecuteImageContextCommand"/> returns true.
		/// </summary>
		protected virtual ContextMenuGroup CreateFloatingBlockCommands()
		{
			// All wrapping options sit under one parent item, so the group contributes a single
			// top-level entry with a submenu.
			var group = new ContextMenuGroup(ContextMenuGroupType.FloatingBlockCommands);

			// The parent item gets a label and icon but no command. It only opens its submenu.
			var textWrappingCommandsItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_TextWrapping"), Properties.Resources.WrappingTextSquare16);
			// Converting to an inline image uses its own command. The wrapping items below all
			// share one command and differ only in the WrappingStyle passed as the parameter.
			textWrappingCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_InLineWithText"), Properties.Resources.WrappingTextInLineWithText16, this.RadRichTextBox.Commands.ConvertImageToImageInlineCommand, null));
			// Separators split the submenu into inline, square/top-and-bottom, behind/in-front,
			// and the layout dialog.
			textWrappingCommandsItem.Items.Add(new RadMenuSeparatorItem());
			textWrappingCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_Square"), Properties.Resources.WrappingTextSquare16, this.RadRichTextBox.Commands.ChangeImageWrappingStyleCommand, WrappingStyle.Square));
			textWrappingCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_TopAndBottom"), Properties.Resources.WrappingTextTopAndBottom16, this.RadRichTextBox.Commands.ChangeImageWrappingStyleCommand, WrappingStyle.TopAndBottom));
			textWrappingCommandsItem.Items.Add(new RadMenuSeparatorItem());
			textWrappingCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_BehindText"), Properties.Resources.WrappingTextBehindText16, this.RadRichTextBox.Commands.ChangeImageWrappingStyleCommand, WrappingStyle.BehindText));
			textWrappingCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_InFrontOfText"), Properties.Resources.WrappingTextInFrontOfText16, this.RadRichTextBox.Commands.ChangeImageWrappingStyleCommand, WrappingStyle.InFrontOfText));
			textWrappingCommandsItem.Items.Add(new RadMenuSeparatorItem());
			// The last entry opens the floating block properties dialog for settings beyond these
			// presets.
			textWrappingCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_FloatingBlock_MoreLayoutOptions"), Properties.Resources.WrappingTextMoreLayoutOptions16, this.RadRichTextBox.Commands.ShowFloatingBlockPropertiesDialogCommand, null));
			group.Add(textWrappingCommandsItem);

			return group;
		}

		/// <summary>
		/// Constructs the field command <see cref="ContextMenuGroup"/>. This method is called
		/// only if the caret is placed inside a field.
		/// </summary>
		protected virtual ContextMenuGroup CreateFieldCommands()
		{
			// Two items: update the field and toggle between code and result display. The toggle
			// item has no icon.
			var group = new ContextMenuGroup(ContextMenuGroupType.FieldCommands);


			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Field_UpdateField"), Properties.Resources.UpdateField16, this.RadRichTextBox.Commands.UpdateFieldCommand, null));
			// Toggling display mode also changes what ShouldShowFieldCommands decides for a lone
			// hyperlink the next time the menu opens.
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Field_ToggleFieldCodes"), null, this.RadRichTextBox.Commands.ToggleFieldDisplayModeCommand, null));

			return group;
		}

		/// <summary>
		/// Constructs the table command <see cref="ContextMenuGroup"/>. This method is called
		/// only if <see cref="Document.CaretPosition.IsPositionInsideTable"/> returns true.
		/// </summary>
		protected virtual ContextMenuGroup CreateTableCommands()
		{
			// Insert, delete, select, alignment and auto-fit are nested submenus. Merge, unmerge,
			// borders and table properties are top-level items in the same group.
			var group = new ContextMenuGroup(ContextMenuGroupType.TableCommands);

			// insert commands
			var insertTableCommandsItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_Insert"), Properties.Resources.InsertTable16);
			// Each insert item passes a null parameter. The command alone fixes the side or
			// direction.
			insertTableCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_InsertColumnToTheLeft"), Properties.Resources.InsertTableColumnToTheLeft16, this.RadRichTextBox.Commands.InsertTableColumnToTheLeftCommand, null));
			insertTableCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_InsertColumnToTheRight"), Properties.Resources.InsertTableColumnToTheRight16, this.RadRichTextBox.Commands.InsertTableColumnToTheRightCommand, null));
			insertTableCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_InsertRowAbove"), Properties.Resources.InsertTableRowAbove16, this.RadRichTextBox.Commands.InsertTableRowAboveCommand, null));
			insertTableCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_InsertRowBelow"), Properties.Resources.InsertTableRowBelow16, this.RadRichTextBox.Commands.InsertTableRowBelowCommand, null));
			group.Add(insertTableCommandsItem);

			// delete commands
			var deleteTableCommandItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_Delete"), null);
			// The delete submenu parent has no icon. Its children delete the row, the column or
			// the whole table.
			deleteTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_DeleteRow"), Properties.Resources.DeleteTableRow16, this.RadRichTextBox.Commands.DeleteTableRowCommand, null));
			deleteTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_DeleteColumn"), Properties.Resources.DeleteTableColumn16, this.RadRichTextBox.Commands.DeleteTableColumnCommand, null));
			deleteTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_DeleteTable"), Properties.Resources.DeleteTable16, this.RadRichTextBox.Commands.DeleteTableCommand, null));
			group.Add(deleteTableCommandItem);

			// select commands
			var selectTableCommandItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_Select"), null);
			// The selection commands grow from a single cell up to the whole table.
			selectTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_SelectCell"), Properties.Resources.SelectTableCell16, this.RadRichTextBox.Commands.SelectTableCellCommand, null));
			selectTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_SelectColumn"), Properties.Resources.SelectTableColumn16, this.RadRichTextBox.Commands.SelectTableColumnCommand, null));
			selectTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_SelectRow"), Properties.Resources.SelectTableRow16, this.RadRichTextBox.Commands.SelectTableRowCommand, null));
			selectTableCommandItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_SelectTable"), Properties.Resources.SelectTable16, this.RadRichTextBox.Commands.SelectTableCommand, null));
			group.Add(selectTableCommandItem);

			// other commands
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_MergeCells"), Properties.Resources.MergeTableCells16, this.RadRichTextBox.Commands.MergeTableCellsCommand, null));
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_UnmergeCells"), Properties.Resources.SplitTableCell16, this.RadRichTextBox.Commands.UnmergeTableCellsCommand, null));
			// The separator sets the borders dialog apart from merge and unmerge.
			group.Add(new RadMenuSeparatorItem());
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_TableBordersProperties"), Properties.Resources.TableBorders16, this.RadRichTextBox.Commands.ShowTableBordersDialogCommand, null));

			// alignment & auto fit commands
			var cellAlignmentCommandItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_CellAlignment"), null);
			// A new alignment picker is made for each menu. It is preselected only when the caret
			// paragraph is a direct child of a TableCell, otherwise its defaults stay.
			CellContentAlignmentMenuItem item = new CellContentAlignmentMenuItem();
			var paragraphLayoutBox = this.RadRichTextBox.Document.CaretPosition.GetCurrentParagraphBox();
			if (paragraphLayoutBox != null)
			{
				TableCell cell = paragraphLayoutBox.AssociatedParagraph.Parent as TableCell;
				if (cell != null)
				{
					// Horizontal alignment comes from the paragraph and vertical alignment from
					// the cell, since each is stored on a different element.
					item.SetSelected(paragraphLayoutBox.AssociatedParagraph.TextAlignment, cell.VerticalAlignment);
				}
			}
			// Picking a value runs the alignment command through the handler at the end of the
			// class. No command is bound to the item itself.
			item.AlignmentChanged += this.itemWithGrid_AlignmentChanged;
			cellAlignmentCommandItem.Items.Add(item);
			group.Add(cellAlignmentCommandItem);

			var changeColumnsLayoutModeCommandsItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_AutoFit"), null);
			// The layout mode is passed as the string "AutoFit" or "Fixed", and the shared command
			// reads it as its parameter.
			changeColumnsLayoutModeCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_AutoFitToWindow"), Properties.Resources.AutoFItToWindow16, this.RadRichTextBox.Commands.ChangeTableColumnsLayoutModeCommand, "AutoFit"));
			changeColumnsLayoutModeCommandsItem.Items.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_FixedColumnWidth"), Properties.Resources.FixedColumnWidth16, this.RadRichTextBox.Commands.ChangeTableColumnsLayoutModeCommand, "Fixed"));
			group.Add(changeColumnsLayoutModeCommandsItem);
			// Table properties is the last top-level entry and opens the full properties dialog.
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Table_TableProperties"), Properties.Resources.TableProperties16, this.RadRichTextBox.Commands.ShowTablePropertiesDialogCommand, null));

			return group;
		}
		
		/// <summary>
		/// Constructs the text commands <see cref="ContextMenuGroup"/>.
		/// </summary>
		protected virtual ContextMenuGroup CreateTextEditCommands()
		{
			// Font and paragraph dialog commands are the trailing group whenever nothing is
			// selected or the selection contains text.
			var group = new ContextMenuGroup(ContextMenuGroupType.TextEditCommands);
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Text_ShowFontPropertiesDialog"), Properties.Resources.FontProperties16, this.RadRichTextBox.Commands.ShowFontPropertiesDialogCommand, null));
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Text_ShowParagraphPropertiesDialog"), Properties.Resources.ParagraphProperties16, this.RadRichTextBox.Commands.ShowParagraphPropertiesDialogCommand, null));

			return group;
		}

		/// <summary>
		/// Constructs the hyperlink command <see cref="ContextMenuGroup"/>. 
		/// </summary>
		/// <param name="forExistingHyperlink">True to build the commands for an existing hyperlink</param>
		protected virtual ContextMenuGroup CreateHyperlinkCommands(bool forExistingHyperlink)
		{
			// An existing hyperlink gets edit, select, open, copy and remove. Otherwise only an
			// insert item appears.
			var group = new ContextMenuGroup(ContextMenuGroupType.HyperlinkCommands);

			if (forExistingHyperlink)
			{
				// Editing and inserting both use ShowInsertHyperlinkDialogCommand. Only the label
				// differs between the two cases.
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Hyperlink_ShowEditHyperlinkPropertiesDialog"), Properties.Resources.inserthyperlink16, this.RadRichTextBox.Commands.ShowInsertHyperlinkDialogCommand, null));
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Hyperlink_SelectHyperlink"), null, this.RadRichTextBox.Commands.SelectHyperlinkCommand, null));
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Hyperlink_OpenHyperlink"), null, this.RadRichTextBox.Commands.OpenHyperlinkCommand, null));
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Hyperlink_CopyHyperlink"), null, this.RadRichTextBox.Commands.CopyHyperlinkCommand, null));
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Hyperlink_RemoveHyperlink"), Properties.Resources.RemoveHyperlink16, this.RadRichTextBox.Commands.RemoveHyperlinkCommand, null));
			}
			else
			{
				// Without an enclosing hyperlink, a single item opens the same dialog, labelled as
				// an insert.
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Hyperlink_ShowHyperlinkPropertiesDialog"), Properties.Resources.inserthyperlink16, this.RadRichTextBox.Commands.ShowInsertHyperlinkDialogCommand, null));
			}

			return group;
		}

		/// <summary>
		/// Constructs the spellchecking suggestion <see cref="ContextMenuGroup"/>. 
		/// </summary>
		protected virtual ContextMenuGroup CreateSpellCheckingSuggestions()
		{
			// Building the suggestions is delegated to SpellCheckerMenuBuilder, which gets the box
			// and the misspelled word stored on this instance.
			SpellCheckerMenuBuilder builder = new SpellCheckerMenuBuilder(this.RadRichTextBox, this.IncorrectWordInfo);
			return builder.Construct();
		}

		/// <summary>
		/// Constructs the clipboard commands <see cref="ContextMenuGroup"/>. 
		/// </summary>
		protected virtual ContextMenuGroup CreateClipboardCommands()
		{
			// Cut, copy and paste are always listed together. Whether each can run is left to its
			// command.
			var group = new ContextMenuGroup(ContextMenuGroupType.ClipboardCommands);
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Clipboard_Cut"), Properties.Resources.cut16, this.RadRichTextBox.Commands.CutCommand, null));
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Clipboard_Copy"), Properties.Resources.copy16, this.RadRichTextBox.Commands.CopyCommand, null));
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_Clipboard_Paste"), Properties.Resources.paste16, this.RadRichTextBox.Commands.PasteCommand, null));

			return group;
		}

		/// <summary>
		/// Constructs the header/footer command <see cref="ContextMenuGroup"/>. 
		/// </summary>
		/// <param name="forHeader">True to build the commands for a header, false to build the commands for a footer.</param>
		protected virtual ContextMenuGroup CreateHeaderFooterCommands(bool forHeader)
		{
			// Exactly one item is added. forHeader picks between edit header and edit footer.
			var group = new ContextMenuGroup(ContextMenuGroupType.HeaderFooterCommands);

			if (forHeader)
			{
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_HeaderFooter_EditHeader"), Properties.Resources.EditHeader16, this.RadRichTextBox.Commands.EditHeaderCommand, null));
			}
			else
			{
				group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_HeaderFooter_EditFooter"), Properties.Resources.EditFooter16, this.RadRichTextBox.Commands.EditFooterCommand, null));
			}

			return group;
		}

		/// <summary>
		/// Constructs the track changes commands <see cref="ContextMenuGroup"/>. 
		/// </summary>
		protected virtual ContextMenuGroup CreateTrackChangesCommands()
		{
			// Accept and reject act on the revision that made Construct add this group.
			var group = new ContextMenuGroup(ContextMenuGroupType.TrackChangesCommands);
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_TrackChanges_Accept"), Properties.Resources.AcceptChange16, this.RadRichTextBox.Commands.AcceptRevisionCommand, null));
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_TrackChanges_Reject"), Properties.Resources.RejectChange16, this.RadRichTextBox.Commands.RejectRevisionCommand, null));

			return group;
		}

		/// <summary>
		/// Constructs the code block commands.
		/// </summary>
		protected virtual ContextMenuGroup CreateCodeBlockCommands()
		{
			// Used only for fixed-structure tables. Edit opens the code formatting dialog and
			// delete removes the block.
			var group = new ContextMenuGroup(ContextMenuGroupType.CodeBlockCommands);
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_CodeBlock_Edit"), Properties.Resources.CodeBlock16, this.RadRichTextBox.Commands.ShowCodeFormattingDialogCommand, null));
			group.Add(RichTextEditorContextMenuItemFactory.CreateMenuItem(LocalizationManager.GetString("Documents_ContextMenu_CodeBlock_Delete"), null, this.RadRichTextBox.Commands.DeleteCodeBlockCommand, null));

			return group;
		}

		/// <summary>
		/// Asks the inline's root document for the annotation ranges of type T that contain the
		/// inline and returns the last one it yields, or null when none do.
		/// </summary>
		private T GetFieldRangeStartBase<T>(Inline inline) where T : FieldRangeStartBase
		{
			return inline.GetRootDocument().GetContainingAnnotationRanges<T>(inline, true).Reverse().FirstOrDefault();
		}

		/// <summary>
		/// Reads both alignments from the item that raised the event and applies them with one
		/// command. It is subscribed only to CellContentAlignmentMenuItem instances.
		/// </summary>
		private void itemWithGrid_AlignmentChanged(object sender, System.EventArgs e)
		{
			CellContentAlignmentMenuItem item = sender as CellContentAlignmentMenuItem;
			// Both alignments go in one parameter, so horizontal and vertical are always applied
			// together.
			this.RadRichTextBox.Commands.TableCellContentAlignmentCommand.Execute(new TableCellContentAlignmentCommandParameter(item.HorizontalAlignment, item.VerticalAlignment));
		}
	}
}
