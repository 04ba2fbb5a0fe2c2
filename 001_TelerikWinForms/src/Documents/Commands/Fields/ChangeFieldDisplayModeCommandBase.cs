/*
 * Replaces the content shown for a field with the fragment for a new display mode, as an insert
 * command that undo can reverse. ExecuteInsertCore finds the field start through its stored index,
 * lets a subclass prepare the field, and inserts the new fragment right after the field start. It
 * then resets StartPosition to that point, so the base class's undo deletes exactly the inserted
 * content. Undo afterwards passes the field start to UndoFieldChange.
 */
namespace Telerik.WinForms.Documents.Commands.Fields
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    /// <summary>
    /// Represents a command that changes the display mode of a field.
    /// </summary>
    internal abstract class ChangeFieldDisplayModeCommandBase<T>: InsertCommandBase<T> where T:ChangeFieldDisplayModeCommandContext
    {
        /// <summary>
        /// Prepares the field before its display mode is changed.
        /// </summary>
        protected abstract void PrepareFieldBeforeChange(FieldRangeStart fieldStart, T context);
        /// <summary>
        /// Called after the base undo has deleted the inserted fragment, with the field start found
        /// again by its index.
        /// </summary>
        protected abstract void UndoFieldChange(FieldRangeStart fieldStart, T context);

        /// <summary>
        /// Performs insert specific operation.
        /// </summary>
        protected override void ExecuteInsertCore(T context)
        {
            FieldRangeStart fieldStart = context.FieldStartIndex.GetElement<FieldRangeStart>(context.Document);
            RadDocument document = context.Document;
            
            this.PrepareFieldBeforeChange(fieldStart, context);

            document.BeginUpdate();
            document.BeginStructureChange();
            document.CaretPosition.MoveToStartOfNextDocumentElement(fieldStart);

            DocumentFragment newFieldFragment = fieldStart.Field.GetFragmentByDisplayMode(context.NewFieldDisplayMode);
            // A deep copy is inserted so that the field's own fragment is not placed into the
            // document.
            document.InsertFragmentPublicSubstitute(newFieldFragment.CreateDeepCopy());

            document.EndStructureChange(true);
            document.EndUpdate();

            context.Document.UpdateGlobalProperties();

            // This replaces the StartPosition set in OnInsertCoreExecuting; OnInsertCoreExecuted
            // then restores it from its box index and sets EndPosition at the caret.
            context.StartPosition = new DocumentPosition(document.CaretPosition);
            context.StartPosition.MoveToStartOfNextDocumentElement(fieldStart);
            context.StartPosition.AnchorToCurrentBoxIndex();
        }

        protected override void UndoOverride(T context)
        {
            base.UndoOverride(context);
            FieldRangeStart fieldStart = context.FieldStartIndex.GetElement<FieldRangeStart>(context.Document);

            this.UndoFieldChange(fieldStart, context);
        }
    }
}
