/*
 * Gathers one instance of each editor command into a single object, so callers reach them through
 * typed properties. The public constructor creates every command against one editor. The protected
 * constructor builds a merged set instead: it copies each command property from a first set, and
 * takes the fallback set's command wherever the first set holds null.
 * RichTextBoxCommandsTranslator uses that merged set to pair a sub-editor's commands with the main
 * editor's, and also keeps both source sets. InsertTextCommand and InsertTableRowBelowCommand each
 * hand their work to one editor call.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// The commands of one editor (RadRichTextBox.Commands): one instance of each, bound to the editor.
    /// Routed commands find a command here by its property name (name + "Command").
    /// </summary>
    public class RichTextBoxCommands
    {
        /// <summary>
        /// Takes each command from the first set, or from the fallback set where the first has
        /// none (used by RichTextBoxCommandsTranslator).
        /// </summary>
        protected RichTextBoxCommands(RichTextBoxCommands commands, RichTextBoxCommands fallbackCommands)
        {
            // Properties are read from typeof(RichTextBoxCommands), not GetType(), so only the
            // command properties declared on this class are copied. When
            // RichTextBoxCommandsTranslator calls this constructor, its own ActiveEditorCommands
            // and MainEditorCommands are not in this list; its constructor assigns them after this
            // loop. GetProperties returns public properties only, which covers the command
            // properties because their getters are public.
            foreach (System.Reflection.PropertyInfo property in typeof(RichTextBoxCommands).GetProperties())
            {
                // Indexers are skipped because GetValue with a null index array cannot read them,
                // and get-only properties are skipped because they have nothing to set. CanWrite
                // is true for the command properties even though their setters are private, and
                // reflection can call a private setter, so each of them passes this test.
                if (property.GetIndexParameters().Length == 0 && property.CanWrite)
                {
                    // Example: if the first set holds null for CopyCommand, the fallback set's
                    // CopyCommand is stored; if both hold one, the first set's wins. Only
                    // references are copied, so this object and its source sets share the same
                    // command instances and any state they keep, such as a toggle command's last
                    // reported state. Both sets must be non-null, since reading an instance
                    // property from a null target throws TargetException.
                    property.SetValue(this, property.GetValue(commands, null) ?? property.GetValue(fallbackCommands, null), null);
                }
            }
        }

        /// <summary>
        /// Binds every command to the given editor. Each command property declared below needs an
        /// assignment here. A property left out stays null, and a RichTextBoxCommandsTranslator
        /// built with this set as its first argument would then use the fallback set's command for
        /// it.
        /// </summary>
        public RichTextBoxCommands(RadRichTextBox editor)
        {
            this.AcceptRevisionCommand = new AcceptRevisionCommand(editor);
            this.ChangeFontFamilyCommand = new ChangeFontFamilyCommand(editor);
            this.ChangeFontForeColorCommand = new ChangeFontForeColorCommand(editor);
            this.ChangeFontHighlightColorCommand = new ChangeFontHighlightColorCommand(editor);
            this.ChangeFontSizeCommand = new ChangeFontSizeCommand(editor);
            this.ChangeImageWrappingStyleCommand = new ChangeImageWrappingStyleCommand(editor);
            this.ChangeStyleNameCommand = new ChangeStyleNameCommand(editor);
            this.ChangeTableColumnsLayoutModeCommand = new ChangeTableColumnsLayoutModeCommand(editor);
            this.ChangeTextAlignmentCommand = new ChangeTextAlignmentCommand(editor);
            this.ContinueNumberingCommand = new ContinueNumberingCommand(editor);
            this.ConvertImageToImageInlineCommand = new ConvertImageToImageInlineCommand(editor);
            this.CopyCommand = new CopyCommand(editor);
            this.CopyHyperlinkCommand = new CopyHyperlinkCommand(editor);
            this.CutCommand = new CutCommand(editor);
            this.DecrementFontSizeCommand = new DecrementFontSizeCommand(editor);
            this.DecrementParagraphLeftIndentCommand = new DecrementParagraphLeftIndentCommand(editor);
            this.DecrementParagraphListLevelCommand = new DecrementParagraphListLevelCommand(editor);
            this.DeleteCodeBlockCommand = new DeleteCodeBlockCommand(editor);
            this.DeleteTableColumnCommand = new DeleteTableColumnCommand(editor);
            this.DeleteTableCommand = new DeleteTableCommand(editor);
            this.DeleteTableRowCommand = new DeleteTableRowCommand(editor);
            this.EditFooterCommand = new EditFooterCommand(editor);
            this.EditHeaderCommand = new EditHeaderCommand(editor);
            this.IncrementFontSizeCommand = new IncrementFontSizeCommand(editor);
            this.IncrementParagraphLeftIndentCommand = new IncrementParagraphLeftIndentCommand(editor);
            this.InsertTableColumnToTheLeftCommand = new InsertTableColumnToTheLeftCommand(editor);
            this.InsertTableColumnToTheRightCommand = new InsertTableColumnToTheRightCommand(editor);
            this.InsertTableRowAboveCommand = new InsertTableRowAboveCommand(editor);
            this.InsertTableRowBelowCommand = new InsertTableRowBelowCommand(editor);
            this.InsertTextCommand = new InsertTextCommand(editor);
            this.MergeTableCellsCommand = new MergeTableCellsCommand(editor);
            this.MoveSelectionCommand = new MoveSelectionCommand(editor);
            this.OpenHyperlinkCommand = new OpenHyperlinkCommand(editor);
            this.PasteCommand = new PasteCommand(editor);
            this.RejectRevisionCommand = new RejectRevisionCommand(editor);
            this.RemoveHyperlinkCommand = new RemoveHyperlinkCommand(editor);
            this.RestartNumberingCommand = new RestartNumberingCommand(editor);
            this.SelectHyperlinkCommand = new SelectHyperlinkCommand(editor);
            this.SelectTableCellCommand = new SelectTableCellCommand(editor);
            this.SelectTableColumnCommand = new SelectTableColumnCommand(editor);
            this.SelectTableCommand = new SelectTableCommand(editor);
            this.SelectTableRowCommand = new SelectTableRowCommand(editor);
            this.ShowCodeFormattingDialogCommand = new ShowCodeFormattingDialogCommand(editor);
            this.ShowFloatingBlockPropertiesDialogCommand = new ShowFloatingBlockPropertiesDialogCommand(editor);
            this.ShowFontPropertiesDialogCommand = new ShowFontPropertiesDialogCommand(editor);
            this.ShowInsertCaptionDialogCommand = new ShowInsertCaptionDialogCommand(editor);
            this.ShowInsertHyperlinkDialogCommand = new ShowInsertHyperlinkDialogCommand(editor);
            this.ShowParagraphPropertiesDialogCommand = new ShowParagraphPropertiesDialogCommand(editor);
            this.ShowSetNumberingValueDialogCommand = new ShowSetNumberingValueDialogCommand(editor);
            this.ShowSpellCheckingDialogCommand = new ShowSpellCheckingDialogCommand(editor);
            this.ShowTableBordersDialogCommand = new ShowTableBordersDialogCommand(editor);
            this.ShowTablePropertiesDialogCommand = new ShowTablePropertiesDialogCommand(editor);
            this.TableCellContentAlignmentCommand = new TableCellContentAlignmentCommand(editor);
            this.ToggleBoldCommand = new ToggleBoldCommand(editor);
            this.ToggleBulletsCommand = new ToggleBulletsCommand(editor);
            this.ToggleFieldDisplayModeCommand = new ToggleFieldDisplayModeCommand(editor);
            this.ToggleItalicCommand = new ToggleItalicCommand(editor);
            this.ToggleNumberedCommand = new ToggleNumberedCommand(editor);
            this.ToggleUnderlineCommand = new ToggleUnderlineCommand(editor);
            this.UnmergeTableCellsCommand = new UnmergeTableCellsCommand(editor);
            this.UpdateFieldCommand = new UpdateFieldCommand(editor);
        }

        /// <summary>
        /// The setters are private, so a set's commands are fixed once a constructor has run:
        /// assigned directly by the editor constructor, or copied through reflection by the
        /// protected one.
        /// </summary>
        public AcceptRevisionCommand AcceptRevisionCommand { get; private set; }
        public ChangeFontFamilyCommand ChangeFontFamilyCommand { get; private set; }
        public ChangeFontForeColorCommand ChangeFontForeColorCommand { get; private set; }
        public ChangeFontHighlightColorCommand ChangeFontHighlightColorCommand { get; private set; }
        public ChangeFontSizeCommand ChangeFontSizeCommand { get; private set; }
        public ChangeImageWrappingStyleCommand ChangeImageWrappingStyleCommand { get; private set; }
        public ChangeStyleNameCommand ChangeStyleNameCommand { get; private set; }
        public ChangeTableColumnsLayoutModeCommand ChangeTableColumnsLayoutModeCommand { get; private set; }
        public ChangeTextAlignmentCommand ChangeTextAlignmentCommand { get; private set; }
        public ContinueNumberingCommand ContinueNumberingCommand { get; private set; }
        public ConvertImageToImageInlineCommand ConvertImageToImageInlineCommand { get; private set; }
        public CopyCommand CopyCommand { get; private set; }
        public CopyHyperlinkCommand CopyHyperlinkCommand { get; private set; }
        public CutCommand CutCommand { get; private set; }
        public DecrementFontSizeCommand DecrementFontSizeCommand { get; private set; }
        public DecrementParagraphLeftIndentCommand DecrementParagraphLeftIndentCommand { get; private set; }
        public DecrementParagraphListLevelCommand DecrementParagraphListLevelCommand { get; private set; }
        public DeleteCodeBlockCommand DeleteCodeBlockCommand { get; private set; }
        public DeleteTableColumnCommand DeleteTableColumnCommand { get; private set; }
        public DeleteTableCommand DeleteTableCommand { get; private set; }
        public DeleteTableRowCommand DeleteTableRowCommand { get; private set; }
        public EditFooterCommand EditFooterCommand { get; private set; }
        public EditHeaderCommand EditHeaderCommand { get; private set; }
        public IncrementFontSizeCommand IncrementFontSizeCommand { get; private set; }
        public IncrementParagraphLeftIndentCommand IncrementParagraphLeftIndentCommand { get; private set; }
        public InsertTableColumnToTheLeftCommand InsertTableColumnToTheLeftCommand { get; private set; }
        public InsertTableColumnToTheRightCommand InsertTableColumnToTheRightCommand { get; private set; }
        public InsertTableRowAboveCommand InsertTableRowAboveCommand { get; private set; }
        public InsertTableRowBelowCommand InsertTableRowBelowCommand { get; private set; }
        public InsertTextCommand InsertTextCommand { get; private set; }
        public MergeTableCellsCommand MergeTableCellsCommand { get; private set; }
        public MoveSelectionCommand MoveSelectionCommand { get; private set; }
        public OpenHyperlinkCommand OpenHyperlinkCommand { get; private set; }
        public PasteCommand PasteCommand { get; private set; }
        public RejectRevisionCommand RejectRevisionCommand { get; private set; }
        public RemoveHyperlinkCommand RemoveHyperlinkCommand { get; private set; }
        public RestartNumberingCommand RestartNumberingCommand { get; private set; }
        public SelectHyperlinkCommand SelectHyperlinkCommand { get; private set; }
        public SelectTableCellCommand SelectTableCellCommand { get; private set; }
        public SelectTableColumnCommand SelectTableColumnCommand { get; private set; }
        public SelectTableCommand SelectTableCommand { get; private set; }
        public SelectTableRowCommand SelectTableRowCommand { get; private set; }
        public ShowCodeFormattingDialogCommand ShowCodeFormattingDialogCommand { get; private set; }
        public ShowFloatingBlockPropertiesDialogCommand ShowFloatingBlockPropertiesDialogCommand { get; private set; }
        public ShowFontPropertiesDialogCommand ShowFontPropertiesDialogCommand { get; private set; }
        public ShowInsertCaptionDialogCommand ShowInsertCaptionDialogCommand { get; private set; }
        public ShowInsertHyperlinkDialogCommand ShowInsertHyperlinkDialogCommand { get; private set; }
        public ShowParagraphPropertiesDialogCommand ShowParagraphPropertiesDialogCommand { get; private set; }
        public ShowSetNumberingValueDialogCommand ShowSetNumberingValueDialogCommand { get; private set; }
        public ShowSpellCheckingDialogCommand ShowSpellCheckingDialogCommand { get; private set; }
        public ShowTableBordersDialogCommand ShowTableBordersDialogCommand { get; private set; }
        public ShowTablePropertiesDialogCommand ShowTablePropertiesDialogCommand { get; private set; }
        public TableCellContentAlignmentCommand TableCellContentAlignmentCommand { get; private set; }
        public ToggleBoldCommand ToggleBoldCommand { get; private set; }
        public ToggleBulletsCommand ToggleBulletsCommand { get; private set; }
        public ToggleFieldDisplayModeCommand ToggleFieldDisplayModeCommand { get; private set; }
        public ToggleItalicCommand ToggleItalicCommand { get; private set; }
        public ToggleNumberedCommand ToggleNumberedCommand { get; private set; }
        public ToggleUnderlineCommand ToggleUnderlineCommand { get; private set; }
        public UnmergeTableCellsCommand UnmergeTableCellsCommand { get; private set; }
        public UpdateFieldCommand UpdateFieldCommand { get; private set; }
    }

    /// <summary>Typing: inserts the text at the caret (RadRichTextBox raises CommandExecuting/Executed with it).</summary>
    public class InsertTextCommand : RichTextBoxCommandBase
    {
        public InsertTextCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// The parameter is the text to insert and is cast to string. Any other type throws
        /// InvalidCastException before the editor is called, while a null parameter passes the cast
        /// and reaches Insert as null.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.Insert((string)parameter);
        }
    }

    public class InsertTableRowBelowCommand : TableContextCommandBase
    {
        public InsertTableRowBelowCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// The parameter is not used, so where the new row goes is decided by the editor's
        /// InsertTableRowBelow from its own state.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.InsertTableRowBelow();
        }
    }

    /// <summary>
    /// The commands of the editor while a header, footer, note or comment editor is active: the
    /// active editor's commands, falling back to the main editor's.
    /// </summary>
    public class RichTextBoxCommandsTranslator : RichTextBoxCommands
    {
        /// <summary>
        /// The base constructor fills every command property first, preferring the active editor's
        /// command and taking the main editor's where the active one is null. The two sets are then
        /// kept, so callers can still reach either one directly.
        /// </summary>
        public RichTextBoxCommandsTranslator(RichTextBoxCommands activeEditorCommands, RichTextBoxCommands mainEditorCommands)
            : base(activeEditorCommands, mainEditorCommands)
        {
            this.ActiveEditorCommands = activeEditorCommands;
            this.MainEditorCommands = mainEditorCommands;
        }

        /// <summary>
        /// The set preferred in the merge; its non-null commands are the ones this object's command
        /// properties expose.
        /// </summary>
        public RichTextBoxCommands ActiveEditorCommands { get; private set; }

        /// <summary>
        /// The set that supplies each command the active editor's set leaves null.
        /// </summary>
        public RichTextBoxCommands MainEditorCommands { get; private set; }
    }
}
