/*
 * Implements commands with an on/off state, plus a group of concrete editor commands.
 * ToggleCommandBase remembers the last state it reported. When UpdateSpanStyle runs, it raises
 * ToggleStateChanged with the old and new values only if the state now read differs, then stores
 * the new one. Subclasses supply GetToggleState and ExecuteOverride; ToggleBulletsCommand reads
 * its own state to choose its action. The other commands forward to one editor call each, and the
 * two with parameter classes cast their parameter first.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// A command with an on/off state read from the editor (bold, italic, bullets ...): the state is
    /// read again when the current span or paragraph style changes, and ToggleStateChanged tells
    /// buttons bound to it.
    /// </summary>
    public abstract class ToggleCommandBase : RichTextBoxCommandBase
    {
        /// <summary>
        /// Starts false, so the first UpdateSpanStyle raises the event only if the state is already
        /// on. It is changed only in GetEventArgs.
        /// </summary>
        private bool lastState;

        protected ToggleCommandBase(RadRichTextBox editor)
            : base(editor)
        {
        }

        public event EventHandler<StylePropertyChangedEventArgs<bool>> ToggleStateChanged;

        /// <summary>
        /// Reads the current state from the editor; UpdateSpanStyle, GetEventArgs and
        /// ToggleBulletsCommand's execution all call it.
        /// </summary>
        protected internal abstract bool GetToggleState();

        protected virtual void OnToggleStateChanged(StylePropertyChangedEventArgs<bool> e)
        {
            // Copying the delegate to a local means a handler removed on another thread between
            // the check and the call cannot leave a null delegate to invoke.
            EventHandler<StylePropertyChangedEventArgs<bool>> handler = this.ToggleStateChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>The last reported state and the state now; the state now becomes the last reported.</summary>
        protected StylePropertyChangedEventArgs<bool> GetEventArgs()
        {
            bool newState = this.GetToggleState();
            StylePropertyChangedEventArgs<bool> args = new StylePropertyChangedEventArgs<bool>(this.lastState, newState);
            // Every caller that builds arguments also advances the stored state. Example: stored
            // false, state now true, args built but no event raised; the stored state becomes
            // true, so UpdateSpanStyle then sees no difference and that change is never reported.
            this.lastState = newState;
            return args;
        }

        protected override void UpdateSpanStyle()
        {
            // Skipped while no editor is attached. When it fires, the state is read twice, once
            // here and once in GetEventArgs. Example: bold was reported off and the caret moves
            // into bold text, so true differs from false. The event carries (false, true) and true
            // is stored, and moving within bold text raises nothing more.
            if (this.AssociatedRichTextBox != null && this.GetToggleState() != this.lastState)
            {
                this.OnToggleStateChanged(this.GetEventArgs());
            }
        }
    }

    public class ToggleBoldCommand : ToggleCommandBase
    {
        public ToggleBoldCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.ToggleBold();
        }

        protected internal override bool GetToggleState()
        {
            // Only FontWeights.Bold counts as on; any other weight reports off.
            return this.GetCurrentSpanStyle().FontWeight == FontWeights.Bold;
        }
    }

    public class ToggleBulletsCommand : ToggleCommandBase
    {
        public ToggleBulletsCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// The state is read before acting. A paragraph in a numbered list is not in a bulleted
        /// one, so it reports off and receives a new default bulleted style rather than losing its
        /// list.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            // A null style takes the paragraphs out of their list.
            this.AssociatedRichTextBox.ChangeListStyle(this.GetToggleState() ? null : new ListStyle(DefaultListStyles.Bulleted));
        }

        protected internal override bool GetToggleState()
        {
            return this.GetCurrentParagraphStyle().IsInBulletedList(this.AssociatedRichTextBox.Document);
        }
    }

    /// <summary>Shows the code of the field at the caret instead of its result, or back.</summary>
    public class ToggleFieldDisplayModeCommand : FieldRangeStartBaseCommandBase<FieldRangeStart>
    {
        public ToggleFieldDisplayModeCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // A FieldRangeStart passed as the parameter takes precedence. Any other parameter,
            // including null, falls back to the field start GetCurrentInnerFieldRangeStart finds;
            // if there is none, nothing happens.
            FieldRangeStart fieldStart = parameter as FieldRangeStart ?? this.GetCurrentInnerFieldRangeStart();
            if (fieldStart != null)
            {
                this.AssociatedRichTextBox.ToggleFieldCodes(fieldStart);
            }
        }
    }

    public class IncrementParagraphLeftIndentCommand : RichTextBoxCommandBase
    {
        public IncrementParagraphLeftIndentCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.IncrementParagraphLeftIndent();
        }
    }

    public class InsertTableRowAboveCommand : TableContextCommandBase
    {
        public InsertTableRowAboveCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.InsertTableRowAbove();
        }
    }

    public class InsertTableColumnToTheLeftCommand : TableContextCommandBase
    {
        public InsertTableColumnToTheLeftCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.InsertTableColumnToTheLeft();
        }
    }

    public class InsertTableColumnToTheRightCommand : TableContextCommandBase
    {
        public InsertTableColumnToTheRightCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.InsertTableColumnToTheRight();
        }
    }

    public class MergeTableCellsCommand : TableContextCommandBase
    {
        public MergeTableCellsCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            this.AssociatedRichTextBox.MergeTableCells();
        }
    }

    /// <summary>The alignment the table cell alignment menu asks for.</summary>
    public class TableCellContentAlignmentCommandParameter
    {
        public TableCellContentAlignmentCommandParameter(RadTextAlignment horizontalAlignment, RadVerticalAlignment verticalAlignment)
        {
            this.HorizontalAlignment = horizontalAlignment;
            this.VerticalAlignment = verticalAlignment;
        }

        public RadTextAlignment HorizontalAlignment { get; private set; }
        public RadVerticalAlignment VerticalAlignment { get; private set; }
    }

    public class TableCellContentAlignmentCommand : TableContextCommandBase
    {
        public TableCellContentAlignmentCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // Any other parameter type makes the cast throw. A null parameter passes the cast and
            // then throws NullReferenceException when HorizontalAlignment is read.
            TableCellContentAlignmentCommandParameter alignment = (TableCellContentAlignmentCommandParameter)parameter;
            this.AssociatedRichTextBox.ChangeTableCellContentAlignment(alignment.HorizontalAlignment, alignment.VerticalAlignment);
        }
    }

    /// <summary>Where a dragged selection is dropped, and whether it moves (true) or is copied.</summary>
    public class MoveSelectionCommandParameter
    {
        public MoveSelectionCommandParameter(DocumentPosition position, bool deleteSelection)
        {
            this.Position = position;
            this.DeleteSelection = deleteSelection;
        }

        public DocumentPosition Position { get; private set; }
        public bool DeleteSelection { get; private set; }
    }

    public class MoveSelectionCommand : RichTextBoxCommandBase
    {
        public MoveSelectionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // The cast requires a MoveSelectionCommandParameter: DeleteSelection true moves the
            // selected content to Position, and false copies it there.
            MoveSelectionCommandParameter move = (MoveSelectionCommandParameter)parameter;
            this.AssociatedRichTextBox.MoveSelection(move.Position, move.DeleteSelection);
        }
    }
}
