using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf
{
    /// <summary>
    /// Mappings between the document model and RTF control words.
    /// </summary>
    internal static class RtfHelper
    {
        /// <summary>
        /// The \sl value of single line spacing (240 twips with \slmult1).
        /// </summary>
        public const int DEFAULT_LINE_SPACING = 240;

        /// <summary>
        /// The \viewkind of a layout mode: 1 page layout, 4 web layout.
        /// </summary>
        public static int DocumentLayoutModeToRtfLayoutMode(DocumentLayoutMode mode)
        {
            return mode == DocumentLayoutMode.Paged ? 1 : 4;
        }

        public static string RadTextAlignmentToRtfTag(RadTextAlignment alignment, bool isRightToLeft)
        {
            switch (alignment)
            {
                case RadTextAlignment.Center: return "qc";
                case RadTextAlignment.Justify: return "qj";
                case RadTextAlignment.Distribute: return "qd";
                case RadTextAlignment.Right: return isRightToLeft ? "ql" : "qr";
                default: return isRightToLeft ? "qr" : "ql";
            }
        }

        /// <summary>
        /// The tab kind word before a \tx position; empty for a left tab, which is RTF's default.
        /// </summary>
        public static string TabStopTypeToRtfTag(TabStopType type)
        {
            switch (type)
            {
                case TabStopType.Center: return "tqc";
                case TabStopType.Right: return "tqr";
                case TabStopType.Decimal: return "tqdec";
                default: return string.Empty;
            }
        }

        public static string UndelineDecorationToRtfTag(IUnderlineUIDecorationProvider decoration)
        {
            if (decoration == null || object.ReferenceEquals(decoration, UnderlineTypes.None))
            {
                return "ulnone";
            }

            if (object.ReferenceEquals(decoration, UnderlineTypes.DoubleLine)) return "uldb";
            if (object.ReferenceEquals(decoration, UnderlineTypes.ThickLine)) return "ulth";
            if (object.ReferenceEquals(decoration, UnderlineTypes.Wave)) return "ulwave";
            if (object.ReferenceEquals(decoration, UnderlineTypes.DottedLine)) return "uld";
            if (object.ReferenceEquals(decoration, UnderlineTypes.DashedLine)) return "uldash";
            if (object.ReferenceEquals(decoration, UnderlineTypes.DotDashedLine)) return "uldashd";
            if (object.ReferenceEquals(decoration, UnderlineTypes.DotDotDashedLine)) return "uldashdd";
            return "ul";
        }
    }
}
