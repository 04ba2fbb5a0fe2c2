/*
 * Context for deleting a position marker: it receives the marker and, before the first execution,
 * turns it into a hierarchical index that the command uses to find the marker on every execution.
 */
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.Commands.Annotations.PositionMarkers
{
	/// <summary>
	/// The execution context for <see cref="DeletePositionMarkerCommand"/>.
	/// </summary>
	internal class DeletePositionMarkerCommandContext : DocumentCommandContextBase
	{
		private PositionMarker Marker
		{
			get;
			set;
		}

		public DocumentPosition PositionAfterDelete
		{
			get;
			set;
		}

		public HierarchicalIndex DeleteIndex
		{
			get;
			set;
		}

		public DeletePositionMarkerCommandContext(Model.RadDocument document, Model.Revisions.PositionMarker marker)
			: base(document)
		{
			this.Marker = marker;
		}

		protected override void InitializeContextBeforeFirstExecute()
		{
			this.DeleteIndex = HierarchicalIndex.GetHierarchicalIndexByBox(this.Marker.FirstLayoutBox);
			// The marker reference is dropped once indexed and is not available afterwards.
			this.Marker = null;
		}
	}
}
