using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>Raises the list level of the paragraphs (Tab at the start of a list item).</summary>
    public class IncrementParagraphListLevelCommand : ChangeParagraphListLevelCommand
    {
        public IncrementParagraphListLevelCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.IncrementParagraphListLevel();
        }
    }

    /// <summary>
    /// Tab: in a table moves to the next cell (appending a row after the last one), at the start
    /// of a list item raises its level, at the start of a paragraph indents it, and otherwise
    /// inserts a tab character; the parameter (TabCommandBehaviors) limits which of these apply.
    /// </summary>
    public class TabForwardCommand : RichTextBoxCommandBase
    {
        public TabForwardCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            TabCommandBehaviors behavior;
            return this.AssociatedRichTextBox.AcceptsTab && TabCommandBehaviorsParser.TryParseCommandParameter(parameter, out behavior);
        }

        protected override void ExecuteOverride(object parameter)
        {
            TabCommandBehaviors behavior;
            if (!TabCommandBehaviorsParser.TryParseCommandParameter(parameter, out behavior))
            {
                return;
            }

            RadDocument document = this.AssociatedRichTextBox.Document;
            DocumentPosition caret = document.CaretPosition;
            if (behavior.HasFlag(TabCommandBehaviors.NavigateInTable) && caret.IsPositionInsideTable)
            {
                if (IsPositionInLastTableCell(caret))
                {
                    if (behavior.HasFlag(TabCommandBehaviors.AppendTableRow))
                    {
                        this.AssociatedRichTextBox.InsertTableRow();
                        MoveToNextCell(document);
                    }

                    return;
                }

                MoveToNextCell(document);
                return;
            }

            ParagraphLayoutBox paragraphBox = caret.GetCurrentParagraphBox();
            Paragraph paragraph = paragraphBox != null ? paragraphBox.AssociatedParagraph : null;
            bool atParagraphStart = paragraph != null && TableOfContentsField.IsAtParagraphStart(caret) && document.Selection.IsEmpty;
            if (behavior.HasFlag(TabCommandBehaviors.ChangeParagraphListLevel) && atParagraphStart && paragraph.IsInList)
            {
                this.AssociatedRichTextBox.IncrementParagraphListLevel();
            }
            else if (behavior.HasFlag(TabCommandBehaviors.ChangeParagraphLeftIndent) && atParagraphStart && !paragraph.IsEmpty && !paragraph.IsInList)
            {
                this.AssociatedRichTextBox.IncrementParagraphLeftIndent();
            }
            else if (behavior.HasFlag(TabCommandBehaviors.InsertTabSymbol))
            {
                this.AssociatedRichTextBox.Insert("\t");
            }
        }

        private static bool IsPositionInLastTableCell(DocumentPosition position)
        {
            DocumentPosition next = new DocumentPosition(position);
            int treeLevel = position.GetCurrentTableBox().TreeLevel;
            next.MoveToLastPositionInTableCell();
            if (!next.MoveToNext())
            {
                return true;
            }

            TableLayoutBox box = next.GetCurrentTableBox();
            return box == null || box.TreeLevel != treeLevel;
        }

        /// <summary>Selects the content of the next cell (the caret goes to its end), as Word does.</summary>
        private static void MoveToNextCell(RadDocument document)
        {
            DocumentPosition start = new DocumentPosition(document.CaretPosition);
            start.MoveToLastPositionInTableCell();
            start.MoveToNext();
            DocumentPosition end = new DocumentPosition(start);
            end.MoveToLastPositionInTableCell();
            document.CaretPosition.MoveToPosition(end);
            document.Selection.Clear();
            if (start != end)
            {
                document.Selection.SetSelectionStart(start);
                document.Selection.AddSelectionEnd(end);
            }
        }
    }

    /// <summary>Shows or hides the formatting symbols (paragraph marks, tabs, spaces).</summary>
    public class ToggleFormattingSymbolsCommand : ToggleCommandBase
    {
        public ToggleFormattingSymbolsCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool CanExecuteInReadOnlyMode
        {
            get { return true; }
        }

        protected override bool CanExecuteInReadOnlyRange
        {
            get { return true; }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get { return CanExecuteBehaviorInProtectedDocument.Always; }
        }

        protected internal override bool GetToggleState()
        {
            return this.AssociatedRichTextBox.ShowFormattingSymbols;
        }

        protected override void UpdateSpanStyle()
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            bool old = this.AssociatedRichTextBox.ShowFormattingSymbols;
            this.AssociatedRichTextBox.ToggleFormattingSymbols();
            this.OnToggleStateChanged(new StylePropertyChangedEventArgs<bool>(old, this.AssociatedRichTextBox.ShowFormattingSymbols));
        }
    }

    /// <summary>Shift+Enter: a line break at the caret (the paragraph continues on a new line).</summary>
    public class InsertLineBreakCommand : RichTextBoxCommandBase
    {
        public InsertLineBreakCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.InsertLineBreak();
        }
    }

    /// <summary>Ctrl+Enter: a page break at the caret.</summary>
    public class InsertPageBreakCommand : RichTextBoxCommandBase
    {
        public InsertPageBreakCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.InsertPageBreak();
        }
    }
}
