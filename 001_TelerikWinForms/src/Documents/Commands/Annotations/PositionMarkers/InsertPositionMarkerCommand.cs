/*
 * Undoable command that inserts a new position marker at the caret and moves the caret past it. On
 * the first execution it records the marker's hierarchical index in the context. Undo looks the
 * marker up by that index, moves the caret past it and deletes it.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.Commands.Annotations.PositionMarkers
{
	/// <summary>
	/// Represent a command that insert annotation marker.
	/// </summary>
	internal class InsertPositionMarkerCommand : UndoableDocumentCommandBase<InsertPositionMarkerCommandContext>
	{
		protected override void PreserveStateBeforeExecute(InsertPositionMarkerCommandContext context)
		{
		}

		protected override void ExecuteOverride(InsertPositionMarkerCommandContext context)
		{
			var revision = new PositionMarker();
			context.Document.InsertAnnotationMarker(revision);
			context.Document.UpdateGlobalProperties();
			context.Document.CaretPosition.MoveToStartOfNextDocumentElement(revision);
			if (context.IsFirstExecution)
			{
				// The index is taken only on the first execution, after global properties are
				// updated, and is reused by every later undo.
				context.InsertIndex = HierarchicalIndex.GetHierarchicalIndexByBox(revision.FirstLayoutBox);
			}
		}

		protected override void UndoOverride(InsertPositionMarkerCommandContext context)
		{
			var marker = context.InsertIndex.GetElement<PositionMarker>(context.Document);
			context.Document.CaretPosition.MoveToStartOfNextDocumentElement(marker);
			context.Document.DeleteAnnotationMarker(marker);
			context.Document.UpdateGlobalProperties();
		}
	}
}
