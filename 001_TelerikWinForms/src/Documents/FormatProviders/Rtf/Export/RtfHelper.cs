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

        /// <summary>
        /// The layout mode of a \viewkind value: 1 (page layout) is paged, any other view flows.
        /// </summary>
        public static DocumentLayoutMode RtfLayoutModeToDocumentLayoutMode(int viewKind)
        {
            return viewKind == 1 ? DocumentLayoutMode.Paged : DocumentLayoutMode.Flow;
        }

        public static TabStopType RtfTagToTabStopType(string tag)
        {
            switch (tag)
            {
                case "tqc": return TabStopType.Center;
                case "tqr": return TabStopType.Right;
                case "tqdec": return TabStopType.Decimal;
                default: return TabStopType.Left;
            }
        }

        /// <summary>
        /// The decoration of an underline word; the thick, dashed and wave kinds the model lacks fall to the
        /// nearest it has.
        /// </summary>
        public static IUnderlineUIDecorationProvider RtfTagToUndelineDecoration(string tag)
        {
            switch (tag)
            {
                case "ulnone": return UnderlineTypes.None;
                case "uldb": return UnderlineTypes.DoubleLine;
                case "ulth":
                case "ulthd":
                case "ulthdash":
                case "ulthdashd":
                case "ulthdashdd":
                case "ulthldash":
                    return UnderlineTypes.ThickLine;
                case "ulwave":
                case "ulhwave":
                case "ululdbwave":
                    return UnderlineTypes.Wave;
                case "uld": return UnderlineTypes.DottedLine;
                case "uldash":
                case "ulldash":
                    return UnderlineTypes.DashedLine;
                case "uldashd": return UnderlineTypes.DotDashedLine;
                case "uldashdd": return UnderlineTypes.DotDotDashedLine;
                default: return UnderlineTypes.Line;
            }
        }

        public static RadHorizontalAlignment GetTableHorzontalAlignmentFormRtf(string tag)
        {
            switch (tag)
            {
                case "trqc": return RadHorizontalAlignment.Center;
                case "trqr": return RadHorizontalAlignment.Right;
                default: return RadHorizontalAlignment.Left;
            }
        }

        public static void ForEach<T>(System.Collections.Generic.IEnumerable<T> items, System.Action<T> action)
        {
            foreach (T item in items)
            {
                action(item);
            }
        }

        /// <summary>
        /// The text of a group and of the groups inside it, in order (a field's instruction or result).
        /// </summary>
        public static string GetGroupText(Import.RtfGroup group)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            foreach (Import.RtfElement element in group.Elements)
            {
                Import.RtfText rtfText = element as Import.RtfText;
                if (rtfText != null)
                {
                    text.Append(rtfText.Text);
                }
                else if (element is Import.RtfGroup)
                {
                    text.Append(GetGroupText((Import.RtfGroup)element));
                }
            }

            return text.ToString();
        }
}
}
