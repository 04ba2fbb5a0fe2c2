/*
 * Lays out an inline container that hosts a UI element as one read-only box in a line of text that
 * cannot be split. The box's size comes from the container's Width and Height, and its baseline
 * offset is the full height. It counts as one caret position and cannot create layout elements or
 * boxes from content. GetUIElement hands the hosted element out and links it back to this box.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;
using System.Windows.Forms;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinControls.RichTextEditor.UI;
using UIElement = Telerik.WinControls.RichTextEditor.UI.UIElement;

namespace Telerik.WinForms.Documents.Layout
{
    public class UIElementLayoutBox : InlineLayoutBox
    {
        internal override bool UsesRecycling { get { return false; } }

        public override bool IsReadonly { get { return true; } }

        public override bool HasWidthAtTheEndOfLine
        {
            get { return true; }
        }

        public override bool IsSplittable { get { return false; } }

        /// <summary>
        /// The box contributes no characters to the line's text, and assigning text to it throws.
        /// </summary>
        public override string Text
        {
            get
            {
                return string.Empty;
            }
            set
            {
                throw new NotSupportedException();
            }
        }

        protected override bool CanCreateLayoutBoxesFromContent
        {
            get { return false; }
        }

        public Telerik.WinForms.Documents.Model.InlineUIContainer AssociatedUIElementInline
        {
            set
            {
                this.AssociatedDocumentElement = value;
            }
            get
            {
                return (Telerik.WinForms.Documents.Model.InlineUIContainer)this.AssociatedDocumentElement;
            }
        }

        public override float BaselineOffset
        {
            // The offset equals the container's whole height rather than a font metric.
            get { return (float)this.AssociatedUIElementInline.Height; }
        }

        public override int PositionsCountInBox
        {
            get { return 1; }
        }

        public UIElementLayoutBox(DocumentElement parentElement, DocumentStructureCollection collection)
            : base(parentElement, collection, false)
        {
        }

        public override LayoutElement CreateLayoutElement()
        {
            throw new NotSupportedException();
        }

        public override string ToString()
        {
            return "\"" + this.AssociatedUIElementInline + "\"";
        }

        /// <summary>
        /// Links the element back to this box and clears the removed flag on the container's first
        /// layout box, so the element counts as present again before it is returned.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.UIElement GetUIElement()
        {
            Telerik.WinControls.RichTextEditor.UI.UIElement element = this.AssociatedUIElementInline.UiElement;
            element.SetAssociatedLayoutBox(this);
            AssociatedUIElementInline.FirstLayoutBox.IsRemoved = false;
            return element;
        }

        /// <summary>
        /// The available size is ignored, so the box always measures at the container's own width
        /// and height and a wide element is not shrunk to fit the line.
        /// </summary>
        protected override Telerik.WinForms.Documents.Model.SizeF MeasureOverride(Telerik.WinForms.Documents.Model.SizeF availableSize)
        {
            return new Telerik.WinControls.RichTextEditor.UI.Size(this.AssociatedUIElementInline.Width, this.AssociatedUIElementInline.Height).ToSizeF();
        }
    }
}
