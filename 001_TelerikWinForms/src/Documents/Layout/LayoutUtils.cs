using System;
using Telerik.WinForms.Documents.Model;
using ContentAlignment = System.Drawing.ContentAlignment;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>The layout elements' helpers: the largest size to measure in, and placing a size in a rectangle.</summary>
    internal static class LayoutUtils
    {
        public static readonly Telerik.WinControls.RichTextEditor.UI.Size MaxSize = new Telerik.WinControls.RichTextEditor.UI.Size(int.MaxValue, int.MaxValue);

        /// <summary>The rectangle of the size placed in the bounds as the alignment says (it may stick out of them).</summary>
        public static RectangleF Align(SizeF size, RectangleF bounds, ContentAlignment alignment)
        {
            float x = bounds.X, y = bounds.Y;
            switch (alignment)
            {
                case ContentAlignment.TopCenter:
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.BottomCenter:
                    x += (bounds.Width - size.Width) / 2;
                    break;
                case ContentAlignment.TopRight:
                case ContentAlignment.MiddleRight:
                case ContentAlignment.BottomRight:
                    x += bounds.Width - size.Width;
                    break;
            }

            switch (alignment)
            {
                case ContentAlignment.MiddleLeft:
                case ContentAlignment.MiddleCenter:
                case ContentAlignment.MiddleRight:
                    y += (bounds.Height - size.Height) / 2;
                    break;
                case ContentAlignment.BottomLeft:
                case ContentAlignment.BottomCenter:
                case ContentAlignment.BottomRight:
                    y += bounds.Height - size.Height;
                    break;
            }

            return new RectangleF(x, y, size.Width, size.Height);
        }
    }

    /// <summary>What a layout element does after its layout has finished.</summary>
    internal enum PerformLayoutType
    {
        None
    }
}

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>Conversion of a control padding to the document's padding.</summary>
    public static class PaddingExtensions
    {
        public static Padding ToPadding(this System.Windows.Forms.Padding padding)
        {
            return new Padding(padding.Left, padding.Top, padding.Right, padding.Bottom);
        }
    }
}
