/*
 * Carries the RadDocument being set up to event handlers; only subclasses can replace it.
 */
namespace Telerik.WinForms.Documents.FormatProviders
{
	using System;
	using Telerik.WinForms.Documents.Model;

	public class SetupDocumentEventArgs : EventArgs
	{
		public RadDocument Document { get; protected set; }

		public SetupDocumentEventArgs(RadDocument document)
		{
			this.Document = document;
		}
	}
}
