/*
 * Hosts a 3×3 grid of image toggle buttons that picks a cell's horizontal and vertical content
 * alignment together. CreateChildElements builds a vertical stack of three horizontal rows and
 * fills them with nine buttons. It lists the buttons in row order and wires each one to one shared
 * ToggleStateChanged handler. When a button turns on, the handler switches every other button off,
 * takes the horizontal alignment from the button's column and the vertical one from its row, and
 * raises AlignmentChanged. SetSelected works the other way: it stores a given pair and turns on
 * the matching button.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using Telerik.WinControls.UI;
using Telerik.WinControls;
using Telerik.WinControls.Enumerations;
using Telerik.WinControls.UI.Core;
using Telerik.WinForms.Documents.Layout;
using System.Collections.Generic;
using Telerik.WinControls.Layouts;
using Enumerations = Telerik.WinControls.Enumerations;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    public class CellContentAlignmentMenuItem : RadMenuItemBase
    {
        /// <summary>
        /// Outer vertical container holding the three rows; the first row is the top of the grid
        /// and the third is the bottom.
        /// </summary>
        StackLayoutElement stack;
        StackLayoutElement firstRow;
        StackLayoutElement secondRow;
        StackLayoutElement thirdRow;
        
        /// <summary>
        /// The nine cell buttons, named by row then column. The row decides the vertical alignment
        /// and the column decides the horizontal one.
        /// </summary>
        RadToggleButtonElement topLeft;
        RadToggleButtonElement topCenter;
        RadToggleButtonElement topRight;
        RadToggleButtonElement middleLeft;
        RadToggleButtonElement middleCenter;
        RadToggleButtonElement middleRight;
        RadToggleButtonElement bottomLeft;
        RadToggleButtonElement bottomCenter;
        RadToggleButtonElement bottomRight;

        /// <summary>
        /// Hold the current pair of alignments. They change only in SetSelected and in the toggle
        /// handler, and keep their enum defaults until one of those runs.
        /// </summary>
        RadTextAlignment hAlignment;
        RadVerticalAlignment vAlignment;

        /// <summary>
        /// The same nine buttons in row-major order (top-left first, bottom-right last). The
        /// handler and SelectedButton walk this list to treat the buttons as one exclusive group.
        /// </summary>
        List<RadToggleButtonElement> allButtons;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();

            // Stretching in both directions lets the grid fill the menu item instead of shrinking
            // to its content.
            this.stack = new StackLayoutElement();
            this.stack.StretchHorizontally = true;
            this.stack.StretchVertically = true;
            this.stack.Orientation = Orientation.Vertical;
            
            this.firstRow = new StackLayoutElement();
            this.firstRow.StretchHorizontally = true;
            this.firstRow.StretchVertically = true;
            this.firstRow.Orientation = Orientation.Horizontal;

            this.secondRow = new StackLayoutElement();
            this.secondRow.StretchHorizontally = true;
            this.secondRow.StretchVertically = true;
            this.secondRow.Orientation = Orientation.Horizontal;

            this.thirdRow = new StackLayoutElement();
            this.thirdRow.StretchHorizontally = true;
            this.thirdRow.StretchVertically = true;
            this.thirdRow.Orientation = Orientation.Horizontal;

            // Rows are added top to bottom, so their order here is the vertical order on screen.
            this.stack.Children.AddRange(firstRow, secondRow, thirdRow);
            this.Children.Add(stack);

            topLeft = new RadToggleButtonElement();
            // topLeft starts checked. This is set before the handlers are attached at the end of
            // the method, so it does not pass through toggleButton_ToggleStateChanged.
            topLeft.ToggleState = Enumerations.ToggleState.On;
            topLeft.DisplayStyle = DisplayStyle.Image;
            topLeft.Image = Telerik.WinControls.UI.Properties.Resources.LeftTopCellAlignment16;
            topLeft.ImageAlignment = ContentAlignment.MiddleCenter;

            topCenter = new RadToggleButtonElement();
            topCenter.DisplayStyle = DisplayStyle.Image;
            topCenter.Image = Telerik.WinControls.UI.Properties.Resources.CenterTopCellAlignment16;
            topCenter.ImageAlignment = ContentAlignment.MiddleCenter;

            topRight = new RadToggleButtonElement();
            topRight.DisplayStyle = DisplayStyle.Image;
            topRight.Image = Telerik.WinControls.UI.Properties.Resources.RightTopCellAlignment16;
            topRight.ImageAlignment = ContentAlignment.MiddleCenter;

            middleLeft = new RadToggleButtonElement();
            middleLeft.DisplayStyle = DisplayStyle.Image;
            middleLeft.Image = Telerik.WinControls.UI.Properties.Resources.LeftMiddleCellAlignment16;
            middleLeft.ImageAlignment = ContentAlignment.MiddleCenter;

            middleCenter = new RadToggleButtonElement();
            middleCenter.DisplayStyle = DisplayStyle.Image;
            middleCenter.Image = Telerik.WinControls.UI.Properties.Resources.CenterMiddleCellAlignment16;
            middleCenter.ImageAlignment = ContentAlignment.MiddleCenter;

            middleRight = new RadToggleButtonElement();
            middleRight.DisplayStyle = DisplayStyle.Image;
            middleRight.Image = Telerik.WinControls.UI.Properties.Resources.RightMiddleCellAlignment16;
            middleRight.ImageAlignment = ContentAlignment.MiddleCenter;

            bottomLeft = new RadToggleButtonElement();
            bottomLeft.DisplayStyle = DisplayStyle.Image;
            bottomLeft.Image = Telerik.WinControls.UI.Properties.Resources.LeftBottomCellAlignment16;
            bottomLeft.ImageAlignment = ContentAlignment.MiddleCenter;

            bottomCenter = new RadToggleButtonElement();
            bottomCenter.DisplayStyle = DisplayStyle.Image;
            bottomCenter.Image = Telerik.WinControls.UI.Properties.Resources.CenterBottomCellAlignment16;
            bottomCenter.ImageAlignment = ContentAlignment.MiddleCenter;

            bottomRight = new RadToggleButtonElement();
            bottomRight.DisplayStyle = DisplayStyle.Image;
            bottomRight.Image = Telerik.WinControls.UI.Properties.Resources.RightBottomCellAlignment16;
            bottomRight.ImageAlignment = ContentAlignment.MiddleCenter;

            // Each row gets its buttons in left, center, right order, matching the column meaning
            // used by the handler.
            firstRow.Children.AddRange(topLeft, topCenter, topRight);
            secondRow.Children.AddRange(middleLeft, middleCenter, middleRight);
            thirdRow.Children.AddRange(bottomLeft, bottomCenter, bottomRight);

            allButtons = new List<RadToggleButtonElement>();
            allButtons.Add(topLeft);
            allButtons.Add(topCenter);
            allButtons.Add(topRight);
            allButtons.Add(middleLeft);
            allButtons.Add(middleCenter);
            allButtons.Add(middleRight);
            allButtons.Add(bottomLeft);
            allButtons.Add(bottomCenter);
            allButtons.Add(bottomRight);

            // All nine buttons share one handler. It tells them apart by comparing the sender
            // reference against the fields.
            topLeft.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            topCenter.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            topRight.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            middleLeft.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            middleCenter.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            middleRight.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            bottomLeft.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            bottomCenter.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
            bottomRight.ToggleStateChanged += new StateChangedEventHandler(toggleButton_ToggleStateChanged);
        }

        /// <summary>
        /// Returns the stored value rather than reading it from the buttons, so it reflects the
        /// last SetSelected call or the last button turned on.
        /// </summary>
        public RadTextAlignment HorizontalAlignment
        {
            get
            {
                return this.hAlignment;
            }
        }

        public RadVerticalAlignment VerticalAlignment
        {
            get
            {
                return this.vAlignment;
            }
        }

        /// <summary>
        /// Returns the first button in allButtons whose state is On, or null when none is. The
        /// handler ignores a button turning off, so clicking the checked button off can leave none
        /// selected.
        /// </summary>
        public RadToggleButtonElement SelectedButton
        {
            get
            {
                foreach (RadToggleButtonElement button in this.allButtons)
                {
                    if (ToggleState.On == button.ToggleState)
                    {
                        return button;
                    }
                }

                return null;
            }
        }

        public event EventHandler AlignmentChanged;

        /// <summary>
        /// The sender argument is not forwarded; subscribers always receive this menu item as the
        /// sender.
        /// </summary>
        protected virtual void OnAlignmentChanged(object sender, EventArgs e)
        {
            if(this.AlignmentChanged != null)
            {
                this.AlignmentChanged(this, e);
            }
        }

        /// <summary>
        /// The fields are assigned before any button changes, so they hold the new pair even when
        /// no button matches it.
        /// </summary>
        public void SetSelected(RadTextAlignment horizontalAlignment, RadVerticalAlignment verticalAlignment)
        {
            this.hAlignment = horizontalAlignment;
            this.vAlignment = verticalAlignment;

            // The outer switch picks the row from the vertical alignment and the inner one picks
            // the column from the horizontal alignment. For example, Center and Right select
            // middleRight. For any value other than the three handled on either axis, no button is
            // touched and the previously checked button stays On.
            switch (verticalAlignment)
            {
                case RadVerticalAlignment.Top:
                    switch (horizontalAlignment)
                    {
                        case RadTextAlignment.Left:
                            // Turning a button on here, when its state changes, goes through
                            // toggleButton_ToggleStateChanged. That unchecks the others, writes
                            // the same pair again and raises AlignmentChanged.
                            topLeft.ToggleState = Enumerations.ToggleState.On;
                            break;
                        case RadTextAlignment.Center:
                            topCenter.ToggleState = Enumerations.ToggleState.On;
                            break;
                        case RadTextAlignment.Right:
                            topRight.ToggleState = Enumerations.ToggleState.On;
                            break;
                        default:
                            break;
                    }
                    break;
                case RadVerticalAlignment.Center:
                    switch (horizontalAlignment)
                    {
                        case RadTextAlignment.Left:
                            middleLeft.ToggleState = Enumerations.ToggleState.On;
                            break;
                        case RadTextAlignment.Center:
                            middleCenter.ToggleState = Enumerations.ToggleState.On;
                            break;
                        case RadTextAlignment.Right:
                            middleRight.ToggleState = Enumerations.ToggleState.On;
                            break;
                        default:
                            break;
                    }
                    break;
                case RadVerticalAlignment.Bottom:
                    switch (horizontalAlignment)
                    {
                        case RadTextAlignment.Left:
                            bottomLeft.ToggleState = Enumerations.ToggleState.On;
                            break;
                        case RadTextAlignment.Center:
                            bottomCenter.ToggleState = Enumerations.ToggleState.On;
                            break;
                        case RadTextAlignment.Right:
                            bottomRight.ToggleState = Enumerations.ToggleState.On;
                            break;
                        default:
                            break;
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Keeps the buttons mutually exclusive and turns the checked button's grid position into
        /// the alignment pair.
        /// </summary>
        void toggleButton_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            // Only a switch to On is acted on. Unchecking the other buttons below re-enters this
            // handler with Off, and those calls do nothing, so there is no recursion beyond one
            // level.
            if (ToggleState.On == args.ToggleState)
            {
                foreach (RadToggleButtonElement button in this.allButtons)
                {
                    // Reference comparison keeps the button that raised the event checked while
                    // all the others are set Off.
                    if (button != sender)
                    {
                        button.ToggleState = Enumerations.ToggleState.Off;
                    }
                }

                // The column gives the horizontal alignment: the left, center and right buttons of
                // every row map to Left, Center and Right.
                if(sender == this.topLeft || sender == this.middleLeft || sender == this.bottomLeft)
                {
                    this.hAlignment = RadTextAlignment.Left;
                }
                else if(sender == this.topCenter || sender == this.middleCenter || sender == this.bottomCenter)
                {
                    this.hAlignment = RadTextAlignment.Center;
                }
                else if (sender == this.topRight || sender == this.middleRight || sender == this.bottomRight)
                {
                    this.hAlignment = RadTextAlignment.Right;
                }

                // The row gives the vertical alignment. For example, bottomCenter yields Center
                // from its column here and Bottom from its row.
                if (sender == this.topLeft || sender == this.topCenter || sender == this.topRight)
                {
                    this.vAlignment = RadVerticalAlignment.Top;
                }
                else if (sender == this.middleLeft || sender == this.middleCenter || sender == this.middleRight)
                {
                    this.vAlignment = RadVerticalAlignment.Center;
                }
                else if (sender == this.bottomLeft || sender == this.bottomCenter || sender == this.bottomRight)
                {
                    this.vAlignment = RadVerticalAlignment.Bottom;
                }

                // The event is raised only after both fields are updated, so listeners reading
                // HorizontalAlignment and VerticalAlignment get a matching pair.
                this.OnAlignmentChanged(this, EventArgs.Empty);
            }
        }
    }
}
