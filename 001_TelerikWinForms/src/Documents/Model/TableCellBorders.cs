namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.ComponentModel;

    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Model.Themes;

    /// <summary>
    /// Represents the borders of a <see cref="TableCell"/>.
    /// </summary>
    [TypeConverterAttribute(typeof(TableCellBordersConverter))]
    public class TableCellBorders
    {
        #region Fields
        /// <summary>
        /// Used to fill in any side that is passed as null, so no side of a border set is null
        /// after the null-filling constructor.
        /// </summary>
        internal static readonly Border DefaultBorder = new Border(0, BorderStyle.Inherit, Colors.Black);
        /// <summary>
        /// Shared default instance; safe to share because every border field is readonly.
        /// </summary>
        internal static readonly TableCellBorders DefaultTableCellBorders = new TableCellBorders();

        /// <summary>
        /// The hash is cached on the first GetHashCode call. The fields it uses are readonly, so it
        /// never needs resetting.
        /// </summary>
        private int cachedHash;
        private bool isCachedHashValid;

        private readonly Border top;
        private readonly Border bottom;
        private readonly Border left;
        private readonly Border right;

        private readonly Border insideHorizontal;
        private readonly Border insideVertical;
        #endregion

        #region Properties

        /// <summary>
        /// Gets the top border of the cell.
        /// </summary>
        public Border Top
        {
            get
            {
                return this.top;
            }
        }

        /// <summary>
        /// Gets the bottom border of the cell.
        /// </summary>
        public Border Bottom
        {
            get
            {
                return this.bottom;
            }
        }

        /// <summary>
        /// Gets the left border of the cell.
        /// </summary>
        public Border Left
        {
            get
            {
                return this.left;
            }
        }

        /// <summary>
        /// Gets the right border of the cell.
        /// </summary>
        public Border Right
        {
            get
            {
                return this.right;
            }
        }

        /// <summary>
        /// Gets the inside horizontal border of the cell.
        /// </summary>
        public Border InsideHorizontal
        {
            get
            {
                return this.insideHorizontal;
            }
        }

        /// <summary>
        /// Gets the inside vertical border of the cell.
        /// </summary>
        public Border InsideVertical
        {
            get
            {
                return this.insideVertical;
            }
        }

        /// <summary>
        /// Gets the border that is on all sides of the cell.
        /// Returns null if top, bottom, left and right are not the same.
        /// </summary>
        public Border All
        {
            get
            {
                // Top is checked for null first because Equals is then called on it; the inside
                // borders are ignored here.
                if (this.Top != null &&
                    this.Top.Equals(this.Bottom) &&
                    this.Top.Equals(this.Left) &&
                    this.Top.Equals(this.Right))
                {
                    return this.Top;
                }

                return null;
            }
        }

        /// <summary>
        /// Gets the border that is on all sides of the cell, including the inside sides.
        /// Returns null if top, bottom, left, right and the inside borders are not the same.
        /// </summary>
        public Border AllIncludingInside
        {
            get
            {
                // Same check as All, but it also requires both inside borders to match Top.
                if (this.Top != null &&
                    this.Top.Equals(this.Bottom) &&
                    this.Top.Equals(this.Left) &&
                    this.Top.Equals(this.Right) &&
                    this.Top.Equals(this.InsideHorizontal) &&
                    this.Top.Equals(this.InsideVertical))
                {
                    return this.Top;
                }

                return null;
            }
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Gets a new instance of <see cref="TableCellBorders"/>, with the same border properties set,
        /// except for left where it sets <paramref name="newLeftBorder"/>
        /// </summary>
        /// <param name="newLeftBorder">The new left border.</param>
        public TableCellBorders SetLeft(Border newLeftBorder)
        {
            // Argument order is left, top, right, bottom. The other five sides are shared by
            // reference with this instance, not copied.
            return new TableCellBorders(newLeftBorder, this.Top, this.Right, this.Bottom, this.InsideHorizontal, this.InsideVertical);
        }

        /// <summary>
        /// Gets a new instance of <see cref="TableCellBorders"/>, with the same border properties set,
        /// except for top where it sets <paramref name="newTopBorder"/>.
        /// </summary>
        /// <param name="newTopBorder">The new top border.</param>
        /// <returns></returns>
        public TableCellBorders SetTop(Border newTopBorder)
        {
            // Leaves the current set unchanged and returns a new one, so instances stay immutable.
            return new TableCellBorders(this.Left, newTopBorder, this.Right, this.Bottom, this.InsideHorizontal, this.InsideVertical);
        }

        /// <summary>
        /// Gets a new instance of <see cref="TableCellBorders"/>, with the same border properties set,
        /// except for right where it sets <paramref name="newRightBorder"/>
        /// </summary>
        /// <param name="newRightBorder">The new right border.</param>
        /// <returns></returns>
        public TableCellBorders SetRight(Border newRightBorder)
        {
            return new TableCellBorders(this.Left, this.Top, newRightBorder, this.Bottom, this.InsideHorizontal, this.InsideVertical);
        }

        /// <summary>
        /// Gets a new instance of <see cref="TableCellBorders"/>, with the same border properties set,
        /// except for bottom where it sets <paramref name="newBottomBorder"/>
        /// </summary>
        /// <param name="newBottomBorder">The new bottom border.</param>
        /// <returns></returns>
        public TableCellBorders SetBottom(Border newBottomBorder)
        {
            return new TableCellBorders(this.Left, this.Top, this.Right, newBottomBorder, this.InsideHorizontal, this.InsideVertical);
        }

        /// <summary>
        /// Gets a new instance of <see cref="TableCellBorders"/>, with the same border properties set,
        /// except for <see cref="InsideHorizontal"/> where it sets <paramref name="newInsideHorizontal"/>.
        /// </summary>
        /// <param name="newInsideHorizontal">The new inside horizontal border.</param>
        /// <returns></returns>
        public TableCellBorders SetInsideHorizontal(Border newInsideHorizontal)
        {
            return new TableCellBorders(this.Left, this.Top, this.Right, this.Bottom, newInsideHorizontal, this.InsideVertical);
        }

        /// <summary>
        /// Gets a new instance of <see cref="TableCellBorders"/>, with the same border properties set,
        /// except for <see cref="InsideVertical"/> where it sets <paramref name="newInsideVertical"/>.
        /// </summary>
        /// <param name="newInsideVertical">The new inside vertical border.</param>
        /// <returns></returns>
        public TableCellBorders SetInsideVertical(Border newInsideVertical)
        {
            return new TableCellBorders(this.Left, this.Top, this.Right, this.Bottom, this.InsideHorizontal, newInsideVertical);
        }
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        public TableCellBorders()
            : this(DefaultBorder)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="all">All borders.</param>
        public TableCellBorders(Border all)
            : this(all, all, all, all)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="leftBorder">The left border.</param>
        /// <param name="topBorder">The top border.</param>
        /// <param name="rightBorder">The right border.</param>
        /// <param name="bottomBorder">The bottom border.</param>
        public TableCellBorders(Border leftBorder, Border topBorder, Border rightBorder, Border bottomBorder)
            : this(leftBorder, topBorder, rightBorder, bottomBorder, null, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="leftBorder">The left border.</param>
        /// <param name="topBorder">The top border.</param>
        /// <param name="rightBorder">The right border.</param>
        /// <param name="bottomBorder">The bottom border.</param>
        /// <param name="insideHorizontalBorder">The inside horizontal border.</param>
        /// <param name="insideVerticalBorder">The inside vertical border.</param>
        public TableCellBorders(Border leftBorder, Border topBorder, Border rightBorder, Border bottomBorder, Border insideHorizontalBorder, Border insideVerticalBorder)
        {
            // A null side becomes DefaultBorder, which keeps Equals and GetHashCode from failing
            // on null sides.
            this.left = leftBorder ?? DefaultBorder;
            this.top = topBorder ?? DefaultBorder;
            this.right = rightBorder ?? DefaultBorder;
            this.bottom = bottomBorder ?? DefaultBorder;
            this.insideHorizontal = insideHorizontalBorder ?? DefaultBorder;
            this.insideVertical = insideVerticalBorder ?? DefaultBorder;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="style">The border style.</param>
        /// <param name="color">The border color.</param>
        public TableCellBorders(BorderStyle style, Color color)
        {
            // All six sides share one Border instance built from the style and colour only.
            this.insideVertical = this.insideHorizontal = this.bottom = this.top = this.right = this.left = new Border(style, color);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="left">The left border width.</param>
        /// <param name="top">The top border width.</param>
        /// <param name="right">The right border width.</param>
        /// <param name="bottom">The bottom border width.</param>
        /// <param name="style">The border style.</param>
        /// <param name="color">The border color.</param>
        public TableCellBorders(float left, float top, float right, float bottom, BorderStyle style, Color color)
        {
            this.left = new Border(left, style, color);
            this.top = new Border(top, style, color);
            this.right = new Border(right, style, color);
            this.bottom = new Border(bottom, style, color);
            // Both inside borders take the bottom width.
            this.insideHorizontal = new Border(bottom, style, color);
            this.insideVertical = new Border(bottom, style, color);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="all">All border width.</param>
        /// <param name="style">The Border style</param>
        /// <param name="color">The border color.</param>
        public TableCellBorders(float all, BorderStyle style, Color color)
        {
            // All six sides share one Border instance with the given width, style and colour.
            this.insideVertical = this.insideHorizontal = this.bottom = this.top = this.right = this.left = new Border(all, style, color);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableCellBorders"/> class.
        /// </summary>
        /// <param name="other">The border to copy.</param>
        public TableCellBorders(TableCellBorders other)
        {
            // Each side is copied into a new Border, so the new set shares no Border instances
            // with the source.
            this.left = new Border(other.Left);
            this.top = new Border(other.Top);
            this.right = new Border(other.Right);
            this.bottom = new Border(other.Bottom);

            // An inside side of the source that is null is left null here rather than replaced
            // with DefaultBorder.
            if (other.InsideHorizontal != null)
            {
                this.insideHorizontal = new Border(other.InsideHorizontal);
            }
            if (other.InsideVertical != null)
            {
                this.insideVertical = new Border(other.InsideVertical);
            }
        }
        #endregion

        #region overrides

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" /> is equal to this instance.
        /// </summary>
        public override bool Equals(object obj)
        {
            var border = obj as TableCellBorders;
            if (border == null)
            {
                return false;
            }

            // Every side is compared by value. A null inside border, possible only through the
            // copy constructor, would throw here.
            return
                this.Left.Equals(border.Left) &&
                this.Top.Equals(border.Top) &&
                this.Right.Equals(border.Right) &&
                this.Bottom.Equals(border.Bottom) &&
                this.InsideHorizontal.Equals(border.InsideHorizontal) &&
                this.InsideVertical.Equals(border.InsideVertical);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        public override int GetHashCode()
        {
            // Two equal but separate instances each compute and cache their own hash, which is the
            // same value for both.
            if (this.isCachedHashValid)
            {
                return this.cachedHash;
            }

            // Unsynchronized, so concurrent first calls may both compute the hash; they compute
            // the same value.
            this.isCachedHashValid = true;
            return this.cachedHash = TelerikHelper.GetCombinedHashCode(this.Left, this.Top,
                                                                       this.Right, this.Bottom,
                                                                       this.InsideHorizontal, this.InsideVertical);
        }
        #endregion

    }
}
