/*
 * Floating block whose Content is an InlineUIContainer, so a hosted UI element can float in the
 * document. The constructors create an empty container, wrap a given element at a given size, or
 * copy another container's properties.
 */
using System.Windows.Markup;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    [ContentProperty("UIContainer")]
    public class FloatingUIContainer : FloatingBlock
    {
        public InlineUIContainer UIContainer
        {
            get
            {
                // The cast throws if Content holds anything other than an InlineUIContainer.
                return (InlineUIContainer)this.Content;
            }
            set
            {
                this.Content = value;
            }
        }

        /// <summary>
        /// Reports false, so these floating containers are marked as not copyable.
        /// </summary>
        public override bool IsCopyable
        {
            get
            {
                return false;
            }
        }

        public FloatingUIContainer()
        {
            this.UIContainer = new InlineUIContainer();
        }

        public FloatingUIContainer(FloatingUIContainer other)
        {
            this.CopyPropertiesFrom(other);
        }

        public FloatingUIContainer(UIElement uiElement, Size size)
        {
            this.UIContainer = new InlineUIContainer(uiElement, size);
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new FloatingUIContainer();
        }
    }
}
