/*
 * Contexts for the single-property change command, holding the target element, the new value, the
 * saved old value and whether the element is selected afterwards. The element reference is kept
 * only until the first execution, when it is turned into a hierarchical index and dropped; from
 * then on the command finds the element through ElementIndex. The predefined subclasses fix the
 * element type for images, floating blocks, sections, the document itself and any element's tag,
 * and the last three turn selection off.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Commands.Styles
{
    internal class ChangeDocumentElementSimplePropertyCommandContext<TElement, TProperty> : DocumentCommandContextBase
        where TElement: DocumentElement
    {
        /// <summary>
        /// Held only between construction and first execution; cleared once ElementIndex exists.
        /// </summary>
        TElement element;

        public HierarchicalIndex ElementIndex
        {
            get;
            set;
        }

        public TProperty NewValue
        {
            get;
            private set;
        }

        public TProperty OldValue
        {
            get;
            set;
        }

        public virtual bool ShouldSelectElement
        {
			// By default the changed element is selected after execute; subclasses override this
			// to keep the selection as it is.
			get { return true; }
        }

        public ChangeDocumentElementSimplePropertyCommandContext(RadDocument document, TElement element, TProperty newValue)
            : base(document)
        {
            Guard.ThrowExceptionIfNull(element, "element");

            this.element = element;
            this.NewValue = newValue;
        }

        protected override void InitializeContextBeforeFirstExecute()
        {
            // The index comes from the element's first layout box, and the reference is then
            // cleared so every later pass relies on the index alone.
            ElementIndex = HierarchicalIndex.GetHierarchicalIndexByBox(element.FirstLayoutBox, 0);
            element = default(TElement);
        }
    }

    #region Predefined Contexts
    
    internal class ChangeImagePropertyCommandContext<TProperty> : ChangeDocumentElementSimplePropertyCommandContext<ImageInline, TProperty>
    {
        public ChangeImagePropertyCommandContext(RadDocument document, ImageInline image, TProperty newValue)
            : base(document, image, newValue)
        {
        }
    }

    internal class ChangeFloatingBlockPropertyCommandContext<TProperty> : ChangeDocumentElementSimplePropertyCommandContext<FloatingBlock, TProperty>
    {
        public ChangeFloatingBlockPropertyCommandContext(RadDocument document, FloatingBlock block, TProperty newValue)
            : base(document, block, newValue)
        {
        }
    }

    internal class ChangeSectionPropertyCommandContext<TProperty> : ChangeDocumentElementSimplePropertyCommandContext<Section, TProperty>
    {
        public override bool ShouldSelectElement
        {
            get { return false; }
        }
        public ChangeSectionPropertyCommandContext(RadDocument document, Section section, TProperty newValue)
            : base(document, section, newValue)
        {
        }
    }

    internal class ChangeDocumentPropertyCommandContext<TProperty> : ChangeDocumentElementSimplePropertyCommandContext<RadDocument, TProperty>
    {
        public override bool ShouldSelectElement
        {
            get
            {
                return false;
            }
        }
        /// <summary>
        /// The document is passed as both the command's document and the element whose property
        /// changes.
        /// </summary>
        public ChangeDocumentPropertyCommandContext(RadDocument document, TProperty newValue)
            : base(document, document, newValue)
        {
        }
    }

    internal class ChangeDocumentElementTagCommandContext : ChangeDocumentElementSimplePropertyCommandContext<DocumentElement, string>
    {
        public override bool ShouldSelectElement
        {
            get
            {
                return false;
            }
        }
        public ChangeDocumentElementTagCommandContext(RadDocument document, DocumentElement element, string newValue)
            : base(document, element, newValue)
        {
        }
    }

    #endregion
}
