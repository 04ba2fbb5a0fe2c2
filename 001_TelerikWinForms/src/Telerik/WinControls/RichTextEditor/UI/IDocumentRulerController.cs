/*
 * The link between a ruler and the document it measures. The ruler reads page geometry, scale,
 * separators, indents and tab stops through it. Changes go back through the Set, Change, Add and
 * Remove methods, and the two events signal when to read again.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// What a document ruler shows and changes: the page and its scale, the column and table
    /// separators, the paragraph indents and tab stops at the caret.
    /// </summary>
    public interface IDocumentRulerController
    {
        event EventHandler<EventArgs> SeparatorsChanged;

        event EventHandler<EventArgs> PageChanged;

        Rect GetPageSizeAndPosition();

        Size GetScaleFactor();

        IEnumerable<SeparatorInfo> GetHorizontalSeparators();

        IEnumerable<SeparatorInfo> GetVerticalSeparators();

        IEnumerable<double> GetDefaultTabStopsByWidth(double width);

        IEnumerable<TabStopInfo> GetTabStops();

        void SetSeparatorOffset(SeparatorInfo separator, double offset);

        FlowDirection GetFlowDirection();

        FlowDirection GetMarkersFlowDirection();

        /// <summary>
        /// Returns the whole indent state at once through out parameters: the text direction, the
        /// separators on each side, and the first-line, hanging and right indents.
        /// </summary>
        void GetIndents(out FlowDirection textFlowDirection, out SeparatorInfo leftSeparator, out SeparatorInfo rightSeparator, out double firstLineIndent, out double hangingIndent, out double rightIndent);

        void SetSeparatorFirstLineIndent(double indent);

        void SetSeparatorHangingIndent(double indent);

        void SetSeparatorRightIndent(double indent);

        /// <summary>
        /// Takes the first-line and hanging indents together in one call rather than through the
        /// two single setters.
        /// </summary>
        void SetSeparatorFirstLineIndentAndHangingIndent(double firstLineIndent, double hangingIndent);

        void ChangeTabStopPosition(TabStopInfo tabStopInfo, double offset);

        void AddTabStop(TabStopInfo tabStop);

        void RemoveTabStop(TabStopInfo tabStop);
    }
}
