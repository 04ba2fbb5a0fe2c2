/*
 * Converts values between the editor's document model and the strings and units used in
 * WordprocessingML (DOCX) markup, in both directions, for the DOCX importer and exporter. The
 * static constructor fills forward lookup tables for underlines, highlight colors, border styles
 * and list numbering formats. It then builds each reverse table by inverting the forward one, so a
 * name read back maps to the same value that was written. Many import conversions fall back to a
 * default on unknown input, while several lookups throw on a value they do not know. Other helpers
 * read border, shading, revision and conditional-style attributes through a DocxImporter, write
 * revision attributes through a DocxExporter, parse inline CSS-like style strings into points, and
 * derive theme shade and tint colors through an HLS round trip.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor.ColorEditor;
using Telerik.WinForms.RichTextEditor.ColorEditor.ColorSchemas;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml
{
    static class OpenXmlHelper
    {
        /// <summary>
        /// One converter instance is shared by ReadRevisionInfo and WriteRevisionInfo, so revision
        /// dates are parsed and formatted the same way in both directions.
        /// </summary>
        static UniversalDateTimeConverter dateConverter = new UniversalDateTimeConverter();
        /// <summary>
        /// Forward map used on export; underlineNameToType is its inverse and is only built once
        /// this map is fully populated in the static constructor.
        /// </summary>
        static Dictionary<IUnderlineUIDecorationProvider, string> underlineTypeToName;
        static Dictionary<string, IUnderlineUIDecorationProvider> underlineNameToType;
        /// <summary>
        /// Keyed by file extension without the dot, using the default case-sensitive comparer, so
        /// "JPG" does not match "jpg".
        /// </summary>
        static Dictionary<string, string> contentTypeDefinitions;
        /// <summary>
        /// Maps each of the fixed highlight colors to its markup name; the Transparent entry stands
        /// for "none" and is excluded from nearest-color matching.
        /// </summary>
        static Dictionary<Telerik.WinControls.RichTextEditor.UI.Color, string> highlightingColors;
        static Dictionary<string, Telerik.WinControls.RichTextEditor.UI.Color> highlightingStringToColors;
        /// <summary>
        /// Border style names used on export; borderStyleByName is the inverse used on import.
        /// </summary>
        static Dictionary<BorderStyle, string> borderNameByStyle;
        static Dictionary<string, BorderStyle> borderStyleByName;
        /// <summary>
        /// Only the numbering formats listed here can be exported by name; GetListNumberingFormat
        /// throws for any other format.
        /// </summary>
        static Dictionary<ListNumberingFormat, string> listNumberingTypeToName;
        static Dictionary<string, ListNumberingFormat> listNumberingNameToType;

        /// <summary>
        /// Builds the reverse lookup by swapping each key and value. If two keys shared a value,
        /// the pair enumerated later would win, because the indexer overwrites instead of throwing.
        /// </summary>
        static Dictionary<TValue, TKey> InvertDictionary<TKey, TValue>(Dictionary<TKey, TValue> source)
        {
            Dictionary<TValue, TKey> retval = new Dictionary<TValue, TKey>();
            foreach (KeyValuePair<TKey, TValue> pair in source)
                retval[pair.Value] = pair.Key;
            return retval;
        }

        /// <summary>
        /// Each forward table is filled with Add, which throws on a duplicate key, and only then
        /// inverted. Building an inverse before its forward table is complete would leave the
        /// reverse lookup missing entries.
        /// </summary>
        static OpenXmlHelper()
        {
            underlineTypeToName = new Dictionary<IUnderlineUIDecorationProvider, string>();
            underlineTypeToName.Add(UnderlineTypes.None, "none");
            underlineTypeToName.Add(UnderlineTypes.Line, "single");
            underlineTypeToName.Add(UnderlineTypes.DoubleLine, "double");
            underlineTypeToName.Add(UnderlineTypes.ThickLine, "thick");
            underlineTypeToName.Add(UnderlineTypes.Wave, "wave");
            underlineTypeToName.Add(UnderlineTypes.DottedLine, "dotted");
            underlineTypeToName.Add(UnderlineTypes.DashedLine, "dash");
            underlineTypeToName.Add(UnderlineTypes.DotDashedLine, "dotDash");
            underlineTypeToName.Add(UnderlineTypes.DotDotDashedLine, "dotDotDash");

            underlineNameToType = InvertDictionary<IUnderlineUIDecorationProvider, string>(underlineTypeToName);

            // These content types are not inverted, because lookup only runs from extension to
            // MIME type.
            contentTypeDefinitions = new Dictionary<string, string>();
            contentTypeDefinitions.Add("xml", "application/xml");
            contentTypeDefinitions.Add("rels", "application/vnd.openxmlformats-package.relationships+xml");
            contentTypeDefinitions.Add("jpg", "image/jpeg");
            contentTypeDefinitions.Add("jpeg", "image/jpeg");
            contentTypeDefinitions.Add("png", "image/png");
            contentTypeDefinitions.Add("bmp", "image/bitmap");
            contentTypeDefinitions.Add("tiff", "image/tiff");
            contentTypeDefinitions.Add("tif", "image/tiff");
            contentTypeDefinitions.Add("gif", "image/gif");
            contentTypeDefinitions.Add("icon", "image/x-icon");
            contentTypeDefinitions.Add("wmf", "application/x-msmetafile");
            contentTypeDefinitions.Add("emf", "application/x-msmetafile");

            highlightingColors = new Dictionary<Telerik.WinControls.RichTextEditor.UI.Color, string>();
            // Transparent is stored under "none" so that a cleared highlight round-trips.
            // GetNearestHighlightingColor returns it directly instead of measuring distance to it.
            highlightingColors.Add(Colors.Transparent, "none");
            highlightingColors.Add(Colors.Black, "black");
            highlightingColors.Add(Colors.Blue, "blue");
            highlightingColors.Add(Colors.Cyan, "cyan");
            // Colors without a named constant are built with full alpha (255); equality with an
            // imported color therefore also needs alpha 255.
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 0, 0, 128), "darkBlue");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 0, 128, 128), "darkCyan");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 128, 128, 128), "darkGray");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 0, 128, 0), "darkGreen");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 128, 0, 128), "darkMagenta");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 128, 0, 0), "darkRed");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 128, 128, 0), "darkYellow");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 0, 255, 0), "green");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 192, 192, 192), "lightGray");
            highlightingColors.Add(Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 255, 0, 255), "magenta");
            highlightingColors.Add(Colors.Red, "red");
            highlightingColors.Add(Colors.White, "white");
            highlightingColors.Add(Colors.Yellow, "yellow");

            // The highlight names are unique, so inverting loses no entries; an unknown name still
            // throws in GetColorFromHighlightingString.
            highlightingStringToColors = InvertDictionary<Telerik.WinControls.RichTextEditor.UI.Color, string>(highlightingColors); 

            borderNameByStyle = new Dictionary<BorderStyle, string>();
            borderNameByStyle.Add(BorderStyle.None, "none");
            borderNameByStyle.Add(BorderStyle.Single, "single");
            borderNameByStyle.Add(BorderStyle.Dotted, "dotted");
            borderNameByStyle.Add(BorderStyle.DashSmallGap, "dashSmallGap");
            borderNameByStyle.Add(BorderStyle.Dashed, "dashed");
            borderNameByStyle.Add(BorderStyle.DotDash, "dotDash");
            borderNameByStyle.Add(BorderStyle.DotDotDash, "dotDotDash");
            borderNameByStyle.Add(BorderStyle.Double, "double");
            borderNameByStyle.Add(BorderStyle.ThreeDEmboss, "threeDEmboss");
            borderNameByStyle.Add(BorderStyle.ThreeDEngrave, "threeDEngrave");

            // Reverse map for import; ConvertStringToBorderStyle adds the "nil" alias and a Single
            // fallback on top of it.
            borderStyleByName = InvertDictionary<BorderStyle, string>(borderNameByStyle);

            listNumberingTypeToName = new Dictionary<ListNumberingFormat, string>();
            listNumberingTypeToName.Add(ListNumberingFormat.Bullet, "bullet");
            listNumberingTypeToName.Add(ListNumberingFormat.Decimal, "decimal");
            listNumberingTypeToName.Add(ListNumberingFormat.LowerLetter, "lowerLetter");
            listNumberingTypeToName.Add(ListNumberingFormat.UpperLetter, "upperLetter");
            listNumberingTypeToName.Add(ListNumberingFormat.LowerRoman, "lowerRoman");
            listNumberingTypeToName.Add(ListNumberingFormat.UpperRoman, "upperRoman");

            listNumberingNameToType = InvertDictionary<ListNumberingFormat, string>(listNumberingTypeToName); 
        }

        /// <summary>
        /// Writes the markup form of a boolean as "1" or "0" rather than "true" or "false".
        /// </summary>
        public static string ConvertBoolToString(bool value)
        {
            if (value)
                return "1";

            return "0";
        }

        /// <summary>
        /// Lower-cases the input first, so "On", "TRUE" and "1" all give true; every other string,
        /// including "off" and "0", gives false. A null value is not accepted because ToLower is
        /// called on it.
        /// </summary>
        public static bool ConvertStringToBool(string value)
        {
            value = value.ToLower();
            return value == "on" || value == "true" || value == "1";
        }

        /// <summary>
        /// Justify maps to "both" and Distribute to "distribute"; any other alignment is written as
        /// its lower-cased enum name, for example Center gives "center".
        /// </summary>
        public static string ConvertAlignmentToString(RadTextAlignment value)
        {
            if (value == RadTextAlignment.Justify)
                return "both";

            if (value == RadTextAlignment.Distribute)
                return "distribute";

            return value.ToString().ToLower();
        }

        /// <summary>
        /// Writes the lower-cased enum name, so Subscript becomes "subscript", which
        /// ConvertStringToBaselineAlignment reads back.
        /// </summary>
        public static string ConvertBaselineAlignmentToString(BaselineAlignment value)
        {
            return value.ToString().ToLower();
        }

        /// <summary>
        /// The comparison ignores case; any value other than subscript or superscript, including
        /// "baseline", gives Baseline.
        /// </summary>
        public static BaselineAlignment ConvertStringToBaselineAlignment(string value)
        {
            if (value.ToLower() == "subscript")
                return BaselineAlignment.Subscript;

            if (value.ToLower() == "superscript")
                return BaselineAlignment.Superscript;

            return BaselineAlignment.Baseline;
        }

        /// <summary>
        /// Writes six uppercase hex digits in RGB order and drops alpha; for example (R 255, G 128,
        /// B 0) becomes "FF8000".
        /// </summary>
        public static string ConvertColorToString(Telerik.WinControls.RichTextEditor.UI.Color value)
        {
            return string.Format("{0:X2}{1:X2}{2:X2}", value.R, value.G, value.B);
        }

        /// <summary>
        /// The autoColor argument only matters for the literal "auto". Without it, "auto", "none",
        /// null and any string not exactly six hex digits all give null, meaning no explicit color.
        /// </summary>
        public static Telerik.WinControls.RichTextEditor.UI.Color? ConvertStringToColor(string colorValue, Telerik.WinControls.RichTextEditor.UI.Color? autoColor = null)
        {
            // Checked before the null test; a null colorValue can never equal "auto", so it still
            // reaches the next branch and returns null.
            if (autoColor.HasValue && colorValue == "auto")
                return autoColor;

            if (colorValue == null || colorValue == "auto" || colorValue == "none")
                return null;

            // Rejects short forms such as "FFF" and any eight-digit ARGB form before parsing.
            if (colorValue.Length != 6)
                return null;

            int red;
            // Each pair of characters is parsed on its own as hex; for example "00FF80" gives red
            // 0, green 255, blue 128. A sign or "0x" prefix makes TryParse fail and the method
            // return null.
            if (!int.TryParse(colorValue.Substring(0, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out red))
                return null;

            int green;
            if (!int.TryParse(colorValue.Substring(2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out green))
                return null;

            int blue;
            if (!int.TryParse(colorValue.Substring(4, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out blue))
                return null;

            // Two hex digits never exceed 255, so the byte casts cannot truncate; alpha is always
            // opaque.
            return Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, (byte)red, (byte)green, (byte)blue);
        }

        /// <summary>
        /// A missing or empty type means a paragraph style, and "list" is mapped to Numbering by
        /// hand. Any other value must match a StyleType member name, ignoring case, or Enum.Parse
        /// throws.
        /// </summary>
        public static StyleType ConvertStringToStyleType(string value)
        {
            if (string.IsNullOrEmpty(value))
                return StyleType.Paragraph;

            if (value == "list")
                return StyleType.Numbering;

            return (StyleType)Enum.Parse(typeof(StyleType), value, true);
        }

        /// <summary>
        /// The indexer throws KeyNotFoundException for a provider that is not one of the nine
        /// registered underline types.
        /// </summary>
        public static string ConvertUnderlineToString(IUnderlineUIDecorationProvider underlineUIDecoration)
        {
            return underlineTypeToName[underlineUIDecoration];
        }

        /// <summary>
        /// Unknown names give null rather than throwing, because TryGetValue leaves the out value
        /// at its default.
        /// </summary>
        public static IUnderlineUIDecorationProvider ConvertStringToUnderline(string value)
        {
            if (value == null)
                return null;

            IUnderlineUIDecorationProvider underline;
            underlineNameToType.TryGetValue(value, out underline);
            return underline;
        }

        /// <summary>
        /// Uppercase hex with no padding or prefix; for example 255 gives "FF".
        /// </summary>
        public static string ConvertIntToHexString(int value)
        {
            return string.Format("{0:X}", value);
        }

        /// <summary>
        /// Parses base-16 text, for example "BF" gives 191; text that is not valid hex throws a
        /// FormatException from Convert.ToInt32.
        /// </summary>
        public static int ConvertHexToInt(string hex)
        {
            int decValue = Convert.ToInt32(hex, 16);
            return decValue;
        }

        /// <summary>
        /// Returns twice the point size, giving half-points, the unit of run font sizes in the
        /// markup; a size that converts to 12 points is written as 24.
        /// </summary>
        public static float CalculateFontSize(double p)
        {
            return (float)(2 * Unit.DipToPoint(p));
        }

        /// <summary>
        /// For Auto spacing the value is a multiplier of a single line, written in 240ths of a
        /// line, so 1.5 becomes 360. AtLeast and Exact values are device-independent lengths
        /// written as twips.
        /// </summary>
        public static float CalculateLineSpacingToWord(double value, LineSpacingType lineSpacingType)
        {
            if (lineSpacingType == LineSpacingType.Auto)
                return (float)(value * 240); // 12 points * 20(twips)

            return Unit.DipToTwipF(value);
        }

        /// <summary>
        /// Inverse of CalculateLineSpacingToWord: Auto values are divided by 240 (360 gives 1.5),
        /// and other types are converted from twips back to device-independent units.
        /// </summary>
        public static double CalculateLineSpacingFromWord(double value, LineSpacingType lineSpacingType)
        {
            if (lineSpacingType == LineSpacingType.Auto)
                return value / 240; // 12 points * 20(twips)

            return Unit.TwipToDip(value);
        }

        /// <summary>
        /// Matches a LineSpacingType member name ignoring case, so "atLeast" and "exact" resolve;
        /// an unknown name throws from Enum.Parse.
        /// </summary>
        public static LineSpacingType ConvertStringToLineSpacing(string value)
        {
            return (LineSpacingType)Enum.Parse(typeof(LineSpacingType), value, true);
        }

        /// <summary>
        /// Relationship IDs use uppercase hex after "R"; for example id 26 gives "R1A".
        /// </summary>
        public static string GetDocumentRelationID(int id)
        {
            return string.Format("R{0:X}", id);
        }

        public static string GetImageID(int id)
        {
            return "image" + id;
        }

        public static string GetHeaderID(int id)
        {
            return "header" + id;
        }

        public static string GetFooterID(int id)
        {
            return "footer" + id;
        }

        /// <summary>
        /// The extension must be one of the registered keys, with matching case; any other value
        /// throws KeyNotFoundException.
        /// </summary>
        public static string GetContentTypeByExtension(string extension)
        {
            return contentTypeDefinitions[extension];
        }

        public static string GetRelationID(string imageID)
        {
            string retval = "Rel" + imageID;
            return retval;
        }

        /// <summary>
        /// Euclidean distance in RGB space, ignoring alpha; for example (200,0,0) against (255,0,0)
        /// gives 55.
        /// </summary>
        public static double ColorDistance(Telerik.WinControls.RichTextEditor.UI.Color color1, Telerik.WinControls.RichTextEditor.UI.Color color2)
        {
            return Math.Sqrt(Math.Pow(color1.R - color2.R, 2) + Math.Pow(color1.G - color2.G, 2) + Math.Pow(color1.B - color2.B, 2));
        }

        /// <summary>
        /// Maps an arbitrary color to the closest fixed highlight color name, because the markup
        /// only allows the named set listed in the static constructor.
        /// </summary>
        public static string GetNearestHighlightingColor(Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            // A transparent color is returned as "none" directly; it is otherwise never picked,
            // because the loop below skips it.
            if (color == Telerik.WinControls.RichTextEditor.UI.Colors.Transparent)
            {
                return highlightingColors[color];
            }

            // Starting from double.MaxValue makes the first non-transparent key always become the
            // current best. For (200,0,0), red is at 55 and darkRed at 72, so the result is "red".
            double mind = double.MaxValue;
            Telerik.WinControls.RichTextEditor.UI.Color mincolor = Telerik.WinControls.RichTextEditor.UI.Colors.Transparent;
            foreach (Telerik.WinControls.RichTextEditor.UI.Color of in highlightingColors.Keys)
            {
                // transparent color shouldn't participate in the calculation.
                if (of == Telerik.WinControls.RichTextEditor.UI.Colors.Transparent)
                    continue;
                double d = ColorDistance(color, of);
                // The strict comparison means that on a tie the key seen earlier in enumeration
                // keeps its place.
                if (mind > d)
                {
                    mind = d;
                    mincolor = of;
                }
            }

            return highlightingColors[mincolor];
        }

        /// <summary>
        /// The name must be one of the registered highlight names; any other string throws
        /// KeyNotFoundException.
        /// </summary>
        public static Telerik.WinControls.RichTextEditor.UI.Color GetColorFromHighlightingString(string value)
        {
            return highlightingStringToColors[value];
        }

        /// <summary>
        /// Throws KeyNotFoundException for any numbering format not in listNumberingTypeToName.
        /// </summary>
        public static string GetListNumberingFormat(ListNumberingFormat format)
        {
            return listNumberingTypeToName[format];
        }

        /// <summary>
        /// Unknown format names fall back to Decimal, so imported lists stay numbered rather than
        /// failing.
        /// </summary>
        public static ListNumberingFormat GetListNumberingFormatFromString(string listType)
        {
            ListNumberingFormat numberingFormat;
            if(listNumberingNameToType.TryGetValue(listType, out numberingFormat))
            {
                return numberingFormat;
            }

            return ListNumberingFormat.Decimal;
        }

        /// <summary>
        /// Finds the value of one property in an inline style string such as
        /// "width:72pt;height:1in". The search is a plain substring match on "name:", and the first
        /// occurrence wins.
        /// </summary>
        public static string GetCssPropertyValue(string style, string propertyName)
        {
            propertyName = string.Concat(propertyName, ":");
            int position = style.IndexOf(propertyName);
            if (position == -1)
            {
                return null;
            }

            // Moves past the name and colon, so position now points at the first character of the
            // value.
            position = position + propertyName.Length;

            // The delimiter is searched only from the value's start, so semicolons in earlier
            // properties are ignored.
            int delimeterIndex = style.IndexOf(";", position);
            string value = style.Substring(position);
            // Without a following semicolon the value runs to the end of the string; for
            // "height:1in" the result is "1in". The value is not trimmed here.
            if (delimeterIndex > 0)
            {
                value = value.Substring(0, delimeterIndex - position);
            }
            return value;
        }

        /// <summary>
        /// Returns the property as points. A trailing unit of in, cm, mm, pt, pc or px is stripped
        /// and its multiplier applied, and a bare number is taken as points already.
        /// </summary>
        public static float? GetLengthCssProperty(string style, string propertyName)
        {
            string value = OpenXmlHelper.GetCssPropertyValue(style, propertyName);
            if (value == null)
            {
                return null;
            }

            float multiplier = 1;
            // Each unit branch removes exactly two characters and trims the rest, so "2 in" and
            // "2in" both parse as 2.
            if (value.EndsWith("in"))
            {
                value = value.Substring(0, value.Length - 2).Trim();
                // The multiplier is the number of points in one inch, worked out through
                // device-independent units, so "1in" yields that many points.
                multiplier = (float)Unit.DipToPoint(Unit.InchToDip(1));
            }
            else if (value.EndsWith("cm"))
            {
                value = value.Substring(0, value.Length - 2).Trim();
                multiplier = (float)Unit.DipToPoint(Unit.CmToDip(1));
            }
            else if (value.EndsWith("mm"))
            {
                value = value.Substring(0, value.Length - 2).Trim();
                multiplier = (float)Unit.DipToPoint(Unit.MmToDip(1));
            }
            else if (value.EndsWith("pt"))
            {
                value = value.Substring(0, value.Length - 2).Trim();
                multiplier = 1;
            }
            else if (value.EndsWith("pc"))
            {
                value = value.Substring(0, value.Length - 2).Trim();
                multiplier = (float)Unit.DipToPoint(Unit.PicaToDip(1));
            }
            else if (value.EndsWith("px"))
            {
                value = value.Substring(0, value.Length - 2).Trim();
                // For px the multiplier is the point size of one device-independent unit, so
                // pixels here mean device-independent pixels.
                multiplier = (float)Unit.DipToPoint(1);
            }

            float? retValue;
            // Any value that is still not a number after the unit is removed, such as "auto",
            // makes Convert.ToSingle throw; the exception is caught and the result is null.
            try
            {
                retValue = multiplier * Convert.ToSingle(value, CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                retValue = null;
            }

            return retValue;
        }

        /// <summary>
        /// Width and height must both be present and numeric, because .Value on a null result
        /// throws InvalidOperationException. Both are converted from points back to
        /// device-independent units.
        /// </summary>
        public static SizeF GetSizeFFromString(string style)
        {
            float width = GetLengthCssProperty(style, "width").Value;
            float height = GetLengthCssProperty(style, "height").Value;

            return new Telerik.WinControls.RichTextEditor.UI.Size(Unit.PointToDip(width), Unit.PointToDip(height)).ToSizeF();
        }

        /// <summary>
        /// Reads rotation through the length parser, so a bare number such as "45" is returned
        /// unchanged as 45 and a missing property gives null.
        /// </summary>
        public static double? GetRotationFromString(string style)
        {
            float? value = GetLengthCssProperty(style, "rotation");
            if (!value.HasValue)
            {
                return null;
            }

            return (double)value.GetValueOrDefault();
        }

        /// <summary>
        /// Accepts both the physical names (left, right) and the logical names (start, end);
        /// anything else, including null, becomes Left.
        /// </summary>
        public static RadTextAlignment ConvertStringToAlignment(string alignment)
        {
            switch (alignment)
            {
                case "right":
                case "end":
                    return RadTextAlignment.Right;
                case "center":
                    return RadTextAlignment.Center;
                case "both":
                    return RadTextAlignment.Justify;
                case "distribute":
                    return RadTextAlignment.Distribute;
                case "left":
                case "start":
                default:
                    return RadTextAlignment.Left;
            }
        }

        /// <summary>
        /// Any LineSpacingType without its own case is written as "auto".
        /// </summary>
        public static string GetLineSpacingType(LineSpacingType lineSpacingType)
        {
            switch (lineSpacingType)
            {
                case LineSpacingType.Auto:
                    return "auto";
                case LineSpacingType.AtLeast:
                    return "atLeast";
                case LineSpacingType.Exact:
                    return "exact";
                default:
                    return "auto";
            }
        }

        /// <summary>
        /// Converts level placeholders from the markup form "%1".."%n" to format-string slots
        /// "{0}".."{n-1}"; for example "%1.%2." becomes "{0}.{1}.". Null or empty text gives an
        /// empty string.
        /// </summary>
        static string GetRadRichTextBoxLevelTextFromOpenXmlLevelText(string levelText)
        {
            if (string.IsNullOrEmpty(levelText))
            {
                return string.Empty;
            }

            // Replaces one placeholder per supported list level; placeholders above
            // ListStyle.ListLevels stay as literal text.
            for (int i = 0; i < ListStyle.ListLevels; ++i)
            {
                string originalLevelTextValue = "%" + (i + 1);
                levelText = levelText.Replace(originalLevelTextValue, "{" + i + "}");
            }

            return levelText;
        }

        /// <summary>
        /// Inverse of the import conversion, turning "{0}.{1}." back into "%1.%2." for export.
        /// </summary>
        static string GetOpenXmlLevelTextFromRadRichTextBoxLevelText(string levelText)
        {
            if (string.IsNullOrEmpty(levelText))
            {
                return string.Empty;
            }

            for (int i = 0; i < ListStyle.ListLevels; ++i)
            {
                string originalLevelTextValue = "{" + i + "}";
                levelText = levelText.Replace(originalLevelTextValue, "%" + (i + 1));
            }

            return levelText;
        }

        /// <summary>
        /// Bullet levels keep their text unchanged, because the bullet character has no
        /// placeholders to translate.
        /// </summary>
        public static string GetListLevelText(ListLevelStyle listLevel)
        {
            if (listLevel.NumberingFormat == ListNumberingFormat.Bullet)
            {
                return listLevel.LevelText;
            }

            return GetOpenXmlLevelTextFromRadRichTextBoxLevelText(listLevel.LevelText);
        }

        /// <summary>
        /// Builds a ListStyle whose levels are indexed by the abstract list's level keys.
        /// </summary>
        public static ListStyle GetListStyleFromAbstractNumberingList(AbstractNumberingList abstractNumberingList)
        {
            ListStyle listStyle = new ListStyle(abstractNumberingList.AbstractNumID);
            listStyle.NumStyleLink = abstractNumberingList.NumStyleLink;
            listStyle.StyleLink = abstractNumberingList.StyleLink;

            // The first pass only creates one empty level per entry, so that the second pass can
            // index Levels by key. The keys must therefore all be below the number of entries.
            foreach (var listLevel in abstractNumberingList.ListLevels)
            {
                listStyle.Levels.Add(new ListLevelStyle());
            }

            foreach (var listLevel in abstractNumberingList.ListLevels)
            {
                ListLevelStyle currentLevel = listStyle.Levels[listLevel.Key];
                // Each level copies span properties, format, translated level text, style name,
                // starting index and both indents from the imported level.
                currentLevel.SpanProperties.CopyPropertiesFrom(listLevel.Value.SpanProperties);
                currentLevel.NumberingFormat = listLevel.Value.ListType;
                currentLevel.LevelText = GetRadRichTextBoxLevelTextFromOpenXmlLevelText(listLevel.Value.LevelText);
                currentLevel.StyleName = listLevel.Value.StyleName;
                currentLevel.StartingIndex = listLevel.Value.StartIndex;
                currentLevel.Indent = listLevel.Value.LeftIndent;
                currentLevel.HangingIndent = listLevel.Value.HangingIndent;
            }

            return listStyle;
        }

        /// <summary>
        /// Starts from the default numbered list style and overwrites the levels that the abstract
        /// list defines.
        /// </summary>
        public static DocumentList GetDocumentListFromAbstractList(AbstractNumberingList abstractList, RadDocument document)
        {
            ListStyle defaultListStyle = new ListStyle(DefaultListStyles.Numbered);
            DocumentList documentList = new DocumentList(defaultListStyle, document);

            foreach (var item in abstractList.ListLevels)
            {
                // Keys at or beyond the default style's level count are skipped. Unlike
                // GetListStyleFromAbstractNumberingList, indents are not copied here.
                if (defaultListStyle.Levels.Count > item.Key)
                {
                    ListLevelStyle level = defaultListStyle.Levels[item.Key];
                    level.SpanProperties.CopyPropertiesFrom(item.Value.SpanProperties);
                    level.NumberingFormat = item.Value.ListType;
                    level.LevelText = GetRadRichTextBoxLevelTextFromOpenXmlLevelText(item.Value.LevelText);
                    level.StyleName = item.Value.StyleName;
                    level.StartingIndex = item.Value.StartIndex;
                }
            }

            return documentList;
        }

        /// <summary>
        /// Throws KeyNotFoundException for a border style that has no registered name.
        /// </summary>
        public static string ConvertBorderStyleToString(BorderStyle borderStyle)
        {
            return borderNameByStyle[borderStyle];
        }

        /// <summary>
        /// "nil" is read as None next to the registered "none"; any unrecognised name falls back to
        /// Single so that the border stays visible.
        /// </summary>
        public static BorderStyle ConvertStringToBorderStyle(string style)
        {
            if (style == "nil")
            {
                return BorderStyle.None;
            }
            else if (borderStyleByName.ContainsKey(style))
            {
                return borderStyleByName[style];
            }

            return BorderStyle.Single;
        }

        /// <summary>
        /// Throws for any layout mode other than AutoFit or Fixed, so a new mode has to be added
        /// here before it can be exported.
        /// </summary>
        public static string ConvertTableLayoutModeToString(TableLayoutMode tableLayoutMode)
        {
            switch (tableLayoutMode)
            {
                case TableLayoutMode.AutoFit:
                    return "autofit";
                case TableLayoutMode.Fixed:
                    return "fixed";
                default:
                    throw new InvalidOperationException("Unknown layout mode");
            }
        }

        /// <summary>
        /// Unknown layout strings give null, leaving the layout unset rather than guessed.
        /// </summary>
        public static TableLayoutMode? ConvertStringToTableLayoutMode(string p)
        {
            switch (p)
            {
                case "autofit":
                    return TableLayoutMode.AutoFit;
                case "fixed":
                    return TableLayoutMode.Fixed;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Reads a border element at the reader's current position: its style from the element
        /// value, its width from w:sz and its color from w:color, with theme color attributes
        /// taking over when they resolve.
        /// </summary>
        public static Border ReadBorder(DocxImporter reader)
        {
            BorderStyle style = ConvertStringToBorderStyle(reader.GetStringValue());
            // w:sz is measured in eighths of a point, so a size of 4 gives a half-point border,
            // which is then converted to device-independent units.
            float width = (float)Unit.PointToDip(reader.GetIntAttribute("w:sz") / 8d);
            // The three-dimensional styles default to gray and all others to black when w:color is
            // missing, "auto" or not valid hex.
            Telerik.WinControls.RichTextEditor.UI.Color defaultValue = style == BorderStyle.ThreeDEmboss || style == BorderStyle.ThreeDEngrave ? Colors.Gray : Colors.Black;
            Telerik.WinControls.RichTextEditor.UI.Color color = OpenXmlHelper.ConvertStringToColor(reader.GetStringAttribute("w:color"), null) ?? defaultValue;
            ThemeColorsEnum themeColorEnum = ThemeColorsEnum.none;

            string tintAndShade = string.Empty;
            string tint = string.Empty;
            string themeColor = reader.GetStringAttribute("w:themeColor");
            // An explicit color is replaced only when the theme color name is recognised and the
            // document theme defines it; otherwise the w:color value stands, with themeColorEnum
            // left at none.
            if (!string.IsNullOrEmpty(themeColor))
            {
                ThemeColorsEnum? themeColorModel = ThemeColors.GetThemeColorsEnum(themeColor);
                if (themeColorModel.HasValue)
                {           
                    themeColorEnum = themeColorModel.Value;
                    Telerik.WinControls.RichTextEditor.UI.Color color2;
                    if (reader.Theme.GetColor(themeColorEnum, out color2))
                    {
                        // A shade is checked first, so when both w:themeShade and w:themeTint are
                        // present only the shade is applied and only tintAndShade is kept.
                        if (reader.HasAttribute("w:themeShade"))
                        {
                            tintAndShade = reader.GetStringAttribute("w:themeShade");
                            color2 = OpenXmlHelper.ConvertThemeFillShadeToColor(color2, tintAndShade);
                        }
                        else if (reader.HasAttribute("w:themeTint"))
                        {
                            tint = reader.GetStringAttribute("w:themeTint");
                            color2 = OpenXmlHelper.ConvertThemeFillTintToColor(color2, tint);
                        }

                        color = color2;
                    }
                }
            }

            // The raw shade and tint strings are passed on alongside the resolved color, so the
            // theme link survives export.
            return new Border(width, style, color, themeColorEnum, tintAndShade, tint);
        }

        /// <summary>
        /// Unknown or null values give null, meaning no vertical alignment was specified.
        /// </summary>
        public static RadVerticalAlignment? ConvertStringToVerticalAlignment(string p)
        {
            switch (p)
            {
                case "top":
                    return RadVerticalAlignment.Top;
                case "center":
                    return RadVerticalAlignment.Center;
                case "bottom":
                    return RadVerticalAlignment.Bottom;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Only Top, Center and Bottom can be written; any other value throws
        /// NotSupportedException.
        /// </summary>
        public static string ConvertVerticalAlignmentToString(RadVerticalAlignment verticalAlignment)
        {
            switch (verticalAlignment)
            {
                case RadVerticalAlignment.Top:
                    return "top";
                case RadVerticalAlignment.Center:
                    return "center";
                case RadVerticalAlignment.Bottom:
                    return "bottom";
                default:
                    throw new NotSupportedException();
            }
        }

        public static string ConvertHorizontalAlignmentToString(RadHorizontalAlignment verticalAlignment)
        {
            switch (verticalAlignment)
            {
                case RadHorizontalAlignment.Left:
                    return "left";
                case RadHorizontalAlignment.Center:
                    return "center";
                case RadHorizontalAlignment.Right:
                    return "right";
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Unlike most import conversions here, an unknown value throws NotSupportedException
        /// instead of falling back to a default.
        /// </summary>
        public static RadHorizontalAlignment ConvertStringToHorizontalAlignment(string horizontalAlignment)
        {
            switch (horizontalAlignment)
            {
                case "left":
                    return RadHorizontalAlignment.Left;
                case "center":
                    return RadHorizontalAlignment.Center;
                case "right":
                    return RadHorizontalAlignment.Right;
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Angles are written in 60000ths of a degree, rounded to the nearest unit; for example 90
        /// degrees becomes "5400000".
        /// </summary>
        public static string ConvertDegreesToOpenXml(double degrees)
        {
            int value = (int)Math.Round(degrees * 60000);
            return value.ToString();
        }

        /// <summary>
        /// The model's Paragraph anchor is written as "column", and any unlisted value also falls
        /// back to "column".
        /// </summary>
        public static string ConvertHorizontalRelativeFromToString(HorizontalRelativeFrom horizontalRelativeFrom)
        {
            switch (horizontalRelativeFrom)
            {
                case HorizontalRelativeFrom.Paragraph:
                    return "column";
                case HorizontalRelativeFrom.Page:
                    return "page";
                case HorizontalRelativeFrom.Margin:
                    return "margin";
                case HorizontalRelativeFrom.LeftMargin:
                    return "leftMargin";
                case HorizontalRelativeFrom.RightMargin:
                    return "rightMargin";
                default:
                    return "column";
            }
        }

        /// <summary>
        /// "column" and unknown values both map to Paragraph, matching the export defaults above.
        /// </summary>
        public static HorizontalRelativeFrom ConvertStringToHorizontalRelativeFrom(string source)
        {
            switch (source)
            {
                case "leftMargin":
                    return HorizontalRelativeFrom.LeftMargin;
                case "margin":
                    return HorizontalRelativeFrom.Margin;
                case "page":
                    return HorizontalRelativeFrom.Page;
                case "column":
                    return HorizontalRelativeFrom.Paragraph;
                case "rightMargin":
                    return HorizontalRelativeFrom.RightMargin;
                default:
                    return HorizontalRelativeFrom.Paragraph;
            }
        }

        /// <summary>
        /// Unlisted values fall back to "topMargin", the same default
        /// ConvertStringToVerticalRelativeFrom uses on import.
        /// </summary>
        public static string ConvertVerticalRelativeFromToString(VerticalRelativeFrom horizontalRelativeFrom)
        {
            switch (horizontalRelativeFrom)
            {
                case VerticalRelativeFrom.Paragraph:
                    return "paragraph";
                case VerticalRelativeFrom.Page:
                    return "page";
                case VerticalRelativeFrom.Margin:
                    return "margin";
                case VerticalRelativeFrom.TopMargin:
                    return "topMargin";
                case VerticalRelativeFrom.BottomMargin:
                    return "bottomMargin";
                default:
                    return "topMargin";
            }
        }

        /// <summary>
        /// "line" is read as Paragraph, so a document anchored to a line is exported again as
        /// "paragraph".
        /// </summary>
        public static VerticalRelativeFrom ConvertStringToVerticalRelativeFrom(string source)
        {
            switch (source)
            {
                case "topMargin":
                    return VerticalRelativeFrom.TopMargin;
                case "margin":
                    return VerticalRelativeFrom.Margin;
                case "page":
                    return VerticalRelativeFrom.Page;
                case "paragraph":
                case "line":
                    return VerticalRelativeFrom.Paragraph;
                case "bottomMargin":
                    return VerticalRelativeFrom.BottomMargin;
                default:
                    return VerticalRelativeFrom.TopMargin;
            }
        }

        /// <summary>
        /// Only BothSides, LeftOnly and RightOnly have their own markup names; any other wrap value
        /// is written as "bothSides".
        /// </summary>
        public static string ConvertTextWrapToString(TextWrap textWrap)
        {
            switch (textWrap)
            {
                case TextWrap.BothSides:
                    return "bothSides";
                case TextWrap.LeftOnly:
                    return "left";
                case TextWrap.RightOnly:
                    return "right";
                default:
                    return "bothSides";
            }
        }

        /// <summary>
        /// Unknown or null wrap values become BothSides, matching the export default.
        /// </summary>
        public static TextWrap ConvertStringToTextWrap(string p)
        {
            switch (p)
            {
                case "left":
                    return TextWrap.LeftOnly;
                case "bothSides":
                    return TextWrap.BothSides;
                case "right":
                    return TextWrap.RightOnly;
                default:
                    return TextWrap.BothSides;
            }
        }

        /// <summary>
        /// Unlisted tab stop types are written as "left", the same default used on import.
        /// </summary>
        public static string ConvertTabStopTypeToString(TabStopType tabStopType)
        {
            switch (tabStopType)
            {
                case TabStopType.Left:
                    return "left";
                case TabStopType.Center:
                    return "center";
                case TabStopType.Right:
                    return "right";
                case TabStopType.Decimal:
                    return "decimal";
                case TabStopType.Clear:
                    return "clear";
                default:
                    return "left";
            }
        }

        /// <summary>
        /// None and any unlisted leader give an empty string.
        /// </summary>
        public static string ConvertTabStopLeaderToString(TabStopLeader tabStopLeader)
        {
            switch (tabStopLeader)
            {
                case TabStopLeader.Dot:
                    return "dot";
                case TabStopLeader.Hyphen:
                    return "hyphen";
                case TabStopLeader.Underscore:
                    return "underscore";
                case TabStopLeader.MiddleDot:
                    return "middleDot";
                default:
                    return "";
            }
        }

        /// <summary>
        /// Unknown values, including "start" or "end", fall back to Left.
        /// </summary>
        public static TabStopType ConvertStringToTabStopType(string value)
        {
            switch (value)
            {
                case "left":
                    return TabStopType.Left;
                case "right":
                    return TabStopType.Right;
                case "decimal":
                    return TabStopType.Decimal;
                case "center":
                    return TabStopType.Center;
                case "clear":
                    return TabStopType.Clear;
                default:
                    return TabStopType.Left;
            }
        }

        /// <summary>
        /// Unknown leader names, including "none", give TabStopLeader.None.
        /// </summary>
        public static TabStopLeader ConvertStringToTabStopLeader(string value)
        {
            switch (value)
            {
                case "dot":
                    return TabStopLeader.Dot;
                case "hyphen":
                    return TabStopLeader.Hyphen;
                case "middleDot":
                    return TabStopLeader.MiddleDot;
                case "underscore":
                    return TabStopLeader.Underscore;
                default:
                    return TabStopLeader.None;
            }
        }

        /// <summary>
        /// The algorithm is written as its numeric enum value, which must therefore equal the
        /// identifier stored in the markup.
        /// </summary>
        public static string ConvertHashingAlgorithmToString(HashingAlgorithm hashingAlgorithm)
        {
            int cryptAlgorithmSid = (int)hashingAlgorithm;
            return cryptAlgorithmSid.ToString();
        }

        /// <summary>
        /// int.Parse throws on non-numeric text; a number with no matching enum member is still
        /// cast without error.
        /// </summary>
        public static HashingAlgorithm ConvertStringToHashingAlgorithm(string value)
        {
            int cryptAlgorithmSid = int.Parse(value);
            return (HashingAlgorithm)cryptAlgorithmSid;
        }

        /// <summary>
        /// Convert.ToByte rounds each component to the nearest integer and throws OverflowException
        /// outside 0 to 255, so the inputs must already be on a 0 to 255 scale.
        /// </summary>
        public static Telerik.WinControls.RichTextEditor.UI.Color? ConvertColorFromScRgbToArgb(float r, float g, float b)
        {
            byte convertedR = System.Convert.ToByte(r);
            byte convertedG = System.Convert.ToByte(g);
            byte convertedB = System.Convert.ToByte(b);
            return Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, convertedR, convertedG, convertedB);
        }

        /// <summary>
        /// Reads a shading element into the given style under caller-supplied property keys, so the
        /// same logic serves any element that has shading. When w:themeFill is present, the theme
        /// path is used and w:fill is not read at all.
        /// </summary>
        public static void ImportShd(DocxImporter reader, Style style, object fillKey, object themeFillKey, object themeFillShadeKey, object themeFillTintKey)
        {
            if (reader.HasAttribute("w:themeFill"))
            {
                var themeFillValue = reader.GetStringAttribute("w:themeFill");
                if (!string.IsNullOrEmpty(themeFillValue))
                {
                    ThemeColorsEnum? themeColor = ThemeColors.GetThemeColorsEnum(themeFillValue);
                    if (themeColor.HasValue)
                    {
                        // The theme color is recorded as soon as its name is recognised, even if
                        // the document theme cannot resolve it to an actual color.
                        style.AddProperty(themeFillKey, themeColor.Value);

                        Telerik.WinControls.RichTextEditor.UI.Color parsedColor;
                        if (reader.Theme.GetColor(themeColor.Value, out parsedColor))
                        {
                            // Shade wins over tint when both attributes exist, so only one
                            // adjustment is applied and stored.
                            if (reader.HasAttribute("w:themeFillShade"))
                            {
                                var themeFillShade = reader.GetStringAttribute("w:themeFillShade");
                                style.AddProperty(themeFillShadeKey, themeFillShade);
                                parsedColor = OpenXmlHelper.ConvertThemeFillShadeToColor(parsedColor, themeFillShade);
                            }
                            else if (reader.HasAttribute("w:themeFillTint"))
                            {
                                var themeFillTint = reader.GetStringAttribute("w:themeFillTint");
                                style.AddProperty(themeFillTintKey, themeFillTint);
                                parsedColor = OpenXmlHelper.ConvertThemeFillTintToColor(parsedColor, themeFillTint);
                            }

                            // The fill color is set only when the theme resolves the color; an
                            // unresolved theme color leaves the fill property unset.
                            style.AddProperty(fillKey, parsedColor);
                        }
                    }
                }
            }
            else if (reader.HasAttribute("w:fill"))
            {
                // "auto" resolves to white here; "none" or malformed hex gives null and no fill is
                // set.
                var color = OpenXmlHelper.ConvertStringToColor(reader.GetStringAttribute("w:fill"), Colors.White);
                if(color.HasValue)
                {
                    style.AddProperty(fillKey, color.Value);
                    // Recording ThemeColorsEnum.none marks the fill as an explicit color rather
                    // than one linked to the theme.
                    style.AddProperty(themeFillKey, ThemeColorsEnum.none);
                }
            }
        }

        /// <summary>
        /// A shade darkens the theme color: the hex value over 255 becomes a positive factor that
        /// scales luminance down in GetColorWithTint.
        /// </summary>
        public static Telerik.WinControls.RichTextEditor.UI.Color ConvertThemeFillShadeToColor(Telerik.WinControls.RichTextEditor.UI.Color themeColor, string themeFillShade)
        {
            double percentage = GetTintInPercent(themeFillShade);
            Telerik.WinControls.RichTextEditor.UI.Color changedColor = GetColorWithTint(themeColor, percentage);
            return changedColor;
        }

        /// <summary>
        /// A tint lightens the theme color: the factor is passed negated, which selects the
        /// lightening branch in GetColorWithTint.
        /// </summary>
        public static Telerik.WinControls.RichTextEditor.UI.Color ConvertThemeFillTintToColor(Telerik.WinControls.RichTextEditor.UI.Color themeColor, string themeFillTint)
        {
            double percentage = GetTintInPercent(themeFillTint);
            Telerik.WinControls.RichTextEditor.UI.Color changedColor = GetColorWithTint(themeColor, -percentage);
            return changedColor;
        }

        /// <summary>
        /// Converts a two-digit hex strength to a fraction of 255; for example "BF" gives 191/255,
        /// about 0.749, and "FF" gives 1.0.
        /// </summary>
        static double GetTintInPercent(string tint)
        {
            int decimalTintValue = OpenXmlHelper.ConvertHexToInt(tint);
            double percentage = (double)decimalTintValue/255.0;
            return percentage;
        }

        /// <summary>
        /// A positive tint multiplies luminance by the tint, so luminance 0.5 shaded by 0.749
        /// becomes about 0.37. A negative tint blends toward white: with tint -0.6, 0.5 becomes 0.5
        /// times 0.6 plus 0.4, which is 0.7. Zero returns the color unchanged.
        /// </summary>
        public static Telerik.WinControls.RichTextEditor.UI.Color GetColorWithTint(Telerik.WinControls.RichTextEditor.UI.Color color, double tint)
        {
            if (tint != 0)
            {
                HlsaColor hlsaColor = ToHlhsaColor(color);
                double lum = 0;
                if (tint < 0)
                {
                    lum = (hlsaColor.Luminance * -tint) + (1 + tint);
                }
                else
                {
                    lum = (hlsaColor.Luminance * tint);
                }
                
                // Hue, saturation and alpha are kept, so only lightness changes between the input
                // and the result.
                HlsaColor hlsaColorWithTint = new HlsaColor(hlsaColor.Hue, lum, hlsaColor.Saturation, hlsaColor.Alpha);
                Telerik.WinControls.RichTextEditor.UI.Color result = ColorFromHls(hlsaColorWithTint);
                return result;
            }

            return color;
        }

        /// <summary>
        /// Converts through the color editor's converter to obtain hue, luminance and saturation
        /// for the tint arithmetic.
        /// </summary>
        static HlsaColor ToHlhsaColor(Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            ColorConverter converter = new ColorConverter();
            RgbaColor rgb = new RgbaColor(color);
            HlsaColor hls = converter.RgbaToHlsa(rgb);

            return hls;
        }

        static Telerik.WinControls.RichTextEditor.UI.Color ColorFromHls(HlsaColor hlsaColor)
        {
            ColorConverter converter = new ColorConverter();
            RgbaColor rgb = converter.HlsaToRgba(hlsaColor);
            // The result is made fully opaque and its alpha dropped; Convert.ToByte rounds each
            // channel and throws if a channel falls outside 0 to 255.
            Telerik.WinControls.RichTextEditor.UI.Color newColor = Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, System.Convert.ToByte(rgb.Red), System.Convert.ToByte(rgb.Green), System.Convert.ToByte(rgb.Blue));
            return newColor;
        }

        /// <summary>
        /// "continuous", unknown values and null all map to Continuous.
        /// </summary>
        public static NumberingRestartType ConvertStringToNumberingRestartType(string s)
        {
            switch (s)
            {
                case "eachPage":
                    return NumberingRestartType.EachPage;
                case "eachSect":
                    return NumberingRestartType.EachSection;
                case "continuous":
                default:
                    return NumberingRestartType.Continuous;
            }
        }

        /// <summary>
        /// "eachSect" is the section value read back by ConvertStringToNumberingRestartType;
        /// unlisted values are written as "continuous".
        /// </summary>
        public static string ConvertNumberingRestartTypeToString(NumberingRestartType t)
        {
            switch (t)
            {
                case NumberingRestartType.Continuous:
                    return "continuous";
                case NumberingRestartType.EachPage:
                    return "eachPage";
                case NumberingRestartType.EachSection:
                    return "eachSect";
                default:
                    return "continuous";
            }
        }

        /// <summary>
        /// Only "sectEnd" selects the section end; every other value places endnotes at the
        /// document end.
        /// </summary>
        public static EndnotesPosition ConvertStringToEndnotesPosition(string s)
        {
            switch(s)
            {
                case "sectEnd":
                    return EndnotesPosition.SectionEnd;
                case "docEnd":
                default:
                    return EndnotesPosition.DocumentEnd;
            }
        }

        public static string ConvertEndnotesPositionToString(EndnotesPosition t)
        {
            switch (t)
            {
                case EndnotesPosition.DocumentEnd:
                    return "docEnd";
                case EndnotesPosition.SectionEnd:
                    return "sectEnd";
                default:
                    return "docEnd";
            }
        }

        /// <summary>
        /// True only when the property value was set locally on the container, so values that come
        /// from styles or defaults are not written again.
        /// </summary>
        internal static bool ShouldSerializeProperty(IStylePropertyDefinition property, DocumentElementPropertiesBase propertyContainer)
        {
            return propertyContainer.GetStyleProperty(property).ValueSource == RadValueSource.Local;
        }

        /// <summary>
        /// Decodes a four-character hex table-look value. The second character chooses banding and
        /// last-column flags, and the third chooses the first-row, last-row and first-column flags.
        /// Empty input gives null; any other length gives a look with its default flags.
        /// </summary>
        public static TableLook ApplyTableLook(string hexValue)
        {
            if (string.IsNullOrEmpty(hexValue))
            {
                return null;
            }

            TableLook tableLook = new TableLook();
     
            if (hexValue.Length == 4)
            {
                // Characters at index 1 and 2 are read as single hex digits; the first and last
                // characters are not examined.
                string rowValueString = hexValue.Substring(1, 1);
                string columnValueString = hexValue.Substring(2, 1);

                int rowValue = 0;
                int columnValue = 0;
                if (int.TryParse(rowValueString, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out rowValue) &&
                    int.TryParse(columnValueString, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out columnValue))
                {
                    // Row-nibble values 8 and above match no case and leave the flags as
                    // constructed.
                    switch (rowValue)
                    {
                        case 0:
                            tableLook.ApplyRowBanding = true;
                            tableLook.ApplyColumnBanding = true;
                            break;
                        case 1:
                            tableLook.ApplyLastColumn = true;
                            tableLook.ApplyRowBanding = true;
                            tableLook.ApplyColumnBanding = true;
                            break;
                        case 2: 
                            tableLook.ApplyRowBanding = false;
                            tableLook.ApplyColumnBanding = true;
                            break;
                        case 3:
                            tableLook.ApplyLastColumn = true;
                            tableLook.ApplyRowBanding = false;
                            tableLook.ApplyColumnBanding = true;
                            break;
                        case 4:
                            tableLook.ApplyColumnBanding = false;
                            tableLook.ApplyRowBanding = true;
                            break;
                        case 5:
                            tableLook.ApplyColumnBanding = false;
                            tableLook.ApplyLastColumn = true;
                            tableLook.ApplyRowBanding = true;
                            break;
                        case 6:
                            tableLook.ApplyRowBanding = false;
                            tableLook.ApplyColumnBanding = false;
                            tableLook.ApplyLastColumn = false;
                            break;
                        case 7:
                            tableLook.ApplyLastColumn = true;
                            tableLook.ApplyRowBanding = false;
                            tableLook.ApplyColumnBanding = false;
                            break;
                    }

                    // Column-nibble bits: 2 is first row, 4 is last row, 8 is first column. Odd
                    // values and values without a case change nothing; for example "04A0" gives
                    // row nibble 4 (row banding only) and column nibble A (first column and first
                    // row).
                    switch (columnValue)
                    {
                        case 2:
                            tableLook.ApplyFirstRow = true;
                            break;
                        case 4:
                            tableLook.ApplyLastRow = true;
                            break;
                        case 6:
                            tableLook.ApplyFirstRow = true;
                            tableLook.ApplyLastRow = true;
                            break;
                        case 8:
                            tableLook.ApplyFirstColumn = true;
                            break;
                        case 10:
                            tableLook.ApplyFirstColumn = true;
                            tableLook.ApplyFirstRow = true;
                            break;
                        case 12:
                            tableLook.ApplyFirstColumn = true;
                            tableLook.ApplyLastRow = true;
                            break;
                        case 14:
                            tableLook.ApplyFirstRow = true;
                            tableLook.ApplyLastRow = true;
                            tableLook.ApplyFirstColumn = true;
                            break;
                    }
                }
            }

            return tableLook;
        }

        /// <summary>
        /// Encodes a TableLook into the four-character form read by ApplyTableLook. Row-nibble
        /// conditions are tested from most to least specific, so that the combination is decoded
        /// back the same way.
        /// </summary>
        public static string  GetTableLookValue(TableLook tableLook)
        {
            if (tableLook == null)
            {
                // A table that never had a look set writes no w:tblLook element.
                return null;
            }

            int rowValue = 0, columnValue = 0;
            // The order matters: 7 and 6 both need no banding, so the stricter case with the last
            // column must be tested first. Look flags of first row, first column and row banding
            // only give row 4 and column A, so the result is "04A0".
            if (tableLook.ApplyLastColumn && !tableLook.ApplyRowBanding && !tableLook.ApplyColumnBanding)
            {
                rowValue = 7; 
            }
            else if (!tableLook.ApplyRowBanding && !tableLook.ApplyColumnBanding)
            {
                rowValue = 6; 
            }
            else if (tableLook.ApplyLastColumn && !tableLook.ApplyColumnBanding)
            {
                rowValue = 5; 
            }
            else if (!tableLook.ApplyColumnBanding)
            {
                rowValue = 4; 
            }
            else if (tableLook.ApplyLastColumn && !tableLook.ApplyRowBanding)
            {
                rowValue = 3; 
            }
            else if (!tableLook.ApplyRowBanding)
            {
                rowValue = 2;
            }
            else if (tableLook.ApplyLastColumn)
            {
                rowValue = 1;
            }

            // Builds the column nibble as a sum of bits: 8 for first column, 4 for last row, 2 for
            // first row; 14 means all three.
            if (tableLook.ApplyFirstColumn && tableLook.ApplyLastRow && tableLook.ApplyFirstRow)
            {
                columnValue = 14;
            }
            else if (tableLook.ApplyFirstColumn && tableLook.ApplyLastRow)
            {
                columnValue = 12;
            }
            else if (tableLook.ApplyFirstColumn && tableLook.ApplyFirstRow)
            {
                columnValue = 10;
            }
            else if (tableLook.ApplyFirstColumn)
            {
                columnValue = 8;
            }
            else if (tableLook.ApplyLastRow && tableLook.ApplyFirstRow)
            {
                columnValue = 6;
            }
            else if (tableLook.ApplyLastRow)
            {
                columnValue = 4;
            }
            else if (tableLook.ApplyFirstRow)
            {
                columnValue = 2;
            }

            // Each nibble is written as one uppercase hex digit between fixed "0" characters. When
            // both nibbles are zero, the empty string is returned instead of "0000".
            if (rowValue > 0 || columnValue > 0)
            {
                string row = rowValue.ToString("X");
                string column = columnValue.ToString("X");
                string value = "0" + row + column + "0";
                return value;
            }

            return string.Empty;
        }

        /// <summary>
        /// Reads the w:type attribute and maps each markup name to its conditional style type;
        /// missing or unknown types give null so that the caller can skip the element.
        /// </summary>
        public static ConditionalTableStyleTypes? GetConditionalTableStyleType(DocxImporter reader)
        {
            ConditionalTableStyleTypes? returnValue = null;

            string type = reader.GetStringAttribute("w:type");
            switch (type)
            {
                case "firstRow":
                    returnValue = ConditionalTableStyleTypes.FirstRow;
                    break;
                case "lastRow":
                    returnValue = ConditionalTableStyleTypes.LastRow;
                    break;
                case "firstCol":
                    returnValue = ConditionalTableStyleTypes.FirstColumn;
                    break;
                case "lastCol":
                    returnValue = ConditionalTableStyleTypes.LastColumn;
                    break;
                case "band1Vert":
                    returnValue = ConditionalTableStyleTypes.OddColumnBanding;
                    break;
                case "band2Vert":
                    returnValue = ConditionalTableStyleTypes.EvenColumnBanding;
                    break;
                case "band1Horz":
                    returnValue = ConditionalTableStyleTypes.OddRowBanding;
                    break;
                case "band2Horz":
                    returnValue = ConditionalTableStyleTypes.EvenRowBanding;
                    break;
                case "neCell":
                    returnValue = ConditionalTableStyleTypes.TopRightCell;
                    break;
                case "nwCell":
                    returnValue = ConditionalTableStyleTypes.TopLeftCell;
                    break;
                case "seCell":
                    returnValue = ConditionalTableStyleTypes.BottomRightCell;
                    break;
                case "swCell":
                    returnValue = ConditionalTableStyleTypes.BottomLeftCell;
                    break;
            }

            return returnValue;
        }

        /// <summary>
        /// Inverse of GetConditionalTableStyleType; any type without a case gives an empty string.
        /// </summary>
        public static string GetConditionalTableStyleTypeInString(ConditionalTableStyleTypes key)
        {
            string value = string.Empty;
            switch (key)
            {
                case ConditionalTableStyleTypes.FirstRow:
                    value = "firstRow";
                    break;
                case ConditionalTableStyleTypes.LastRow:
                    value = "lastRow";
                    break;
                case ConditionalTableStyleTypes.FirstColumn:
                    value = "firstCol";
                    break;
                case ConditionalTableStyleTypes.LastColumn:
                    value = "lastCol";
                    break;
                case ConditionalTableStyleTypes.OddColumnBanding:
                    value = "band1Vert";
                    break;
                case ConditionalTableStyleTypes.EvenColumnBanding:
                    value = "band2Vert";
                    break;
                case ConditionalTableStyleTypes.OddRowBanding:
                    value = "band1Horz";
                    break;
                case ConditionalTableStyleTypes.EvenRowBanding:
                    value = "band2Horz";
                    break;
                case ConditionalTableStyleTypes.TopRightCell:
                    value = "neCell";
                    break;
                case ConditionalTableStyleTypes.TopLeftCell:
                    value = "nwCell";
                    break;
                case ConditionalTableStyleTypes.BottomRightCell:
                    value = "seCell";
                    break;
                case ConditionalTableStyleTypes.BottomLeftCell:
                    value = "swCell";
                    break;
            }

            return value;
        }

        /// <summary>
        /// Missing attributes leave the matching RevisionInfo members at whatever the constructor
        /// set.
        /// </summary>
        public static RevisionInfo ReadRevisionInfo(DocxImporter reader)
        {
            RevisionInfo info = new RevisionInfo();

            if (reader.HasAttribute("w:date"))
            {
                string date = reader.GetStringAttribute("w:date");
                // A date that the converter cannot parse, or that does not convert to DateTime, is
                // replaced with the current local time rather than failing the import.
                DateTime parsedDate = DateTime.Now;
                try
                {
                    parsedDate = (DateTime)dateConverter.ConvertFromString(date);
                }
                catch
                {
                    parsedDate = DateTime.Now;
                }

                info.Date = parsedDate;
            }
        
            if (reader.HasAttribute("w:author"))
            {
                info.Author = reader.GetStringAttribute("w:author");
            }

            return info;
        }

        /// <summary>
        /// Every call uses up one revision id from the shared export context, whose counter is
        /// post-incremented, so ids are unique within one export. The id is written even when info
        /// is null.
        /// </summary>
        public static void WriteRevisionInfo(RevisionInfo info, DocxExporter writer)
        {
            int revisionID = writer.Context.RevisionIDCounter++;
            writer.WriteWmlAttribute("id", revisionID);

            if (info != null)
            {
                // Date and author are written only when info exists, using the same converter that
                // ReadRevisionInfo parses with.
                string date = dateConverter.ConvertToString(info.Date);
                writer.WriteWmlAttribute("date", date);
                writer.WriteWmlAttribute("author", info.Author);
            }
        }

        /// <summary>
        /// Only "right" and "center" are recognised; anything else, including null, is Left.
        /// </summary>
        public static RadHorizontalAlignment ConvertStringToTableHorizontalAlignment(string alignment)
        {
            if (alignment == "right")
            {
                return RadHorizontalAlignment.Right;
            }

            if (alignment == "center")
            {
                return RadHorizontalAlignment.Center;
            }

            return RadHorizontalAlignment.Left;
        }

        /// <summary>
        /// Writes the lower-cased enum name, so Left, Center and Right become the strings that
        /// ConvertStringToTableHorizontalAlignment reads back.
        /// </summary>
        public static string ConvertTableHorizontalAlignmentToString(RadHorizontalAlignment align)
        {
            return align.ToString().ToLower();
        }

        /// <summary>
        /// None is written as an empty string; the four languages use culture tags, and any other
        /// value throws NotSupportedException.
        /// </summary>
        public static string ConvertLineBreakingRuleLanguageToString(LineBreakingRuleLanguage language)
        {
            switch (language)
            {
                case LineBreakingRuleLanguage.None:
                    return string.Empty;
                case LineBreakingRuleLanguage.ChineseSimplified:
                    return "zh-CN";
                case LineBreakingRuleLanguage.ChineseTraditional:
                    return "zh-TW";
                case LineBreakingRuleLanguage.Japanese:
                    return "ja-JP";
                case LineBreakingRuleLanguage.Korean:
                    return "ko-KR";
            }

            throw new NotSupportedException("Not supported line breaking character rule language type. ");
        }

        /// <summary>
        /// Unknown tags, including other regional variants of the same languages, give None.
        /// </summary>
        public static LineBreakingRuleLanguage ConvertStringToLineBreakingRuleLanguage(string language)
        {
            switch (language)
            {
                case "zh-CN":
                    return LineBreakingRuleLanguage.ChineseSimplified;
                case "zh-TW":
                    return LineBreakingRuleLanguage.ChineseTraditional;
                case "ja-JP":
                    return LineBreakingRuleLanguage.Japanese;
                case "ko-KR":
                    return LineBreakingRuleLanguage.Korean;
                default:
                    return LineBreakingRuleLanguage.None;
            }
        }
    }
}
