/*
 * Base element for document sections. The constructor creates a Canvas and adds it as a child, and
 * the protected Panel property gives subclasses that same Canvas for placing content.
 */
using System.Drawing.Drawing2D;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.Paint;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.Primitives.PaintParticipant;
using Telerik.WinControls.Themes;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public abstract class SectionUIBase : FrameworkElement
    {
        private Canvas canvas;

        protected Panel Panel
        {
            get
            {
                return canvas;
            }
        }

        public SectionUIBase()
        {
            canvas = new Canvas();
            Children.Add(canvas);
        }
    }
}
