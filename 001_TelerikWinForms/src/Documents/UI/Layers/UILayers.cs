/*
 * Defines the string keys that name the editor's UI layers and decorations, plus a set of layers
 * that turn visible layout content into UI providers. Each provider layer enumerates its boxes or
 * notes from CurrentUpdateContext and yields nothing while that context is null. For every item it
 * reuses the provider registered in UIRegistry under that item, or creates and registers a new
 * one. When a provider is removed, it is detached without recycling and its registry entry is
 * released under the same key used at registration. Note layers also ask every visible provider to
 * refresh editor layout when the presentation changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers
{
    /// <summary>
    /// String keys for layers and decorations; the layer classes below return them from Name and
    /// also use them as automation IDs, so a key's string value, not its field name, is what
    /// identifies a layer.
    /// </summary>
    public static class DefaultUILayers
    {
        internal static readonly string DebugTextDecoration = "DebugTextDecoration";
        internal static readonly string FloatingBoxDecoration = "FloatingBoxDecoration";
        internal static readonly string TextBoundariesDecoration = "TextBoundariesDecoration";
        internal static readonly string DebugLineSegmentDecoration = "DebugLineSegmentDecoration";
        [Obsolete("Use TableRowBordersResizeLayer and TableColumnBordersResizeLayer instead.")]
        public static readonly string TableCellBordersResizeLayer = "TableCellBordersResizeLayer";
        public static readonly string PagesLayer = "PagesLayer";
        public static readonly string HeaderFooterLayer = "HeaderFooterLayer";
        public static readonly string BackgroundsLayer = "BackgroundsLayer";
        public static readonly string FloatingBlocksBackLayer = "FloatingBlocksBackLayer";

        public static readonly string WatermarkLayer = "WatermarkLayer";
        public static readonly string TableRevisionRangesDecoration = "TableRevisionRangesDecoration";
        public static readonly string RevisionChangedLinesDecoration = "RevisionChangedLinesDecoration";
        public static readonly string HighlightDecoration = "HighlightDecoration";
        public static readonly string HighlightFieldsDecoration = "HighlightFieldsDecoration";
        public static readonly string StrikethroughDecoration = "StrikethroughDecoration";
        public static readonly string ProofingErrorsDecoration = "ProofingErrorsDecoration";
        public static readonly string UnderlineDecoration = "UnderlineDecoration";
        public static readonly string DocumentListDecoration = "DocumentListDecoration";
        public static readonly string BordersDecoration = "BordersDecoration";
        public static readonly string FloatingBlockAnchorDecoration = "FloatingBlockAnchorDecoration";

        public static readonly string FormattingSymbolsLayer = "FormattingSymbolsLayer";
        public static readonly string TabLeaderUILayer = "TabLeaderUILayer";
        public static readonly string LinesDocumentLayer = "LinesDocumentLayer";
        public static readonly string HyperlinksLayer = "HyperlinksLayer";
        public static readonly string ImagesLayer = "ImagesLayer";
        public static readonly string UIContainerLayer = "UIContainerLayer";
        public static readonly string NotesSeparatorLayer = "NotesSeparatorLayer";
        public static readonly string FootnotesLayer = "FootnotesLayer";
        public static readonly string EndnotesLayer = "EndnotesLayer";
        public static readonly string FloatingBlocksFrontLayer = "FloatingBlocksFrontLayer";
        public static readonly string TableColumnBordersResizeLayer = "TableColumnBordersResizeLayer";
        public static readonly string TableRowBordersResizeLayer = "TableRowBordersResizeLayer";
        public static readonly string CommentsLayer = "CommentsLayer";
        
        public static readonly string AdornerLayer = "AdornerLayer";
        public static readonly string ForegroundLayer = "ForegroundLayer";
        public static readonly string SelectionLayer = "SelectionLayer";
        public static readonly string HeaderFooterOverlayLayer = "HeaderFooterOverlayLayer";
        /// <summary>
        /// The value differs from the field name, so anything matching by layer name must use
        /// "TableMovementUILayer".
        /// </summary>
        public static readonly string TableMovementLayer = "TableMovementUILayer";
        public static readonly string ToolTipLayer = "ToolTipLayer";
        public static readonly string NotesTooltipLayer = "NotesTooltipLayer";

        internal static readonly string ParagraphBackgroundLayer = "ParagraphBackgroundLayer";
        internal static readonly string TableRowBorderLayer = "TableRowBorderLayer";
        internal static readonly string TableCellBorderDecoration = "TableCellBorderDecoration";
        internal static readonly string TableBorderDecoration = "TableBorderDecoration";
        internal static readonly string ParagraphBorderDecoration = "ParagraphBorderDecoration";
        internal static readonly string BookmarksDecoration = "BookmarksDecoration";
        internal static readonly string CodeDecoration = "CodeDecoration";
        internal static readonly string FieldsDecoration = "FieldsDecoration";
        internal static readonly string HyperlinkDecoration = "HyperlinkDecoration";
        internal static readonly string ReadOnlyRangesDecoration = "ReadOnlyRangesDecoration";
        internal static readonly string RevisionRangesDecoration = "RevisionRangesDecoration";
        internal static readonly string FormattingRevisionDecorationUILayer = "FormattingRevisionDecorationUILayer";
    }

    /// <summary>
    /// Shared base for footnote and endnote layers; derived layers must yield only
    /// NoteUIProviderBase instances, because the presentation-change handler casts every provider
    /// to that type.
    /// </summary>
    public abstract class NotesUILayerBase : ProviderUILayerBase
    {
        /// <summary>
        /// Copying to an array runs the lazy enumeration once, so each provider is fetched or
        /// created and registered before any layout update runs; a provider of another type would
        /// make the cast throw InvalidCastException.
        /// </summary>
        public override void DoOnPresentationChanged()
        {
            IUIProvider[] uiProviders = EnumerateVisibleProviders().ToArray();
            for (int i = 0; i < uiProviders.Length; i++)
            {
				NoteUIProviderBase noteUIProvider = (NoteUIProviderBase) uiProviders[i];
                noteUIProvider.UpdateEditorLayout();
            }
        }
    }

    public class EndnotesUILayer : NotesUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.EndnotesLayer;
            }
        }

        /// <summary>
        /// Name returns a constant here, so calling it from the constructor yields the final
        /// automation ID.
        /// </summary>
        public EndnotesUILayer()
        {
			AutomationProperties.SetAutomationId(GetLayerUIElement(), Name);
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }

            var document = this.CurrentUpdateContext.Presenter.Owner.Document;
            var currentSectionBox = this.CurrentUpdateContext.CurrentSectionBox;

            // Outside paged layout, endnotes are taken from the last layout box of the last
            // section instead of the section being updated; the direct cast throws if that box is
            // not a SectionLayoutBox.
            if (document.LayoutMode != DocumentLayoutMode.Paged)
            {
                currentSectionBox = (SectionLayoutBox)document.Sections.Last.LastLayoutBox;
            }

            // Select is lazy, so providers are looked up or created only when the caller
            // enumerates, and again on every enumeration; the registry lookup keeps that to one
            // provider per endnote.
            var uiProviders = currentSectionBox.GetEndnotes().Select(f => GetAssociatedUIProvider(f));

            return uiProviders;
        }

        /// <summary>
        /// Get-or-create keyed by the endnote start, so repeated calls for the same note return the
        /// same registered provider.
        /// </summary>
        protected IUIProvider GetAssociatedUIProvider(EndnoteRangeStart endnoteStart)
        {
            EndnoteUIProvider provider = UIRegistry.GetUIProvider<EndnoteUIProvider>(endnoteStart);
            if (provider == null)
            {
                provider = new EndnoteUIProvider(endnoteStart);
                UIRegistry.RegisterUIProvider(endnoteStart, provider);
            }
            return provider;
        }

        /// <summary>
        /// Assumes the provider is an EndnoteUIProvider; releasing by its EndnoteStart matches the
        /// key used in GetAssociatedUIProvider.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            RemoveUIProviderNoRecycle(provider);
            UIRegistry.ReleaseUIProvider<EndnoteUIProvider>(((EndnoteUIProvider)provider).EndnoteStart);
        }
    }

    public class FloatingBlocksUILayer : ProviderUILayerBase
    {
        /// <summary>
        /// Decides which half of the floating blocks this instance shows; a front instance and a
        /// back instance together cover every block.
        /// </summary>
        private bool isFrontFloatingBoxesLayer;
        private string name;

        public override string Name
        {
            get
            {
                return name;
            }
        }

        public FloatingBlocksUILayer(bool isFrontFloatingBoxesLayer)
        {
            this.isFrontFloatingBoxesLayer = isFrontFloatingBoxesLayer;
            this.name = isFrontFloatingBoxesLayer ? DefaultUILayers.FloatingBlocksFrontLayer : DefaultUILayers.FloatingBlocksBackLayer;
			AutomationProperties.SetAutomationId(GetLayerUIElement(), Name);
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }

            // A block whose WrappingStyle is BehindText gives false and so appears only in the
            // back layer (flag false); any other wrapping style gives true and appears only in the
            // front layer, so no block is drawn twice.
            return CurrentUpdateContext.GetVisibleFloatingBlocks().Where(block => (block.AssociatedFloatingBlock.WrappingStyle != WrappingStyle.BehindText) == this.isFrontFloatingBoxesLayer).Select(box => GetAssociatedUIProvider(box));
        }

        /// <summary>
        /// Chooses a provider type from the floating block's type; only images and UI containers
        /// are handled.
        /// </summary>
        protected IUIProvider GetAssociatedUIProvider(FloatingBlockLayoutBox floatingBox)
        {
            if (floatingBox.AssociatedFloatingBlock is FloatingImageBlock)
            {
                // Image providers are keyed by the floating box itself.
                FloatingImageUIProvider provider = UIRegistry.GetUIProvider<FloatingImageUIProvider>(floatingBox);
                if (provider == null)
                {
                    provider = new FloatingImageUIProvider(floatingBox);
                    UIRegistry.RegisterUIProvider(floatingBox, provider);
                }
                return provider;
            }

            if (floatingBox.AssociatedFloatingBlock is FloatingUIContainer)
            {
                // UI container providers are keyed by the inner content box, not the floating box;
                // the cast throws if ContentBox is not a UIElementLayoutBox.
                UIElementLayoutBox uiElementBox = (UIElementLayoutBox)floatingBox.ContentBox;
                UIContainerUIProvider provider = UIRegistry.GetUIProvider<UIContainerUIProvider>(uiElementBox);
                if (provider == null)
                {
                    provider = new UIContainerUIProvider(uiElementBox);
                    UIRegistry.RegisterUIProvider(uiElementBox, provider);
                }
                return provider;
            }
            // Any other floating block type ends enumeration with an exception.
            throw new NotImplementedException("Not supported floating block: " + floatingBox.AssociatedFloatingBlock.GetType().Name);
        }

        /// <summary>
        /// Release keys mirror GetAssociatedUIProvider: the floating box for images, the content
        /// UIElementLayoutBox for UI containers.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            RemoveUIProviderNoRecycle(provider);

            if (provider is FloatingImageUIProvider)
            {
                UIRegistry.ReleaseUIProvider<FloatingImageUIProvider>(((FloatingImageUIProvider)provider).FloatingBox);
            }
            else if (provider is UIContainerUIProvider)
            {
                UIRegistry.ReleaseUIProvider<UIContainerUIProvider>(((UIContainerUIProvider)provider).UIElementBox);
            }
            else
            {
                // Providers of any other type throw after they have already been removed from the
                // layer.
                throw new NotImplementedException("Not supported floating block provider: " + provider.GetType().Name);
            }
        }
    }

    public class FootnotesUILayer : NotesUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.FootnotesLayer;
            }
        }

        public FootnotesUILayer()
        {
			AutomationProperties.SetAutomationId(GetLayerUIElement(), Name);
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }

            // Unlike endnotes, footnotes always come from the section box being updated, whatever
            // the document's layout mode.
            var uiProviders = this.CurrentUpdateContext.CurrentSectionBox.GetFootnotes().Select(f => GetAssociatedUIProvider(f));
            return uiProviders;
        }

        /// <summary>
        /// Get-or-create keyed by the footnote start, so each footnote keeps one registered
        /// provider across updates.
        /// </summary>
        protected IUIProvider GetAssociatedUIProvider(FootnoteRangeStart footnoteStart)
        {
            FootnoteUIProvider provider = UIRegistry.GetUIProvider<FootnoteUIProvider>(footnoteStart);
            if (provider == null)
            {
                provider = new FootnoteUIProvider(footnoteStart);
                UIRegistry.RegisterUIProvider(footnoteStart, provider);
            }
            return provider;
        }

        /// <summary>
        /// Releasing by FootnoteStart matches the key used at registration; a provider of any other
        /// type makes the cast throw.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            RemoveUIProviderNoRecycle(provider);
            UIRegistry.ReleaseUIProvider<FootnoteUIProvider>(((FootnoteUIProvider)provider).FootnoteStart);
        }
    }

    public class FormattingSymbolsUILayer : ProviderUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.FormattingSymbolsLayer;
            }
        }

        /// <summary>
        /// Reads CurrentUpdateContext without a null check, so this runs only after a context is
        /// set.
        /// </summary>
        protected override void UpdateUI()
        {
            bool showFormattingSymbols = this.CurrentUpdateContext.Presenter.Owner.ShowFormattingSymbols;

            // When symbols are hidden, all children are cleared and the base update is skipped, so
            // no providers are enumerated or created.
            if (!showFormattingSymbols)
            {
                ClearChildren();
                return;
            }

            base.UpdateUI();
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (CurrentUpdateContext == null)
            {
                yield break;
            }

            // Only boxes that are formatting symbols and have a visual representation get
            // providers; the iterator yields them lazily, one per box.
            foreach (LayoutBox box in CurrentUpdateContext.GetVisibleLayoutBoxes().Where(box => box.HasVisualRepresentation && box is FormattingSymbolLayoutBox))
            {
                FormattingSymbolLayoutBox formattingSymbolBox = (FormattingSymbolLayoutBox)box;
                IUIProvider provider = GetAssociatedUIProvider(formattingSymbolBox);
                yield return provider;
            }
        }

        /// <summary>
        /// Get-or-create keyed by the symbol box, so the same box keeps its provider across
        /// updates.
        /// </summary>
        protected FormattingSymbolUIProvider GetAssociatedUIProvider(FormattingSymbolLayoutBox symbolBox)
        {
            FormattingSymbolUIProvider provider = UIRegistry.GetUIProvider<FormattingSymbolUIProvider>(symbolBox);
            if (provider == null)
            {
                provider = new FormattingSymbolUIProvider(symbolBox);
                UIRegistry.RegisterUIProvider(symbolBox, provider);
            }
            return provider;
        }

        protected override void RemoveUIProvider(IUIProvider provider)
        {
            RemoveUIProviderNoRecycle(provider);
            // Releasing by FormattingSymbolBox matches the registration key.
            UIRegistry.ReleaseUIProvider<FormattingSymbolUIProvider>(((FormattingSymbolUIProvider)provider).FormattingSymbolBox);
        }
    }

    public class HyperlinksUILayer : ProviderUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.HyperlinksLayer;
            }
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (CurrentUpdateContext == null)
            {
                yield break;
            }

            // Read once per enumeration, so a change to the setting takes effect on the next
            // update.
            bool showFormattingSymbols = this.CurrentUpdateContext.Presenter.Owner.ShowFormattingSymbols;

            // Keeps only span boxes whose span lies inside a hyperlink; other box types never get
            // a hyperlink provider.
            foreach (LayoutBox box in CurrentUpdateContext.GetVisibleLayoutBoxes().Where(box => box is SpanLayoutBox && ((SpanLayoutBox)box).AssociatedSpan.IsInHyperlink))
            {
                SpanLayoutBox spanBox = (SpanLayoutBox)box;
                FormattingSymbolLayoutBox formattingSymbolBox = spanBox as FormattingSymbolLayoutBox;

                // With formatting symbols hidden, formatting symbol boxes other than spaces are
                // skipped; for example, a hidden paragraph mark inside a link gets no provider,
                // while a space or any ordinary span box is still included.
                if (!showFormattingSymbols && formattingSymbolBox != null && formattingSymbolBox.FormattingSymbol != FormattingSymbols.SpaceCharacter)
                {
                    continue;
                }

                IUIProvider provider = GetAssociatedUIProvider(spanBox);
                yield return provider;
            }
        }

        /// <summary>
        /// Get-or-create keyed by the span box; formatting symbol boxes use this same path because
        /// they are span boxes.
        /// </summary>
        protected HyperlinkUIProvider GetAssociatedUIProvider(SpanLayoutBox spanBox)
        {
            HyperlinkUIProvider provider = UIRegistry.GetUIProvider<HyperlinkUIProvider>(spanBox);
            if (provider == null)
            {
                provider = new HyperlinkUIProvider(spanBox);
                UIRegistry.RegisterUIProvider(spanBox, provider);
            }
            return provider;
        }

        /// <summary>
        /// Releasing by SpanBox matches the registration key; the cast requires a
        /// HyperlinkUIProvider.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            RemoveUIProviderNoRecycle(provider);
            UIRegistry.ReleaseUIProvider<HyperlinkUIProvider>(((HyperlinkUIProvider)provider).SpanBox);
        }
    }
}
