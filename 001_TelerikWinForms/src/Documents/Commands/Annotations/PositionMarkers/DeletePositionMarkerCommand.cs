/*
 * Undoable command that removes a position marker found through the hierarchical index stored in
 * its context. Execute moves the caret past the marker, deletes it and updates global properties,
 * and on the first run saves the resulting caret position, anchored to its box index. Undo
 * restores that position and inserts a new PositionMarker there.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.Commands.Annotations.PositionMarkers
{
	/// <summary>
	/// Represent a command that delete annotation marker.
	/// </summary>
	internal class DeletePositionMarkerCommand : UndoableDocumentCommandBase<DeletePositionMarkerCommandContext>
	{
		protected override void PreserveStateBeforeExecute(DeletePositionMarkerCommandContext context)
		{
		}

		protected override void ExecuteOverride(DeletePositionMarkerCommandContext context)
		{
			var marker = context.DeleteIndex.GetElement<PositionMarker>(context.Document);
			context.Document.CaretPosition.MoveToStartOfNextDocumentElement(marker);
			context.Document.DeleteAnnotationMarker(marker);
			context.Document.UpdateGlobalProperties();
			if (context.IsFirstExecution)
			{
				context.PositionAfterDelete = new DocumentPosition(context.Document.CaretPosition);
				context.PositionAfterDelete.AnchorToCurrentBoxIndex();
			}
		}

		protected override void UndoOverride(DeletePositionMarkerCommandContext context)
		{
			// The saved position is resolved from its box index and anchored again, so it can be
			// used in later undo and redo rounds.
			context.PositionAfterDelete.RestorePositionFromBoxIndex();
			context.PositionAfterDelete.AnchorToCurrentBoxIndex();
			context.Document.CaretPosition.MoveToPosition(context.PositionAfterDelete);
			// Undo creates a new marker rather than reusing the deleted one, since the context
			// keeps no reference to it.
			var revision = new PositionMarker();
			context.Document.InsertAnnotationMarker(revision);
			context.Document.UpdateGlobalProperties();
		}
	}
}
