/*
 * Event data that carries a provider UI layer together with the canvas and update context it was
 * set up with, all fixed once the object is built.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinControls.UI
{
    public class ProviderUILayerInitilizedEventArgs : EventArgs
    {
		private Telerik.WinForms.Documents.UI.Layers.ProviderUILayerBase layer;

		private Telerik.WinControls.RichTextEditor.UI.Canvas container;

		private Telerik.WinForms.Documents.UI.Layers.UILayerUpdateContext context;

		/// <summary>
		/// Stores each argument as given, with no null checks, so a null argument comes back
		/// unchanged from the matching property.
		/// </summary>
		public ProviderUILayerInitilizedEventArgs(Telerik.WinForms.Documents.UI.Layers.ProviderUILayerBase layer, Telerik.WinControls.RichTextEditor.UI.Canvas container, Telerik.WinForms.Documents.UI.Layers.UILayerUpdateContext context)
		{
			this.layer = layer;
			this.container = container;
			this.context = context;
		}

		/// <summary>
		/// The getters are read-only and nothing writes the fields after construction, so every
		/// handler sees the same three objects.
		/// </summary>
		public Telerik.WinForms.Documents.UI.Layers.ProviderUILayerBase Layer
		{
			get
			{
				return this.layer;
			}
		}

		public Telerik.WinControls.RichTextEditor.UI.Canvas Container
		{
			get
			{
				return this.container;
			}
		}

		public Telerik.WinForms.Documents.UI.Layers.UILayerUpdateContext Context
		{
			get
			{
				return this.context;
			}
		}
	}
}
