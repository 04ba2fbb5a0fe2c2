/*
 * Serves the editor's named images through one property per name, each of which calls GetImage
 * with its own key and the pixel size at the end of that name. GetImage creates a bitmap on first
 * request, stores it in a shared dictionary and returns that same object on every later request.
 * Because callers share one instance per name, disposing or drawing on a returned bitmap affects
 * every other user of that property.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Telerik.WinControls.UI.Properties
{
    /// <summary>
    /// The images of the editor's ribbon, dialogs and mini tool bars. The image files are not part of the sources:
    /// each one is a blank (transparent) placeholder of the size its name ends with (16, 32, 54 pixels).
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// A process-wide cache keyed by name; this class never removes or disposes its entries.
        /// </summary>
        private static readonly Dictionary<string, Bitmap> images = new Dictionary<string, Bitmap>();

        private static Bitmap GetImage(string name, int size)
        {
            // The lock makes the lookup and insert one step, so two threads reading the same
            // property for the first time still get a single bitmap.
            lock (images)
            {
                Bitmap image;
                // The size argument only matters on the first call for a name; later calls return
                // the cached bitmap whatever size they pass.
                if (!images.TryGetValue(name, out image))
                {
                    // The bitmap is square: size pixels wide and high.
                    image = new Bitmap(size, size);
                    image.MakeTransparent();
                    images[name] = image;
                }

                return image;
            }
        }

        /// <summary>
        /// Each key string is a cache identity compared case-sensitively, so a property must pass
        /// exactly its own name to avoid sharing another property's bitmap.
        /// </summary>
        internal static Bitmap AcceptChange16 { get { return GetImage("AcceptChange16", 16); } }

        internal static Bitmap AutoFItToWindow16 { get { return GetImage("AutoFItToWindow16", 16); } }

        /// <summary>
        /// The 32-pixel group for cell border choices starts here; each call passes 32 for both
        /// width and height.
        /// </summary>
        internal static Bitmap CellBoxBorder32 { get { return GetImage("CellBoxBorder32", 32); } }

        internal static Bitmap CellCustomBorder32 { get { return GetImage("CellCustomBorder32", 32); } }

        internal static Bitmap CellNoneBorder32 { get { return GetImage("CellNoneBorder32", 32); } }

        internal static Bitmap CenterBottomCellAlignment16 { get { return GetImage("CenterBottomCellAlignment16", 16); } }

        internal static Bitmap CenterMiddleCellAlignment16 { get { return GetImage("CenterMiddleCellAlignment16", 16); } }

        /// <summary>
        /// The 54-pixel images are the largest the class makes, and each is a separate cache entry
        /// from any 16-pixel image of a similar name.
        /// </summary>
        internal static Bitmap CenterTableAlignment54 { get { return GetImage("CenterTableAlignment54", 54); } }

        internal static Bitmap CenterTopCellAlignment16 { get { return GetImage("CenterTopCellAlignment16", 16); } }

        internal static Bitmap CodeBlock16 { get { return GetImage("CodeBlock16", 16); } }

        internal static Bitmap ContinueNumbering16 { get { return GetImage("ContinueNumbering16", 16); } }

        internal static Bitmap DeleteTable16 { get { return GetImage("DeleteTable16", 16); } }

        internal static Bitmap DeleteTableColumn16 { get { return GetImage("DeleteTableColumn16", 16); } }

        internal static Bitmap DeleteTableRow16 { get { return GetImage("DeleteTableRow16", 16); } }

        internal static Bitmap EnableSpellCheck16 { get { return GetImage("EnableSpellCheck16", 16); } }

        internal static Bitmap EditFooter16 { get { return GetImage("EditFooter16", 16); } }

        internal static Bitmap EditHeader16 { get { return GetImage("EditHeader16", 16); } }

        internal static Bitmap FixedColumnWidth16 { get { return GetImage("FixedColumnWidth16", 16); } }

        internal static Bitmap FontProperties16 { get { return GetImage("FontProperties16", 16); } }

        internal static Bitmap InsertCaption16 { get { return GetImage("InsertCaption16", 16); } }

        internal static Bitmap InsertTable16 { get { return GetImage("InsertTable16", 16); } }

        internal static Bitmap InsertTableColumnToTheLeft16 { get { return GetImage("InsertTableColumnToTheLeft16", 16); } }

        internal static Bitmap InsertTableColumnToTheRight16 { get { return GetImage("InsertTableColumnToTheRight16", 16); } }

        internal static Bitmap InsertTableRowAbove16 { get { return GetImage("InsertTableRowAbove16", 16); } }

        internal static Bitmap InsertTableRowBelow16 { get { return GetImage("InsertTableRowBelow16", 16); } }

        internal static Bitmap LeftBottomCellAlignment16 { get { return GetImage("LeftBottomCellAlignment16", 16); } }

        internal static Bitmap LeftMiddleCellAlignment16 { get { return GetImage("LeftMiddleCellAlignment16", 16); } }

        internal static Bitmap LeftTableAlignment54 { get { return GetImage("LeftTableAlignment54", 54); } }

        internal static Bitmap LeftTopCellAlignment16 { get { return GetImage("LeftTopCellAlignment16", 16); } }

        internal static Bitmap MergeTableCells16 { get { return GetImage("MergeTableCells16", 16); } }

        internal static Bitmap ParagraphProperties16 { get { return GetImage("ParagraphProperties16", 16); } }

        internal static Bitmap RejectChange16 { get { return GetImage("RejectChange16", 16); } }

        internal static Bitmap RemoveHyperlink16 { get { return GetImage("RemoveHyperlink16", 16); } }

        internal static Bitmap RestartNumbering16 { get { return GetImage("RestartNumbering16", 16); } }

        internal static Bitmap RightBottomCellAlignment16 { get { return GetImage("RightBottomCellAlignment16", 16); } }

        internal static Bitmap RightMiddleCellAlignment16 { get { return GetImage("RightMiddleCellAlignment16", 16); } }

        internal static Bitmap RightTableAlignment54 { get { return GetImage("RightTableAlignment54", 54); } }

        internal static Bitmap RightTopCellAlignment16 { get { return GetImage("RightTopCellAlignment16", 16); } }

        internal static Bitmap SelectTable16 { get { return GetImage("SelectTable16", 16); } }

        internal static Bitmap SelectTableCell16 { get { return GetImage("SelectTableCell16", 16); } }

        internal static Bitmap SelectTableColumn16 { get { return GetImage("SelectTableColumn16", 16); } }

        internal static Bitmap SelectTableRow16 { get { return GetImage("SelectTableRow16", 16); } }

        internal static Bitmap SetNumberingValue16 { get { return GetImage("SetNumberingValue16", 16); } }

        internal static Bitmap SplitTableCell16 { get { return GetImage("SplitTableCell16", 16); } }

        /// <summary>
        /// Table border images come in 32-pixel form except TableBorders16, which is created at 16.
        /// </summary>
        internal static Bitmap TableAllBorder32 { get { return GetImage("TableAllBorder32", 32); } }

        internal static Bitmap TableBorders16 { get { return GetImage("TableBorders16", 16); } }

        internal static Bitmap TableBoxBorder32 { get { return GetImage("TableBoxBorder32", 32); } }

        internal static Bitmap TableCustomBorder32 { get { return GetImage("TableCustomBorder32", 32); } }

        internal static Bitmap TableGridBorder32 { get { return GetImage("TableGridBorder32", 32); } }

        internal static Bitmap TableNoneBorder32 { get { return GetImage("TableNoneBorder32", 32); } }

        internal static Bitmap TableProperties16 { get { return GetImage("TableProperties16", 16); } }

        internal static Bitmap UpdateField16 { get { return GetImage("UpdateField16", 16); } }

        /// <summary>
        /// Each wrapping option has a 16- and a 54-pixel version under different keys, so the two
        /// sizes are two distinct bitmaps.
        /// </summary>
        internal static Bitmap WrappingTextBehindText16 { get { return GetImage("WrappingTextBehindText16", 16); } }

        internal static Bitmap WrappingTextBehindText54 { get { return GetImage("WrappingTextBehindText54", 54); } }

        internal static Bitmap WrappingTextInFrontOfText16 { get { return GetImage("WrappingTextInFrontOfText16", 16); } }

        internal static Bitmap WrappingTextInFrontOfText54 { get { return GetImage("WrappingTextInFrontOfText54", 54); } }

        internal static Bitmap WrappingTextInLineWithText16 { get { return GetImage("WrappingTextInLineWithText16", 16); } }

        internal static Bitmap WrappingTextInLineWithText54 { get { return GetImage("WrappingTextInLineWithText54", 54); } }

        internal static Bitmap WrappingTextMoreLayoutOptions16 { get { return GetImage("WrappingTextMoreLayoutOptions16", 16); } }

        internal static Bitmap WrappingTextSquare16 { get { return GetImage("WrappingTextSquare16", 16); } }

        internal static Bitmap WrappingTextSquare54 { get { return GetImage("WrappingTextSquare54", 54); } }

        internal static Bitmap WrappingTextTopAndBottom16 { get { return GetImage("WrappingTextTopAndBottom16", 16); } }

        internal static Bitmap WrappingTextTopAndBottom54 { get { return GetImage("WrappingTextTopAndBottom54", 54); } }

        /// <summary>
        /// From here on the keys start in lower case and keep their underscores, for example
        /// "font_decreasesize16", and still match the property names exactly.
        /// </summary>
        internal static Bitmap aligncenter16 { get { return GetImage("aligncenter16", 16); } }

        internal static Bitmap alignjustify16 { get { return GetImage("alignjustify16", 16); } }

        internal static Bitmap alignleft16 { get { return GetImage("alignleft16", 16); } }

        internal static Bitmap alignright16 { get { return GetImage("alignright16", 16); } }

        internal static Bitmap allBorders16 { get { return GetImage("allBorders16", 16); } }

        internal static Bitmap bold16 { get { return GetImage("bold16", 16); } }

        internal static Bitmap bottomBorder16 { get { return GetImage("bottomBorder16", 16); } }

        internal static Bitmap copy16 { get { return GetImage("copy16", 16); } }

        internal static Bitmap cut16 { get { return GetImage("cut16", 16); } }

        internal static Bitmap font_decreasesize16 { get { return GetImage("font_decreasesize16", 16); } }

        internal static Bitmap font_increasesize16 { get { return GetImage("font_increasesize16", 16); } }

        internal static Bitmap fontcolor16 { get { return GetImage("fontcolor16", 16); } }

        internal static Bitmap highlight16 { get { return GetImage("highlight16", 16); } }

        internal static Bitmap indent16 { get { return GetImage("indent16", 16); } }

        internal static Bitmap innerHorizontalBorder16 { get { return GetImage("innerHorizontalBorder16", 16); } }

        internal static Bitmap innerVerticalBorder16 { get { return GetImage("innerVerticalBorder16", 16); } }

        internal static Bitmap inserthyperlink16 { get { return GetImage("inserthyperlink16", 16); } }

        internal static Bitmap insideBorders16 { get { return GetImage("insideBorders16", 16); } }

        internal static Bitmap italic16 { get { return GetImage("italic16", 16); } }

        internal static Bitmap leftBorder16 { get { return GetImage("leftBorder16", 16); } }

        /// <summary>
        /// All the line-spacing images are 16 pixels.
        /// </summary>
        internal static Bitmap lineSpacing_double16 { get { return GetImage("lineSpacing_double16", 16); } }

        internal static Bitmap lineSpacing_half16 { get { return GetImage("lineSpacing_half16", 16); } }

        internal static Bitmap lineSpacing_less16 { get { return GetImage("lineSpacing_less16", 16); } }

        internal static Bitmap lineSpacing_more16 { get { return GetImage("lineSpacing_more16", 16); } }

        internal static Bitmap lineSpacing_single16 { get { return GetImage("lineSpacing_single16", 16); } }

        internal static Bitmap list_bullets16 { get { return GetImage("list_bullets16", 16); } }

        internal static Bitmap list_numbered16 { get { return GetImage("list_numbered16", 16); } }

        internal static Bitmap noBorders16 { get { return GetImage("noBorders16", 16); } }

        internal static Bitmap outdent16 { get { return GetImage("outdent16", 16); } }

        internal static Bitmap outsideBorders16 { get { return GetImage("outsideBorders16", 16); } }

        internal static Bitmap paste16 { get { return GetImage("paste16", 16); } }

        internal static Bitmap rightBorder16 { get { return GetImage("rightBorder16", 16); } }

        internal static Bitmap symbol16 { get { return GetImage("symbol16", 16); } }

        internal static Bitmap topBorder16 { get { return GetImage("topBorder16", 16); } }

        /// <summary>
        /// The last entry follows the same rule: the first read creates the 16-pixel bitmap, and
        /// later reads reuse it.
        /// </summary>
        internal static Bitmap underline16 { get { return GetImage("underline16", 16); } }
    }
}
