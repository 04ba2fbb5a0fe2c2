/*
 * Holds the six borders of a table and produces new instances instead of changing one. Every
 * constructor funnels into the six-border constructor, which replaces any null argument with
 * DefaultBorder. Each Set* method passes the five unchanged borders plus the new one back through
 * that same constructor. The six properties are assigned only there, so Equals compares them pair
 * by pair and GetHashCode can compute its hash once and reuse it.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System.ComponentModel;

    using Telerik.WinControls.RichTextEditor.UI;

    /// <summary>
    /// The borders of a table: its four outer edges and the lines between its rows and columns. Immutable; the
    /// Set* methods return a changed copy.
    /// </summary>
    [TypeConverterAttribute(typeof(TableBordersConverter))]
    public class TableBorders
    {
        /// <summary>
        /// Zero width, style None, black. Because the constructor substitutes it for every null
        /// argument, no border property of a constructed instance is null.
        /// </summary>
        internal static readonly Border DefaultBorder = new Border(0, BorderStyle.None, Colors.Black);

        /// <summary>
        /// Hash of the six borders, computed on the first GetHashCode call; isCachedHashValid
        /// records whether that has happened yet.
        /// </summary>
        private int cachedHash;
        private bool isCachedHashValid;

        public TableBorders()
            : this(DefaultBorder)
        {
        }

        public TableBorders(Border all)
            : this(all, all, all, all, all, all)
        {
        }

        /// <summary>
        /// Sets only the outer edges; the inside borders are passed as null and so become
        /// DefaultBorder.
        /// </summary>
        public TableBorders(Border leftBorder, Border topBorder, Border rightBorder, Border bottomBorder)
            : this(leftBorder, topBorder, rightBorder, bottomBorder, null, null)
        {
        }

        public TableBorders(Border leftBorder, Border topBorder, Border rightBorder, Border bottomBorder, Border insideHorizontalBorder, Border insideVerticalBorder)
        {
            // A null argument means DefaultBorder here, so calling SetLeft(null) on any instance
            // yields a copy whose left edge is DefaultBorder.
            this.Left = leftBorder ?? DefaultBorder;
            this.Top = topBorder ?? DefaultBorder;
            this.Right = rightBorder ?? DefaultBorder;
            this.Bottom = bottomBorder ?? DefaultBorder;
            this.InsideHorizontal = insideHorizontalBorder ?? DefaultBorder;
            this.InsideVertical = insideVerticalBorder ?? DefaultBorder;
        }

        public TableBorders(float all, BorderStyle style, Color color)
            : this(new Border(all, style, color))
        {
        }

        /// <summary>
        /// Builds a new Border from each of other's six borders; other must not be null, since its
        /// properties are read before any check.
        /// </summary>
        public TableBorders(TableBorders other)
            : this(new Border(other.Left), new Border(other.Top), new Border(other.Right), new Border(other.Bottom),
                   new Border(other.InsideHorizontal), new Border(other.InsideVertical))
        {
        }

        public Border Top { get; private set; }
        public Border Bottom { get; private set; }
        public Border Left { get; private set; }
        public Border Right { get; private set; }
        public Border InsideHorizontal { get; private set; }
        public Border InsideVertical { get; private set; }

        /// <summary>
        /// The border all four outer edges share, or null when they differ.
        /// </summary>
        public Border All
        {
            get
            {
                // Compares Top with the other three using Border.Equals. For example, if Left, Top
                // and Right are equal but Bottom is thicker, the result is null, so callers must
                // treat null as mixed outer borders.
                if (this.Top.Equals(this.Bottom) && this.Top.Equals(this.Left) && this.Top.Equals(this.Right))
                {
                    return this.Top;
                }

                return null;
            }
        }

        public TableBorders SetLeft(Border border)
        {
            return new TableBorders(border, this.Top, this.Right, this.Bottom, this.InsideHorizontal, this.InsideVertical);
        }

        public TableBorders SetTop(Border border)
        {
            return new TableBorders(this.Left, border, this.Right, this.Bottom, this.InsideHorizontal, this.InsideVertical);
        }

        public TableBorders SetRight(Border border)
        {
            return new TableBorders(this.Left, this.Top, border, this.Bottom, this.InsideHorizontal, this.InsideVertical);
        }

        public TableBorders SetBottom(Border border)
        {
            return new TableBorders(this.Left, this.Top, this.Right, border, this.InsideHorizontal, this.InsideVertical);
        }

        public TableBorders SetInsideHorizontal(Border border)
        {
            return new TableBorders(this.Left, this.Top, this.Right, this.Bottom, border, this.InsideVertical);
        }

        public TableBorders SetInsideVertical(Border border)
        {
            return new TableBorders(this.Left, this.Top, this.Right, this.Bottom, this.InsideHorizontal, border);
        }

        public override bool Equals(object obj)
        {
            TableBorders other = obj as TableBorders;
            // True only when obj is a TableBorders and all six borders match by Border.Equals;
            // because the test is an as-cast, an instance of a subclass with the same borders also
            // compares equal.
            return other != null &&
                this.Left.Equals(other.Left) && this.Top.Equals(other.Top) &&
                this.Right.Equals(other.Right) && this.Bottom.Equals(other.Bottom) &&
                this.InsideHorizontal.Equals(other.InsideHorizontal) && this.InsideVertical.Equals(other.InsideVertical);
        }

        public override int GetHashCode()
        {
            // Caching is possible because the borders are fixed at construction. The six borders
            // are combined in the fixed order Left, Top, Right, Bottom, InsideHorizontal,
            // InsideVertical, so equal instances get equal hashes as long as Border's hash agrees
            // with its Equals.
            if (!this.isCachedHashValid)
            {
                this.cachedHash = TelerikHelper.GetCombinedHashCode(this.Left, this.Top, this.Right, this.Bottom, this.InsideHorizontal, this.InsideVertical);
                this.isCachedHashValid = true;
            }

            return this.cachedHash;
        }
    }
}
