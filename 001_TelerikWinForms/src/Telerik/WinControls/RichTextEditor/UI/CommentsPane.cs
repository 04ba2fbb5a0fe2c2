/*
 * A pane element that tracks whether the mouse is over it through the IsMouseIndirectlyOver
 * property, which is set on enter and recomputed on leave.
 */
using System;
using System.ComponentModel;

using Telerik.WinForms.Documents.Layout;
using Rectangle = System.Drawing.Rectangle;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class CommentsPane : FrameworkElement
    {
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public static readonly RadProperty IsMouseIndirectlyOverProperty = RadProperty.Register(
            "IsMouseIndirectlyOver", typeof(bool), typeof(CommentsPane), new RadPropertyMetadata(false));

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public bool IsMouseIndirectlyOver
        {
            get
            {
                return (bool)GetValue(IsMouseIndirectlyOverProperty);
            }
            set
            {
                SetValue(IsMouseIndirectlyOverProperty, value);
            }
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            this.IsMouseIndirectlyOver = true;
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // Instead of setting false, checks whether the cursor, converted from screen to local
            // coordinates, still lies within the pane's own size. The flag therefore stays true
            // when MouseLeave is raised while the cursor is still inside the pane.
            this.IsMouseIndirectlyOver = new System.Drawing.Rectangle(System.Drawing.Point.Empty, this.Bounds.Size).Contains(this.PointFromScreen(System.Windows.Forms.Control.MousePosition));
        }
    }
}
