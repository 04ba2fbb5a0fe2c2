/*
 * Holds one separator's description as settable values: its type and offset, first row and
 * first/last column flags, margins, a fixed flag, and the paddings of the neighboring cells. It
 * has no logic or validation.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    using System;

    public class SeparatorInfo
    {
        public SeparatorType Type { get; set; }
        public double Offset { get; set; }
        public bool IsFirstRow { get; set; }
        public bool IsFirstColumn { get; set; }
        public bool IsLastColumn { get; set; }
        public double TopMargin { get; set; }
        public double LeftMargin { get; set; }
        public bool IsFixed { get; set; }
        public double LeftCellRightPadding { get; set; }
        public double RightCellLeftPadding { get; set; }
    }
}
