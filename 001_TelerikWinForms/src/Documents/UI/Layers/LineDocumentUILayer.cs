/*
 * Presents the visible document text one line at a time. Each visible span box that has a visual
 * representation is mapped to its paragraph line, and every distinct line gets a single line UI
 * provider. Providers live in the shared UI registry, keyed by line info. They are created on
 * first use and released when the base layer removes them.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class LineDocumentUILayer : ProviderUILayerBase
    {
        #region Properties

        public override string Name
        {
            get 
            {
                return DefaultUILayers.LinesDocumentLayer;
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// The registry entry is released using the provider's line info, which is the same key it
        /// was registered under.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider lineProvider)
        {
            this.RemoveUIProviderNoRecycle(lineProvider);
            this.UIRegistry.ReleaseUIProvider<LineUIProvider>(((LineUIProvider)lineProvider).ParagraphLineInfo);
        }

        /// <summary>
        /// This is an iterator method, so the query runs only when the base class enumerates it,
        /// and it reads whatever update context is current at that moment.
        /// </summary>
        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (this.CurrentUpdateContext == null)
            {
                yield break;
            }

            // Several spans can share one line, so Distinct collapses them. For example, a line
            // with three visible spans yields one provider, not three.
            foreach (ParagraphLineInfo info in this.CurrentUpdateContext.GetVisibleLayoutBoxes().Where(box => box.HasVisualRepresentation && box is SpanLayoutBox)
                .Select(box => ((SpanLayoutBox)box).LineInfo)
                .Distinct())
            {
                IUIProvider uiProvider = this.GetAssociatedUIProvider(info);

                yield return uiProvider;
            }
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Returns the existing provider for the line, or creates and registers one, so the same
        /// line keeps the same provider across updates.
        /// </summary>
        private IUIProvider GetAssociatedUIProvider(ParagraphLineInfo info)
        {
            LineUIProvider textProvider = UIRegistry.GetUIProvider<LineUIProvider>(info);

            if (textProvider == null)
            {
                textProvider = new LineUIProvider(info);
                UIRegistry.RegisterUIProvider<LineUIProvider>(info, textProvider);
            }

            return textProvider;
        }
        #endregion
    }
}
