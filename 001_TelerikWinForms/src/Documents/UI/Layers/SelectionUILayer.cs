/*
 * Renders the document selection as one Path inside a canvas, with fill and stroke bound to the
 * editor's SelectionFill and SelectionStroke. On each viewport update it first checks for a single
 * selected inline whose type has a registered handler and whose layout lies in the current
 * section. If one is found, that handler shows its own selection and the path is emptied.
 * Otherwise the previous handler is hidden and the path receives the selection geometry for the
 * viewport. The container is then shifted by the negated view offset so that document coordinates
 * line up with the visible area.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.Layout;
namespace Telerik.WinForms.Documents.UI.Layers
{
    public class SelectionUILayer : IUILayer
    {
        private const int SelectionMarkersZIndex = 1000;

        private DocumentSelection documentSelection;

        private Path path;
        private Canvas selectionContainer;
        private IDocumentEditorPresenterContainer documentEditor;

        /// <summary>
        /// Holds the handler that last showed an inline selection, so it can be hidden when the
        /// selection moves away or when another handler takes over.
        /// </summary>
        private IInlineSelectionHandler currentInlineSelectionHandler;
        /// <summary>
        /// Handlers are keyed by the exact runtime type of the inline, so a subtype does not match
        /// its base type's entry.
        /// </summary>
        private Dictionary<Type, IInlineSelectionHandler> registeredInlineSelectionHandlers;

        /// <summary>
        /// Set from the update context before each update; while it is null, every inline counts as
        /// being in the section.
        /// </summary>
        public SectionLayoutBox currentSectionLayoutBox;
        public bool IsHitTestVisible
        {
            get;
            set;
        }
        public string Name
        {
            get { return DefaultUILayers.SelectionLayer; }
        }

        public bool ShouldUpdateWhenNotInvalidated
        {
            get { return true; }
        }
        public bool ShouldClip
        {
            get { return false; }
        }

        public SelectionUILayer(IDocumentEditorPresenterContainer documentEditor)
        {
            this.documentSelection = documentEditor.Document.Selection;
            this.documentEditor = documentEditor;
            this.path = new Path();
            this.path.IsHitTestVisible = false;
            this.selectionContainer = new Canvas();
            this.selectionContainer.Children.Add(this.path);
            AutomationProperties.SetAutomationId(this.selectionContainer, this.Name);

            this.registeredInlineSelectionHandlers = new Dictionary<Type, IInlineSelectionHandler>();

            this.IsHitTestVisible = false;
            this.InitializeUI();
        }

        private void InitializeUI()
        {
            Binding binding = new Binding();
            binding.Source = this.documentEditor;
            binding.Path = new PropertyPath("SelectionFill");
            this.path.SetBinding(Shape.FillProperty, binding);

            binding = new Binding();
            binding.Source = this.documentEditor;
            binding.Path = new PropertyPath("SelectionStroke");
            this.path.SetBinding(Path.StrokeProperty, binding);
        }

        public void RegisterInlineSelectionHandler(Type inlineType, IInlineSelectionHandler selectionHandler)
        {
            // Indexer assignment adds or replaces, so a second registration for the same type
            // overwrites the first.
            this.registeredInlineSelectionHandlers[inlineType] = selectionHandler;
        }

        public void UnregisterInlineSelectionHandler(Type inlineType)
        {
            // Removing a type that was never registered has no effect.
            this.registeredInlineSelectionHandlers.Remove(inlineType);
        }

        public void UpdateViewPort(UILayerUpdateContext context)
        {
            // The section box is stored first because IsLayoutBoxInSection reads it during
            // UpdateUIViewPort.
            this.currentSectionLayoutBox = context.CurrentSectionBox;
            this.UpdateUIViewPort(context.ViewOffset, context.ViewPort);
        }

        public void UpdateUIViewPort(PointF viewOffset, RectangleF viewPort)
        {
            // Records whether a registered handler took over the selection display, so the path
            // geometry is emptied instead of drawing the selection a second time.
            bool inlineSelectionUpdated = false;

            Inline inline = this.documentSelection.GetSelectedSingleInline();
            // Handlers run only when the inline's first layout box belongs to the section being
            // updated; an inline from another section falls through to the geometry branch.
            if (inline != null && this.IsLayoutBoxInSection(inline.FirstLayoutBox))
            {
                IInlineSelectionHandler inlineSelection = null;
                this.registeredInlineSelectionHandlers.TryGetValue(inline.GetType(), out inlineSelection);

                if (inlineSelection != null)
                {
                    // Switching handlers hides the old one before the new one shows, so at most
                    // one handler's inline selection stays visible from this layer.
                    if (this.currentInlineSelectionHandler != null && this.currentInlineSelectionHandler != inlineSelection)
                    {
                        this.currentInlineSelectionHandler.HideSelection();
                    }
                    this.currentInlineSelectionHandler = inlineSelection;

                    this.currentInlineSelectionHandler.ShowInlineSelection(inline, this.documentEditor.IsReadOnly);
                    inlineSelectionUpdated = true;
                }
            }

            Geometry geometry = null;
            // There are three cases: an empty selection clears the path and hides any handler; a
            // handler-driven selection only clears the path; otherwise the handler is hidden and
            // the visible selection geometry is drawn.
            if (this.documentSelection.IsEmpty)
            {
                geometry = new PathGeometry();

                if (this.currentInlineSelectionHandler != null)
                {
                    this.currentInlineSelectionHandler.HideSelection();
                }
            }
            else if (inlineSelectionUpdated)
            {
                geometry = new PathGeometry();
            }
            else
            {
                if (this.currentInlineSelectionHandler != null)
                {
                    this.currentInlineSelectionHandler.HideSelection();
                }
                geometry = this.documentSelection.GetVisibleSelectionGeometry(viewPort);
            }

            this.path.Data = geometry;

            // The offset is negated: with a view offset of (0, 300), the container moves up by
            // 300, so geometry at document y 350 appears at y 50 in the view.
            TranslateTransform transform = new TranslateTransform();
            transform.X = -viewOffset.X;
            transform.Y = -viewOffset.Y;
            this.selectionContainer.RenderTransform = transform;
        }

        /// <summary>
        /// Climbs Parent links to the nearest SectionLayoutBox, which may be the box itself, and
        /// compares it by reference with the current section. If no such ancestor exists, or the
        /// box is null, the result is false while a current section is set.
        /// </summary>
        private bool IsLayoutBoxInSection(LayoutBox inlineBox)
        {
            if (this.currentSectionLayoutBox == null)
            {
                return true;
            }

            LayoutBox temp = inlineBox;
            while (temp != null && !(temp is SectionLayoutBox))
            {
                temp = temp.Parent;
            }

            return this.currentSectionLayoutBox == temp;
        }

        /// <summary>
        /// Added children share the container with the path, so they also move with the view-offset
        /// transform.
        /// </summary>
        internal void AddChild(UIElement child)
        {
            this.selectionContainer.Children.Add(child);
        }

        public void ClearChildren()
        {
        }

        public void ArrangeChildren()
        {
        }

        public UIElement GetLayerUIElement()
        {
            return this.selectionContainer;
        }

        public void DoOnPresentationChanged()
        {
        }
    }
}
