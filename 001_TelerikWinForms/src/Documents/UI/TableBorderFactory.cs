/*
 * Turns one table border grid item into a UI element that draws it, taking the element from the
 * GeneralPool of the given ObjectPool. CreateElement picks a helper by the item's runtime kind:
 * horizontal, vertical or cross. Each helper switches on item.Border.Style to choose an element
 * class and then sets the properties that depend on the style. Dashed horizontal and vertical
 * borders get their pattern from GetDashArrayForType. A null result is a normal outcome: dashed
 * cross items, and any style a helper does not list, produce no element, so callers must check for
 * null.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// A class used to create UIBorderElement for defined BorderGridItemBase
    /// </summary>    
    static class TableBorderFactory
    {
        /// <summary>
        /// Create border element for <see cref="BorderGridItemBase"/>
        /// </summary>
        /// <param name="item">A <see cref="BorderGridItemBase"/></param>
        /// <param name="pool">The object pool in which to search for bordere elements</param>
        /// <returns>A trsolved border element. Can be null</returns>
        public static TableBorderUIElement CreateElement(BorderGridItemBase item, ObjectPool pool)
        {
            // Ends up null only when the chosen helper returns null, because every branch below
            // either assigns it or throws.
            TableBorderUIElement result = null;

            // The first matching type test wins; a null item matches none of the three, because
            // "is" is false for null.
            if (item is HorizontalBorderGridItem)
            {
                result = CreateHorizontalElement((HorizontalBorderGridItem)item, pool);
            }
            else if (item is VerticalBorderGridItem)
            {
                result = CreateVerticalElement((VerticalBorderGridItem)item, pool);
            }
            else if (item is CrossBorderGridItem)
            {
                result = CreateCrossElement((CrossBorderGridItem)item, pool);
            }
            else
            {
                // Reached for any other BorderGridItemBase subtype and for a null item, so both
                // raise ArgumentException instead of returning null.
                throw new System.ArgumentException("Unknown BorderGridItem type");
            }

            return result;
        }

        /// <summary>
        /// Builds the element for the point where horizontal and vertical borders meet. Unlike the
        /// other two helpers, it has no thin-line case and no dashed form.
        /// </summary>
        private static TableBorderUIElement CreateCrossElement(CrossBorderGridItem item, ObjectPool pool)
        {
            TableBorderUIElement result = null;

            BorderStyle style = item.Border.Style;
            // There is no default case, so a BorderStyle value not listed below leaves result
            // null.
            switch (style)
            {
                case BorderStyle.Single:
                    result = pool.CreateObject<SingleCrossBorder>(ObjectPool.PoolId.GeneralPool);
                    break;
                // All five dotted and dashed styles return null here, so no element is created for
                // the crossing of such borders.
                case BorderStyle.Dotted:
                case BorderStyle.Dashed:
                case BorderStyle.DotDash:
                case BorderStyle.DotDotDash:
                case BorderStyle.THINSMALLGAP:
                    result = null;
                    break;
                case BorderStyle.Double:
                    result = pool.CreateObject<DoubleCrossBorder>(ObjectPool.PoolId.GeneralPool);
                    break;
                case BorderStyle.ThreeD:
                    // ThreeD and Engrave share ThreeDCrossBorder and differ only in IsEngraved.
                    // The flag is assigned on both paths instead of relying on the value the
                    // pooled object already holds.
                    ThreeDCrossBorder threeDbordet = pool.CreateObject<ThreeDCrossBorder>(ObjectPool.PoolId.GeneralPool);
                    threeDbordet.IsEngraved = false;
                    result = threeDbordet;
                    break;
                case BorderStyle.Engrave:
                    ThreeDCrossBorder engraveCrossBorder = pool.CreateObject<ThreeDCrossBorder>(ObjectPool.PoolId.GeneralPool);
                    engraveCrossBorder.IsEngraved = true;
                    result = engraveCrossBorder;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Chooses the element for a vertical border segment. Styles missing from the switch leave
        /// the result null, as in the cross helper.
        /// </summary>
        private static TableBorderUIElement CreateVerticalElement(VerticalBorderGridItem item, ObjectPool pool)
        {
            TableBorderUIElement result = null;

            BorderStyle style = item.Border.Style;
            switch (style)
            {
                case BorderStyle.Single:
                    // Single borders thinner than one unit, for example Thickness 0.5, are drawn
                    // as a solid LineVerticalBorder. A thickness of 1.0 or more uses
                    // SingleVerticalBorder.
                    if(item.Border.Thickness < 1.0f)
                    {
                        LineVerticalBorder singleBorder = pool.CreateObject<LineVerticalBorder>(ObjectPool.PoolId.GeneralPool);
                        // A null DashArray gives a solid line. It is assigned explicitly because
                        // the same LineVerticalBorder class also serves the dashed styles below,
                        // so every path sets DashArray.
                        singleBorder.DashArray = null;
                        result = singleBorder;
                    }
                    else
                    {
                        result = pool.CreateObject<SingleVerticalBorder>(ObjectPool.PoolId.GeneralPool);
                    }
                    break;
                // These five styles share LineVerticalBorder and differ only in the pattern.
                // GetDashArrayForType handles exactly these five, so its exception cannot be
                // raised from this call.
                case BorderStyle.Dotted:
                case BorderStyle.Dashed:
                case BorderStyle.DotDash:
                case BorderStyle.DotDotDash:
                case BorderStyle.THINSMALLGAP:
                    LineVerticalBorder border = pool.CreateObject<LineVerticalBorder>(ObjectPool.PoolId.GeneralPool);
                    border.DashArray = GetDashArrayForType(item.Border.Style);
                    result = border;
                    break;
                case BorderStyle.Double:
                    result = pool.CreateObject<DoubleVerticalBorder>(ObjectPool.PoolId.GeneralPool);
                    break;
                case BorderStyle.ThreeD:
                    ThreeDVerticalBorder threeDBorder = pool.CreateObject<ThreeDVerticalBorder>(ObjectPool.PoolId.GeneralPool);
                    threeDBorder.IsEngraved = false;
                    result = threeDBorder;
                    break;
                case BorderStyle.Engrave:
                    ThreeDVerticalBorder engravedBorder = pool.CreateObject<ThreeDVerticalBorder>(ObjectPool.PoolId.GeneralPool);
                    engravedBorder.IsEngraved = true;
                    result = engravedBorder;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Uses the same mapping as CreateVerticalElement with the horizontal element classes: the
        /// same thin single threshold of 1.0, the same five dashed styles and the same IsEngraved
        /// handling.
        /// </summary>
        private static TableBorderUIElement CreateHorizontalElement(HorizontalBorderGridItem item, ObjectPool pool)
        {
            TableBorderUIElement result = null;

            BorderStyle style = item.Border.Style;
            switch (style)
            {
                case BorderStyle.Single:
                    if(item.Border.Thickness < 1.0f)
                    {
                        LineHorizontalBorder singleBorder = pool.CreateObject<LineHorizontalBorder>(ObjectPool.PoolId.GeneralPool);
                        singleBorder.DashArray = null;
                        result = singleBorder;
                    }
                    else
                    {
                        result = pool.CreateObject<SingleHorizontalBorder>(ObjectPool.PoolId.GeneralPool);
                    }
                    break;
                case BorderStyle.Dotted:
                case BorderStyle.Dashed:
                case BorderStyle.DotDash:
                case BorderStyle.DotDotDash:
                case BorderStyle.THINSMALLGAP:
                    LineHorizontalBorder border = pool.CreateObject<LineHorizontalBorder>(ObjectPool.PoolId.GeneralPool);
                    border.DashArray = GetDashArrayForType(item.Border.Style);
                    result = border;
                    break;
                case BorderStyle.Double:
                    result = pool.CreateObject<DoubleHorizontalBorder>(ObjectPool.PoolId.GeneralPool);
                    break;
                case BorderStyle.ThreeD:
                    ThreeDHorizontalBorder threeDBorder = pool.CreateObject<ThreeDHorizontalBorder>(ObjectPool.PoolId.GeneralPool);
                    threeDBorder.IsEngraved = false;
                    result = threeDBorder;
                    break;
                case BorderStyle.Engrave:
                    ThreeDHorizontalBorder engravedBorder = pool.CreateObject<ThreeDHorizontalBorder>(ObjectPool.PoolId.GeneralPool);
                    engravedBorder.IsEngraved = true;
                    result = engravedBorder;
                    break;
            }

            return result;
        }

        /// <summary>
        /// Builds a new collection on each call, so no two elements share one pattern. The values
        /// alternate dash length and gap length; for example, Dashed gives 4,1, a dash four times
        /// as long as the gap after it.
        /// </summary>
        private static DoubleCollection GetDashArrayForType(BorderStyle style)
        {
            DoubleCollection result = null;
            switch (style)
            {
                case BorderStyle.Dotted:
                    DoubleCollection dottedCollection = new DoubleCollection();
                    dottedCollection.Add(1.0);
                    dottedCollection.Add(1.0);
                    result = dottedCollection;
                    break;
                case BorderStyle.Dashed:
                    DoubleCollection dashedCollection = new DoubleCollection();
                    dashedCollection.Add(4.0);
                    dashedCollection.Add(1.0);
                    result = dashedCollection;
                    break;
                case BorderStyle.THINSMALLGAP:
                    DoubleCollection thinSmallGapCollection = new DoubleCollection();
                    thinSmallGapCollection.Add(4.0);
                    thinSmallGapCollection.Add(4.0);
                    result = thinSmallGapCollection;
                    break;
                // DotDash repeats dot, gap, dash, gap, giving 1,1,4,1.
                case BorderStyle.DotDash:
                    DoubleCollection dotDashedCollection = new DoubleCollection();
                    dotDashedCollection.Add(1.0);
                    dotDashedCollection.Add(1.0);
                    dotDashedCollection.Add(4.0);
                    dotDashedCollection.Add(1.0);
                    result = dotDashedCollection;
                    break;
                // DotDotDash puts two dot and gap pairs before the dash, giving 1,1,1,1,4,1.
                case BorderStyle.DotDotDash:
                    DoubleCollection dotDotDashedCollection = new DoubleCollection();
                    dotDotDashedCollection.Add(1.0);
                    dotDotDashedCollection.Add(1.0);
                    dotDotDashedCollection.Add(1.0);
                    dotDotDashedCollection.Add(1.0);
                    dotDotDashedCollection.Add(4.0);
                    dotDotDashedCollection.Add(1.0);
                    result = dotDotDashedCollection;
                    break;
            }

            // Any style other than the five listed has no pattern and throws. Both callers pass
            // only those five styles.
            if(result == null)
            {
                throw new System.ArgumentException("Unsupported BorderStyle");
            }

            return result;
        }
    }
}
