/*
 * Fills a layer container with the default layer set, then calls BuildUILayersOverride so a
 * subclass can add more. Each default layer is appended in the order listed, but only if the
 * container reports it as supported. The listed order therefore becomes the order of UILayers from
 * first to last, minus any unsupported layers.
 */
using Telerik.WinForms.Documents.UI.Layers.SectionDecorationLayers;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableMovement;
using Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers;
namespace Telerik.WinForms.Documents.UI.Layers
{
    public class UILayersBuilder
    {
        /// <summary>
        /// The defaults are built first, so an override finds them already in place and can
        /// position its own layers relative to them.
        /// </summary>
        internal void BuildUILayers(IUILayerContainer uiLayerContainer)
        {
            this.BuildDefaultUILayers(uiLayerContainer);
            this.BuildUILayersOverride(uiLayerContainer);
        }
        private void BuildDefaultUILayers(IUILayerContainer layerContainer)
        {
            // One object pool from the owner's provider registry is shared by the revision
            // tooltip, notes tooltip and notes separator layers.
            ObjectPool pool = layerContainer.Owner.GetUIProviderRegistry().ObjectPool;
            this.AddLayerLastIfSupported(layerContainer, new PagesUILayer());
            this.AddLayerLastIfSupported(layerContainer, new WatermarkUILayer());
            // The header/footer element layer clips its content. The overlay, adorner and
            // foreground element layers come later in the list.
            this.AddLayerLastIfSupported(layerContainer, new UIElementsLayer(DefaultUILayers.HeaderFooterLayer) { ShouldClip = true });
            this.AddLayerLastIfSupported(layerContainer, new BackgroundsUILayer() { IsHitTestVisible = false });
            // FloatingBlocksUILayer is added twice, here with false and near the end with true, so
            // the two instances sit at different places in the order.
            this.AddLayerLastIfSupported(layerContainer, new FloatingBlocksUILayer(false));
            this.AddLayerLastIfSupported(layerContainer, new Revisions.RevisionChangedLinesDecoration());
            this.AddLayerLastIfSupported(layerContainer, new Annotations.TableRevisionRangesDecoration());
            this.AddLayerLastIfSupported(layerContainer, new HighlightingFieldsDecorationUILayer());
            this.AddLayerLastIfSupported(layerContainer, new HighlightingTextDecorationUILayer());
            this.AddLayerLastIfSupported(layerContainer, new Annotations.BookmarksDecoration());
            // Strikethrough comes before proofing errors and underline in the order.
            this.AddLayerLastIfSupported(layerContainer, new StrikethroughTextDecorationUILayer());
            this.AddLayerLastIfSupported(layerContainer, new Annotations.PermissionRangesDecoration());
            this.AddLayerLastIfSupported(layerContainer, new ProofingErrorsDecorationUILayer());
            this.AddLayerLastIfSupported(layerContainer, new UnderlineTextDecorationUILayer());
            this.AddLayerLastIfSupported(layerContainer, new ParagraphDecorationLayers.DocumentListDecoration());
            // Several layers are created with IsHitTestVisible set to false.
            this.AddLayerLastIfSupported(layerContainer, new BordersUILayer() { IsHitTestVisible = false });
            this.AddLayerLastIfSupported(layerContainer, new AnchorFloatingBlockDecorationUILayer() { IsHitTestVisible = false });
            this.AddLayerLastIfSupported(layerContainer, new FormattingSymbolsUILayer());
            this.AddLayerLastIfSupported(layerContainer, new TabLeaderUILayer());
            this.AddLayerLastIfSupported(layerContainer, new LineDocumentUILayer());
            this.AddLayerLastIfSupported(layerContainer, new Revisions.RevisionsToolTipLayer(pool));
            this.AddLayerLastIfSupported(layerContainer, new TextDecorationLayers.NotesTooltipLayer(pool));
            this.AddLayerLastIfSupported(layerContainer, new HyperlinksUILayer());
            this.AddLayerLastIfSupported(layerContainer, new ImagesUILayer());
            this.AddLayerLastIfSupported(layerContainer, new UIContainerUILayer());            
            this.AddLayerLastIfSupported(layerContainer, new SectionDecorationLayers.NotesSeparatorLayer(pool));
            this.AddLayerLastIfSupported(layerContainer, new FootnotesUILayer());
            this.AddLayerLastIfSupported(layerContainer, new EndnotesUILayer());
            this.AddLayerLastIfSupported(layerContainer, new FloatingBlocksUILayer(true));
            this.AddLayerLastIfSupported(layerContainer, new TableColumnBordersResizeLayer());
            this.AddLayerLastIfSupported(layerContainer, new TableRowBordersResizeLayer());            
            // The comments layer receives the container itself; the selection layer below receives
            // the container's owner.
            this.AddLayerLastIfSupported(layerContainer, new CommentsUILayer(layerContainer));
            this.AddLayerLastIfSupported(layerContainer, new UIElementsLayer(DefaultUILayers.AdornerLayer, true));
            this.AddLayerLastIfSupported(layerContainer, new UIElementsLayer(DefaultUILayers.ForegroundLayer, true) { IsHitTestVisible = false });
            this.AddLayerLastIfSupported(layerContainer, new SelectionUILayer(layerContainer.Owner) { IsHitTestVisible = false });
            this.AddLayerLastIfSupported(layerContainer, new UIElementsLayer(DefaultUILayers.HeaderFooterOverlayLayer));
            this.AddLayerLastIfSupported(layerContainer, new TableMovementUILayer());
        }
        /// <summary>
        /// Unsupported layers are dropped without notice. Any name added more than once throws if
        /// UILayers enforces unique names.
        /// </summary>
        private void AddLayerLastIfSupported(IUILayerContainer layerContainer, IUILayer layer)
        {
            if (layerContainer.IsLayerSupported(layer))
            {
                layerContainer.UILayers.AddLast(layer);
            }
        }
        /// <summary>
        /// Empty hook that subclasses override to add layers after the defaults.
        /// </summary>
        protected virtual void BuildUILayersOverride(IUILayerContainer uiLayerContainer)
        {
        }
    }
}
