/*
 * Tracks a caret as a character index within one span layout box and turns it into a screen point.
 * The index runs from 0 to the text length minus one, and is 0 for empty text. MoveToNext and
 * MoveToPrevious step one character and never go past the last one. Location measures the text
 * before the index to find the caret's x, and mirrors it for right-to-left boxes. MoveToLocation
 * does the reverse for a hit point.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.DocumentStructure;
using System;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Position Handler operating over a span layout box class
    /// </summary>
    public class SpanBoxPositionHandler : InlineBoxPositionHandler
    {
        #region Fields

        private int index;
        private readonly SpanLayoutBox spanBox;

        #endregion

        #region Constructors

        public SpanBoxPositionHandler(SpanLayoutBox spanBox) : base(spanBox)
        {
            this.spanBox = spanBox;
        }

        public SpanBoxPositionHandler(SpanBoxPositionHandler toCopy)
            : this(toCopy.spanBox)
        {
            this.index = toCopy.index;
        }

        #endregion

        public SpanLayoutBox CurrentSpanBox
        {
            get
            {
                return this.spanBox;
            }
        }

        public int CurrentPositionInSpanBox
        {
            get
            {
                return this.index;
            }
            // A null or empty text leaves the index unchanged without error. Otherwise any value
            // outside 0 to Length − 1 throws, so the index can name the last character but not the
            // slot after it.
            set
            {
                if (string.IsNullOrEmpty(this.spanBox.Text))
                {
                    return;
                }

                if (value < 0 || value >= this.spanBox.Text.Length)
                {
                    throw new IndexOutOfRangeException("The index must be grater than 0 and less then the length of text.");
                }

                this.index = value;
            }
        }

        public override PointF Location
        {
            get
            {
                RectangleF box = this.Box.ControlBoundingRectangle;

                SpanLayoutBox previousBox = this.spanBox.GetPreviousSibling() as SpanLayoutBox;

                // At index 0 the caret may belong at the edge of the previous span instead. This
                // applies when that span does not end a line and either this span does (enter,
                // break or end-of-cell) or the two run in opposite directions. The previous box's
                // left edge is used for right-to-left text and its right edge otherwise.
                if (previousBox != null && !this.IsEndOfLine(previousBox) && this.index == 0)
                {
                    if (this.IsEndOfLine(this.spanBox) || this.IsBoxRtl(previousBox) != this.IsBoxRtl())
                    {
                        if (this.IsBoxRtl(previousBox))
                        {
                            return new PointF(previousBox.BoundingRectangle.Left, previousBox.BoundingRectangle.Top);
                        }

                        return new PointF(previousBox.BoundingRectangle.Right, previousBox.BoundingRectangle.Top);
                    }
                }

                string text = this.spanBox.Text;
                // With empty text the index is 0, which lands here and puts the caret at the box's
                // top-right corner.
                if (this.index >= text.Length)
                {
                    return GetRoundedPoint(new PointF(box.Right, box.Top));
                }

                string substring = text.Substring(0, this.index);
                SizeF stringSize = RadTextMeasurer.Measure(substring, (Span)this.spanBox.AssociatedDocumentElement, Core.TextMeasurer.SubStringPosition.Start).Size;
                // Character spacing is added once per preceding character: index 3 with a measured
                // prefix of 20 and spacing 1 gives an offset of 23.
                stringSize.Width += this.spanBox.CharacterSpacing * this.index;
                PointF location = GetRoundedPoint(new PointF(box.Left + stringSize.Width, box.Top));

                // Right-to-left text grows from the right edge, so the prefix width is measured
                // back from it: with width 100 and offset 23 the caret sits at Left + 77, without
                // the 0.01 nudge.
                if (this.IsBoxRtl())
                {
                    return new PointF(box.Left + (box.Width - stringSize.Width), box.Top);
                }

                return location;
            }
        }

        public override bool CanMoveToNext
        {
            get
            {
                // False at the last character, and also for empty text, since Length − 1 is then
                // −1.
                return this.index < this.spanBox.Text.Length - 1;
            }
        }

        public override bool CanMoveToPrevious
        {
            get
            {
                return this.index > 0;
            }
        }

        public override PositionHandler Clone()
        {
            SpanBoxPositionHandler clone = new SpanBoxPositionHandler(this);
            return clone;
        }

        public override void MoveToNext()
        {
            if (this.CanMoveToNext)
            {
                this.index++;
            }
        }

        public override void MoveToPrevious()
        {
            if (this.CanMoveToPrevious)
            {
                this.index--;
            }
        }

        public override void MoveToFirst()
        {
            this.index = 0;
        }

        public override void MoveToLast()
        {
            this.index = Math.Max(this.spanBox.Text.Length - 1, 0);
        }

        /// <summary>
        /// The hit offset is taken from the right edge for right-to-left boxes and from the left
        /// edge otherwise. BinarySearchSplitIndex turns it into a character count, which is then
        /// clamped to the last index. Returns false when the point lies at or past the text's end:
        /// for "abc" a count of 3 sets index 2 and returns false.
        /// </summary>
        public bool MoveToLocation(PointF location)
        {
            float offsetX;
            if (this.IsBoxRtl())
            {
                offsetX = this.spanBox.ControlBoundingRectangle.Right - location.X;
            }
            else
            {
                offsetX = location.X - this.spanBox.ControlBoundingRectangle.Left;
            }
            int length = SpanLayoutBox.BinarySearchSplitIndex(this.spanBox, offsetX);

            this.CurrentPositionInSpanBox = Math.Min(Math.Max(this.spanBox.Text.Length - 1, 0), length);

            return length < this.spanBox.Text.Length;
        }

        private bool IsBoxRtl(SpanLayoutBox spanBox = null)
        {
            if (spanBox == null)
            {
                spanBox = this.CurrentSpanBox;
            }
            return spanBox.IsRtl;
        }

        #region Equals

        public override bool Equals(object obj)
        {
            SpanBoxPositionHandler candidate = obj as SpanBoxPositionHandler;
            if (candidate == null)
                return false;
            else
            {
                // Equal only when the base comparison holds and both point at the same character;
                // GetHashCode mixes the index in to match.
                return base.Equals(obj) && candidate.index == this.index;
            }
        }

        public override int GetHashCode()
        {
            return TelerikHelper.GetCombinedHashCode(base.GetHashCode(), this.index);
        }

        #endregion

        public override string ToString()
        {
            return this.spanBox.ToString() + "@" + this.index;
        }

        private static PointF GetRoundedPoint(PointF point)
        {
            // Used on left-to-right results in Location, nudging them 0.01 right and down.
            return new PointF(point.X + 0.01f, point.Y + 0.01f);
        }

        /// <summary>
        /// Only formatting symbol boxes whose text is the enter, page break, line break or
        /// end-of-cell visual count as ending a line.
        /// </summary>
        private bool IsEndOfLine(SpanLayoutBox spanBox)
        {
            if (spanBox is FormattingSymbolLayoutBox)
            {
                if (spanBox.Text == FormattingSymbolLayoutBox.ENTER_SYMBOL_VISUAL ||
                   spanBox.Text == FormattingSymbolLayoutBox.PAGE_BREAK_VISUAL ||
                    spanBox.Text == FormattingSymbolLayoutBox.LINE_BREAK_VISUAL ||
                    spanBox.Text == FormattingSymbolLayoutBox.END_OF_CELL_SYMBOL_VISUAL)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
