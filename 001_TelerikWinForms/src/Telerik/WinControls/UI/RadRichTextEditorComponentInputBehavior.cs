/*
 * Routes mouse input for the rich text editor control. Each handler first hit-tests the pointer,
 * and if the element there sits inside a RadElementUIContainer, the event goes to the base
 * behavior unchanged. Otherwise the event is wrapped in MouseButtonEventArgs and marked handled
 * when the pointer is over either of the owner's scrollbars. The base handler then receives the
 * wrapper, and the wrapper's Handled flag becomes the return value. Click and double-click also
 * dispatch the wrapper to the selected element, the captured element or the element under the
 * pointer.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using System.Windows.Forms;
using Telerik.WinControls;
using System.Drawing;

namespace Telerik.WinControls.UI
{
    public class RadRichTextEditorComponentInputBehavior : ComponentInputBehavior
    {
        /// <summary>
        /// Null when the owner is not a RadRichTextEditor; IsMouseOverScrollbar then returns false,
        /// so no event is marked handled for the scrollbars.
        /// </summary>
        RadRichTextEditor ownerRtb;

        public RadRichTextEditorComponentInputBehavior(IComponentTreeHandler owner)
            : base(owner)
        {
            ownerRtb = owner as RadRichTextEditor;
        }

        public override bool OnMouseDown(MouseEventArgs e)
        {
            RadElement elementAtPoint = this.Owner.ElementTree.GetElementAtPoint(e.Location);
            // Elements hosted in a RadElementUIContainer get the raw event and skip the scrollbar
            // handling below.
            if (elementAtPoint != null && elementAtPoint.FindAncestor<RadElementUIContainer>() != null)
            {
                return base.OnMouseDown(e);
            }

            MouseButtonEventArgs args = new MouseButtonEventArgs(e);

            if (this.IsMouseOverScrollbar(e))
            {
                args.Handled = true;
            }

            // The base result is discarded; the method reports the wrapper's Handled flag instead.
            base.OnMouseDown(args);
            return args.Handled;
        }

        /// <summary>
        /// Checks the vertical bar first and the horizontal bar only on a miss; both rectangles are
        /// compared against the event location in control coordinates.
        /// </summary>
        protected virtual bool IsMouseOverScrollbar(MouseEventArgs e)
        {
            if (ownerRtb == null)
            {
                return false;
            }

            System.Drawing.Rectangle controlBoundingRectangle = ownerRtb.RichTextBoxElement.VerticalScrollBar.ControlBoundingRectangle;
            if (!controlBoundingRectangle.Contains(e.Location))
            {
                System.Drawing.Rectangle rectangle2 = ownerRtb.RichTextBoxElement.HorizontalScrollBar.ControlBoundingRectangle;
                return rectangle2.Contains(e.Location);
            }
            return true;
        }

        public override bool OnMouseMove(MouseEventArgs e)
        {
            RadElement elementAtPoint = this.Owner.ElementTree.GetElementAtPoint(e.Location);
            if (elementAtPoint != null && elementAtPoint.FindAncestor<RadElementUIContainer>() != null)
            {
                return base.OnMouseMove(e);
            }

            MouseButtonEventArgs args = new MouseButtonEventArgs(e);

            if (ownerRtb != null && this.IsMouseOverScrollbar(e))
            {
                // Resets the cursor so the editor's own cursor is not shown over a scrollbar.
                ownerRtb.Cursor = Cursors.Default;
                args.Handled = true;
            }

            // While a scrollbar thumb or scrollbar element holds capture, moves are marked handled
            // even after the pointer leaves the scrollbar's bounds during a drag.
            if (this.ItemCapture is ScrollBarThumb || this.ItemCapture is RadScrollBarElement)
            {
                args.Handled = true;
            }
            
            base.OnMouseMove(args);
            return args.Handled;
        }

        public override bool OnMouseUp(MouseEventArgs e)
        {
            RadElement elementAtPoint = this.Owner.ElementTree.GetElementAtPoint(e.Location);
            if (elementAtPoint != null && elementAtPoint.FindAncestor<RadElementUIContainer>() != null)
            {
                return base.OnMouseUp(e);
            }

            MouseButtonEventArgs args = new MouseButtonEventArgs(e);

            // The scrollbar check runs when there is no editor owner, when the control lacks
            // capture, or when a scrollbar item holds capture; a release while the editor holds
            // capture for another item is never marked handled.
            if (ownerRtb == null || (!ownerRtb.Capture || this.ItemCapture is ScrollBarThumb || this.ItemCapture is RadScrollBarElement))
            {
                if (this.IsMouseOverScrollbar(e))
                {
                    args.Handled = true;
                }                
            }

            base.OnMouseUp(args);
            return args.Handled;
        }

        public override bool OnMouseWheel(MouseEventArgs e)
        {
            // Wheel events are wrapped without any scrollbar or hosted-element check.
            MouseButtonEventArgs args = new MouseButtonEventArgs(e);
            return base.OnMouseWheel(args);
        }

        public override bool OnClick(EventArgs e)
        {
            // Click arguments carry no location, so the cursor position is read and converted to
            // client coordinates for the hit test.
            RadElement elementAtPoint = this.Owner.ElementTree.GetElementAtPoint(this.OwnerControl.PointToClient(Control.MousePosition));
            if (elementAtPoint != null && elementAtPoint.FindAncestor<RadElementUIContainer>() != null)
            {
                return base.OnClick(e);
            }
            
            MouseButtonEventArgs args = new MouseButtonEventArgs(e as MouseEventArgs);

            if (this.IsMouseOverScrollbar(args))
            {
                args.Handled = true;
            }

            // The base receives the original arguments, while the wrapper with its Handled flag
            // goes to the element dispatch below.
            base.OnClick(e);
            if (!Enable)
            {
                return false;
            }

            if (!DisableMouseEvents)
            {
                // Dispatch order: the selected element, then the captured item if the control
                // holds capture, then the element hit-tested from the root at the wrapper's
                // location.
                if (SelectedElement != null)
                {
                    SelectedElement.CallDoClick(args);
                }
                else if (this.OwnerControl.Capture && ItemCapture != null)
                {
                    ItemCapture.CallDoClick(args);
                }
                else if (Owner != null)
                {
                    ComponentThemableElementTree elementTree = Owner.ElementTree;
                    RadElement elementAtPoint1 = elementTree.GetElementAtPoint(elementTree.RootElement, args.Location, null);
                    if (elementAtPoint1 != null)
                        elementAtPoint1.CallDoClick(args);
                }
            }
            // Always reports the click as not handled, whichever branch ran.
            return false;
        }

        public override bool OnDoubleClick(EventArgs e)
        {
            // Mirrors OnClick, dispatching through CallDoDoubleClick instead.
            RadElement elementAtPoint = this.Owner.ElementTree.GetElementAtPoint(this.OwnerControl.PointToClient(Control.MousePosition));
            if (elementAtPoint != null && elementAtPoint.FindAncestor<RadElementUIContainer>() != null)
            {
                return base.OnDoubleClick(e);
            }

            MouseButtonEventArgs args = new MouseButtonEventArgs(e as MouseEventArgs);

            if (this.IsMouseOverScrollbar(args))
            {
                args.Handled = true;
            }

            base.OnDoubleClick(e);

            if (!Enable)
            {
                return false;
            }

            if (!DisableMouseEvents)
            {
                if (SelectedElement != null)
                {
                    SelectedElement.CallDoDoubleClick(args);
                }
                else if (this.OwnerControl.Capture && ItemCapture != null)
                {
                    ItemCapture.CallDoDoubleClick(args);
                }
                else if (Owner != null)
                {
                    ComponentThemableElementTree elementTree = Owner.ElementTree;
                    RadElement elementAtPoint1 = elementTree.GetElementAtPoint(elementTree.RootElement, args.Location, null);
                    if (elementAtPoint1 != null)
                        elementAtPoint1.CallDoDoubleClick(args);
                }
            }
            return false;
        }
    }
}
