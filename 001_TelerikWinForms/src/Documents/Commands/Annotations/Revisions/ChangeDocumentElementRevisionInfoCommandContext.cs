/*
 * Context for changing an element's revision info. It holds the new info passed in and a settable
 * slot for the old one. Before the first execution it replaces the element reference with the
 * element's hierarchical index.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Commands.Annotations.Revisions
{
	/// <summary>
	/// The execution context for <see cref="ChangeDocumentElementRevisionInfoCommand{T}"/>.
	/// </summary>
	internal class ChangeDocumentElementRevisionInfoCommandContext<T> : DocumentCommandContextBase
		where T : DocumentElement
	{
		/// <summary>
		/// Held only until the first execution, then set to null.
		/// </summary>
		private T DocumentElement
		{
			get;
			set;
		}

		public HierarchicalIndex IndexOfDocumentElement
		{
			get;
			private set;
		}

		public DocumentElementRevisionInfo NewRowRevisionInfo
		{
			get;
			private set;
		}

		public DocumentElementRevisionInfo OldRowRevisionInfo
		{
			get;
			set;
		}

		public ChangeDocumentElementRevisionInfoCommandContext(RadDocument document, T documentElement, DocumentElementRevisionInfo documentElementRevisionInfo)
			: base(document)
		{
			// A null element is rejected here because its first layout box is needed later to
			// compute the index.
			Guard.ThrowExceptionIfNull(documentElement, "documentElement");

			this.DocumentElement = documentElement;
			this.NewRowRevisionInfo = documentElementRevisionInfo;
		}

		protected override void InitializeContextBeforeFirstExecute()
		{
			this.IndexOfDocumentElement = HierarchicalIndex.GetHierarchicalIndexByBox(this.DocumentElement.FirstLayoutBox);
			this.DocumentElement = null;
		}
	}
}
