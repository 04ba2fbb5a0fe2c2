/*
 * Hosts one RadElement inside the rich text editor's layout and sizes it from the
 * InlineUIContainer attached to this element through the AssociatedInlineUIContainer property.
 * Measuring passes the container's Size to each child and reports that size, and arranging centers
 * the children within the final size. Without an attached container, both steps fall back to the
 * base layout. Themes are applied to the children once the element gets a parent.
 */
using Telerik.WinControls.Design;
using System.Drawing;
using Telerik.WinControls.Paint;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class RadElementUIContainer : FrameworkElement
    {
        private RadElement element;

        public RadElement Element
        {
            get
            {
                return this.element;
            }
        }

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.Alignment = ContentAlignment.MiddleCenter;
        }

        public RadElementUIContainer(RadElement element)
        {
            this.element = element;
            // Adds the wrapped element as a child here, so measuring and arranging work on it.
            this.Children.Add(this.element);
        }

        protected override void OnParentChanged(RadElement previousParent)
        {
            base.OnParentChanged(previousParent);
            // Nothing is themed when the element is being removed from its parent.
            if (this.Parent == null)
            {
                return;
            }
            foreach (RadElement child in this.Children)
            {
                this.ElementTree.ApplyThemeToElement(child);
            }
        }

        private Telerik.WinForms.Documents.Model.InlineUIContainer InlineUIContainer
        {
            get
            {
                return this.GetValue(Telerik.WinForms.Documents.Model.InlineUIContainer.AssociatedInlineUIContainer) as Telerik.WinForms.Documents.Model.InlineUIContainer;
            }
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            Telerik.WinForms.Documents.Model.InlineUIContainer inlineUIContainer = this.InlineUIContainer;
            if (inlineUIContainer != null)
            {
                Size size = inlineUIContainer.Size;
                foreach (RadElement child in this.Children)
                {
                    child.Measure((SizeF)size);
                }
                return (SizeF)size;
            }

            return base.MeasureOverride(availableSize);
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            Telerik.WinForms.Documents.Model.InlineUIContainer inlineUIContainer = this.InlineUIContainer;
            if (inlineUIContainer != null)
            {
                // Centers the child: with a final size of 100 by 40 and a container of 60 by 20,
                // the child is placed at (20, 10) with size 60 by 20.
                PointF childOffsetToCenter = new PointF((float)((finalSize.Width - inlineUIContainer.Width) / 2), (float)((finalSize.Height - inlineUIContainer.Height) / 2));
                SizeF childSize = new SizeF((float)inlineUIContainer.Width, (float)inlineUIContainer.Height);
                RectangleF elementSize = new RectangleF(childOffsetToCenter, childSize);

                foreach (RadElement child in this.Children)
                {
                    child.Arrange(elementSize);
                }

                // Returns the child size rather than finalSize.
                return childSize;
            }

            return base.ArrangeOverride(finalSize);
        }
    }
}
