/*
 * Models an inline document element that hosts a UI element at an explicit width and height.
 * Assigning the UI element links it back to this container through the AssociatedInlineUIContainer
 * attached property, which the static get and set helpers read and write. Changing Width or Height
 * invalidates the associated layout boxes, while the constructors and property copying assign the
 * fields directly without invalidating. Copying passes along the same UI element reference rather
 * than a duplicate, and layout comes from a UIElementLayoutBox.
 */
using System.ComponentModel;
using System.Windows.Markup;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls;
using IUIElement = Telerik.WinControls.RichTextEditor.UI.UIElement;
using Size = Telerik.WinControls.RichTextEditor.UI.Size;

namespace Telerik.WinForms.Documents.Model
{
    [ContentProperty("UiElement")]
    public class InlineUIContainer : Inline
    {
        #region Fields

        /// <summary>
        /// Attached property on UI elements that points back to their container; its default is
        /// null, so elements never linked report no container.
        /// </summary>
        internal static readonly RadProperty AssociatedInlineUIContainer = RadProperty.RegisterAttached("AssociatedInlineUIContainer",
            typeof(InlineUIContainer), typeof(InlineUIContainer), new RadPropertyMetadata(null));

        private double width;
        private double height;
        private IUIElement uiElement; 
        #endregion

        #region Properties

        public IUIElement UiElement
        {
            get
            {
                return this.uiElement;
            }
            set
            {
                this.uiElement = value;
                // A null element is stored but not linked, so clearing the element leaves no
                // attached value to set.
                if (this.uiElement != null)
                {
                    this.uiElement.SetAssociatedInlineUIContainer(this);
                }
            }
        }
        
        public double Width
        {
            get
            {
                return this.width;
            }
            set
            {
                this.width = value;
                // Any width change, even to the same value, invalidates layout so the boxes are
                // measured again.
                this.InvalidateAssociatedBoxesLayout();
            }
        }

        public double Height
        {
            get
            {
                return this.height;
            }
            set
            {
                this.height = value;
                this.InvalidateAssociatedBoxesLayout();
            }
        }

        public Size Size
        {
            get
            {
                // Built fresh from the two fields on each read, so changing the returned value
                // does not resize the container.
                return new Size(this.width, this.height);
            }
        }

        public override bool IsCopyable
        {
            get
            {
                return false;
            }
        } 
        #endregion

        [EditorBrowsable(EditorBrowsableState.Never)]
        public InlineUIContainer()
        {
        }

        public InlineUIContainer(IUIElement uiElement, Size size)
        {
            this.UiElement = uiElement;
            // Fields are set directly here, skipping the layout invalidation that the Width and
            // Height setters perform.
            this.width = size.Width;
            this.height = size.Height;
        }

        public InlineUIContainer(InlineUIContainer originalInline)
            : base()
        {
            this.CopyPropertiesFrom(originalInline);
        }

        /// <summary>
        /// Intentionally empty: this inline has no child content, only properties.
        /// </summary>
        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new InlineUIContainer();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            // Direct cast, so copying from any other element type throws InvalidCastException.
            InlineUIContainer documentElement = (InlineUIContainer)fromElement;
            this.width = documentElement.Width;
            this.height = documentElement.Height;
            this.CopyUIElementFromOverride(documentElement);
        }
        
        protected virtual void CopyUIElementFromOverride(InlineUIContainer fromUIContainer)
        {
            // Goes through the setter, so the shared UI element is linked to this container, the
            // one receiving the copy.
            this.UiElement = fromUIContainer.UiElement;
        }
        
        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return new UIElementLayoutBox(this, documentCollection);
        }

        internal static InlineUIContainer GetAssociatedInlineUIContainer(IUIElement element)
        {
            return (InlineUIContainer)element.GetValue(InlineUIContainer.AssociatedInlineUIContainer);
        }

        internal static void SetAssociatedInlineUIContainer(IUIElement element, InlineUIContainer value)
        {
            // Null elements are skipped silently instead of throwing.
            if (element != null)
            {
                element.SetValue(InlineUIContainer.AssociatedInlineUIContainer, value);
            }
        }
    }
}
