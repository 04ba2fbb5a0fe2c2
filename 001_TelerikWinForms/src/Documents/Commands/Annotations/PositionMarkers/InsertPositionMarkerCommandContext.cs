/*
 * Holds state for inserting a position marker: InsertIndex, set by the command, and the caret
 * position taken before the first execution.
 */
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.Commands.Annotations.PositionMarkers
{
	/// <summary>
	/// The execution context for <see cref="InsertPositionMarkerCommand"/>.
	/// </summary>
	internal class InsertPositionMarkerCommandContext : DocumentCommandContextBase
	{
		/// <summary>
		/// Written by the command on its first execution and read by its undo.
		/// </summary>
		public HierarchicalIndex InsertIndex
		{
			get;
			set;
		}

		public DocumentPosition InsertPosition
		{
			get;
			private set;
		}

		public InsertPositionMarkerCommandContext(Model.RadDocument document)
			: base(document)
		{
		}

		protected override void InitializeContextBeforeFirstExecute()
		{
			this.InsertPosition = new DocumentPosition(this.Document.CaretPosition);
		}
	}
}
