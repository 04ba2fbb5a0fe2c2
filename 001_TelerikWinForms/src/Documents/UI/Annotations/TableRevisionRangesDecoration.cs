/*
 * Tints table cells whose rows carry revision information. Each viewport update picks the visible
 * cell boxes whose row has revision info and lays a borderless rectangle over each cell's control
 * bounds. The colour comes from the owning RadRichTextBox's track-changes options for the revision
 * author. When the owner is not a RadRichTextBox, one of two fixed semi-transparent brushes is
 * used instead.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;
using System.Drawing;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;
using Rectangle = Telerik.WinControls.RichTextEditor.UI.Rectangle;
using RectangleF = Telerik.WinForms.Documents.Model.RectangleF;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    public class TableRevisionRangesDecoration : DecorationUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.TableRevisionRangesDecoration;
            }
        }

        public void CreateBoundariesUI(TableCellLayoutBox cellBox, UILayerUpdateContext context)
        {
            RectangleF boundingRect = cellBox.ControlBoundingRectangle;
            Rectangle backgroundRect = new Rectangle();
            backgroundRect.Width = boundingRect.Width;
            backgroundRect.Height = boundingRect.Height;

            // Owners of any other type fall back to the static brushes declared at the end of the
            // class.
            RadRichTextBox rtb = context.Presenter.Owner as RadRichTextBox;
            if(rtb != null)
            {
                string author = cellBox.AssociatedTableCell.Row.ElementRevisionInfo.RevisionInfo.Author;

                Color? backgroundColor = null;
                if (cellBox.AssociatedTableCell.Row.IsDeleted)
                {
                    backgroundColor = rtb.TrackChangesOptions.GetTableDeleteColor(author);
                }
                else
                {
                    backgroundColor = rtb.TrackChangesOptions.GetTableInsertColor(author);
                }

                // A missing colour for this author and change type means the cell gets no
                // rectangle at all.
                if(!backgroundColor.HasValue)
                {
                    return;
                }

                backgroundRect.Fill = new SolidBrush(backgroundColor.Value);
            }
            else
            {
                backgroundRect.Fill = cellBox.AssociatedTableCell.Row.IsDeleted ? DeletedBrush : InsertBrush;
            }

            backgroundRect.StrokeThickness = 0;

            Canvas.SetTop(backgroundRect, boundingRect.Top);
            Canvas.SetLeft(backgroundRect, boundingRect.Left);

            this.AddDecorationElement(backgroundRect);
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            // The filter drops rows without revision info, so CreateBoundariesUI can read the
            // author from it.
            foreach (TableCellLayoutBox cellBox in context.GetVisibleLayoutBoxes<TableCellLayoutBox>(c => c.AssociatedTableCell.Row.ElementRevisionInfo != null))
            {
                this.CreateBoundariesUI(cellBox, context);
            }
        }

        /// <summary>
        /// An alpha of 100 out of 255 keeps the cell content visible through the tint.
        /// </summary>
        private static readonly SolidBrush DeletedBrush = new SolidBrush(Color.FromArgb(100, 255, 76, 165));
        private static readonly SolidBrush InsertBrush = new SolidBrush(Color.FromArgb(100, 76, 165, 255));
    }
}
