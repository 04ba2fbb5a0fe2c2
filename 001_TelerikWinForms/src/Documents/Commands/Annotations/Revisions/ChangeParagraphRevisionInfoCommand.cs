/*
 * Sets a paragraph's element revision info to a new value as an undoable step, and puts the
 * earlier value back on undo. The paragraph is found through a hierarchical index held in the
 * context, not by reference, so each of the three steps looks it up again in the current document.
 * PreserveStateBeforeExecute runs before ExecuteOverride and keeps a deep copy of the old info.
 * Both the change and the undo run inside a structure change.
 */
namespace Telerik.WinForms.Documents.Commands.Annotations.Revisions
{
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Revisions;

    /// <summary>
    /// Represents a command that changes the revision info of a paragraph.
    /// </summary>
    internal class ChangeParagraphRevisionInfoCommand : UndoableDocumentCommandBase<ChangeDocumentElementRevisionInfoCommandContext<Paragraph>>
    {
        /// <summary>
        /// Preserves state needed for Undo before executing the command.
        /// </summary>
        protected override void PreserveStateBeforeExecute(ChangeDocumentElementRevisionInfoCommandContext<Paragraph> context)
        {
            Paragraph paragraph = context.IndexOfDocumentElement.GetElement<Paragraph>(context.Document);

            // When the paragraph has no revision info, nothing is stored here, so undo assigns
            // whatever OldRowRevisionInfo already holds.
            if (paragraph.ElementRevisionInfo != null)
            {
                // A deep copy keeps the saved value from being affected by later edits to the live
                // object.
                context.OldRowRevisionInfo = paragraph.ElementRevisionInfo.CreateDeepCopy();
            }
        }

        /// <summary>
        /// Executes the command.
        /// </summary>
        protected override void ExecuteOverride(ChangeDocumentElementRevisionInfoCommandContext<Paragraph> context)
        {
            context.Document.BeginStructureChange();

            Paragraph paragraph = context.IndexOfDocumentElement.GetElement<Paragraph>(context.Document);
            paragraph.ElementRevisionInfo = context.NewRowRevisionInfo;

            context.Document.EndStructureChange(true);
        }

        /// <summary>
        /// Undoes the command if possible.
        /// </summary>
        protected override void UndoOverride(ChangeDocumentElementRevisionInfoCommandContext<Paragraph> context)
        {
            context.Document.BeginStructureChange();

            Paragraph paragraph = context.IndexOfDocumentElement.GetElement<Paragraph>(context.Document);
            paragraph.ElementRevisionInfo = context.OldRowRevisionInfo;

            context.Document.EndStructureChange(true);
        }
    }
}
