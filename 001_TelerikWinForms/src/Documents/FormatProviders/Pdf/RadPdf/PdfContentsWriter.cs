/*
 * Emits the PDF page content stream for a laid-out page as raw operators written through the
 * shared PdfWriter: text runs, stroked polylines, filled and outlined rectangles, and placed
 * images. Callers give coordinates in DIPs with the origin at the top-left, and TranslatePoint
 * converts them to points measured up from the page bottom, as PDF expects. Each drawing method
 * wraps its operators in a q/Q pair from PushState, so the colors, widths and matrices it sets end
 * with that call. The public Translate and Rotate change the current matrix inside whatever state
 * the caller has pushed. Text goes through BuildDrawingString, which turns characters into glyph
 * ids and kerning numbers for a TJ array, and font and image names come from pageResources.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfContentsWriter
    {
        /// <summary>
        /// Page size in DIPs; only its height is read, to flip y in TranslatePoint.
        /// </summary>
        readonly Size pageSize;
        readonly PdfWriter writer;
        readonly PdfPageResources pageResources;
        readonly GlyphManager glyphManager;

        public PdfContentsWriter(Size pageSize, PdfWriter writer, PdfPageResources pageResources, GlyphManager glyphManager)
        {
            this.pageSize = pageSize;
            this.writer = writer;
            this.pageResources = pageResources;
            this.glyphManager = glyphManager;
        }

        /// <summary>
        /// Converts a top-left-origin DIP point to PDF points and flips y against the page height.
        /// Example: with a page height of 1000 DIP, the point (100, 200) becomes (DipToPoint(100),
        /// DipToPoint(800)).
        /// </summary>
        Point TranslatePoint(Point p)
        {
            double x = Unit.DipToPoint(p.X);
            double y = Unit.DipToPoint(this.pageSize.Height - p.Y);
            return new Point(x, y);
        }

        /// <summary>
        /// Writes "q" at once and "Q" when the result is disposed, so it belongs in a using block
        /// around exactly the operators to be scoped; nested pushes close in reverse order.
        /// </summary>
        public StatePusher PushState()
        {
            return new StatePusher(this.writer);
        }

        public void DrawString(Color color, Point position, PdfType0Font type0Font, double fontSize, string text)
        {
            // After the flip, the shift below uses the ascender in thousandths of the em. Example:
            // a 20 DIP font with ascender 800 moves down by DipToPoint(20) * 0.8.
            Point translated = TranslatePoint(position);

            //the font is drawn up the point coordinates, so we have to shift them down to match the bounding box
            translated.Y -= Unit.DipToPoint(fontSize) * (type0Font.GlyphManager.GetAscender(type0Font.FontFamily) / 1000d);
            
            // The text object sets the color, selects the font resource at the size in points,
            // moves to the baseline and shows the glyph array; the invariant culture keeps '.' as
            // the decimal point in every number.
            string hexString = string.Format(CultureInfo.InvariantCulture,
"BT\r\n{0}\r\n/{1} {2} Tf\r\n{3} {4} Td\r\n[{5}] TJ\r\nET\r\n", PdfFormatHelper.FormatColorHighlight(color), pageResources[type0Font].EscapedName, Unit.DipToPoint(fontSize), translated.X, translated.Y, this.BuildDrawingString(text, type0Font));

            // The string is composed first and written only inside the pushed state, so the color
            // set by the text object is undone by the closing Q.
            using(this.PushState())
            {
                this.writer.WriteRaw(hexString);
            }
        }

        /// <summary>
        /// Produces the contents of the TJ array: each glyph id as four hex digits, grouped into
        /// &lt;...&gt; strings, with a kerning number between groups wherever the kerning before a
        /// character is nonzero. Example: glyph ids 1, 2, 3 with kernings [0, -80, 0] give
        /// "&lt;0001&gt;-80&lt;00020003&gt;".
        /// </summary>
        string BuildDrawingString(string text, PdfType0Font font)
        {
            int currentCharIndex = 0;
            // Each UTF-16 code unit is looked up on its own, so a character outside the Basic
            // Multilingual Plane is looked up as two surrogate halves.
            int[] decodedChars = text.Select(c => (int)c).ToArray();

            List<int> cids = new List<int>();
            for (int i = 0; i < decodedChars.Length; i++)
            {
                ushort cid;
                // The key carries the family's bold and italic flags, so the lookup is made for
                // that exact face.
                this.glyphManager.TryGetGlyphId(new PdfFontKey(font.FontFamily), decodedChars[i], out cid);
                cids.Add(cid);
            }
            // Built from the same text, so kernings has one entry per cid and the indexes line up.
            int[] kernings = this.CalculateKernings(text, font);

            // currentCharIndex is shared with the lambda and advanced once per cid; ToArray
            // enumerates the sequence exactly once and in order, which keeps the counter aligned
            // with kernings. int.MinValue marks that there is no previous or next character.
            return string.Join("", cids.Select(c =>
            {
                string result = this.GetFinalStringFormat(c, currentCharIndex > 0 ? kernings[currentCharIndex - 1] : int.MinValue
                    , kernings[currentCharIndex],
                    currentCharIndex + 1 < kernings.Length ? kernings[currentCharIndex + 1] : int.MinValue);
                currentCharIndex++;
                return result;
            }).ToArray());
        }

        /// <summary>
        /// Entry i holds the kerning between characters i-1 and i, truncated to an int; entry 0 is
        /// always 0. An empty string gives an empty array.
        /// </summary>
        int[] CalculateKernings(string text, PdfType0Font font)
        {
            int[] kernings = new int[text.Length];
            if (kernings.Length > 0) kernings[0] = 0;
            for (int i = 1; i < text.Length; i++)
            {
                char leftChar = text[i - 1];
                char rightChar = text[i];
                string pairString = leftChar + string.Empty + rightChar;
                // The pair string is the two characters side by side; the cast truncates the
                // double toward zero, so -80.7 becomes -80.
                double kerningError = font.GlyphManager.GerKerningError(pairString, font.FontFamily);
                kernings[i] = (int)kerningError;
            }
            return kernings;
        }

        /// <summary>
        /// Wraps one glyph id: "&lt;" when a group starts here, "&gt;" when one ends here, and the
        /// current kerning in front when it separates this glyph from the previous group. The first
        /// glyph's kerning is always 0, so no number precedes it.
        /// </summary>
        string GetFinalStringFormat(int c, int previousKern, int currentKern, int nextKern)
        {
            Tuple<bool, bool, bool> tmpBrakets = this.CalculateBracketsAtPosition(previousKern, currentKern, nextKern);
            string startBracket = tmpBrakets.Item1 ? "<" : string.Empty;
            string endBracket = tmpBrakets.Item2 ? ">" : string.Empty;
            // A zero kerning is never written, so neighbouring glyphs with no kerning between them
            // stay in one hex string.
            string stringFormat = currentKern == 0 || !tmpBrakets.Item3 ? "{1}{0}{2}" : "{3}{1}{0}{2}";
            return string.Format(stringFormat, c.ToString("X4"), startBracket, endBracket, currentKern);
        }

        /// <summary>
        /// Item1 starts a group at the first glyph or after a nonzero kerning; Item2 ends a group
        /// at the last glyph or before a nonzero kerning; Item3 puts a kerning number before this
        /// glyph, true only when it is not the first and its own kerning is nonzero.
        /// </summary>
        Tuple<bool, bool, bool> CalculateBracketsAtPosition(int previous, int current, int next)
        {
            bool isStartPinned;
            bool isClosePinned;
            if(previous != int.MinValue)
            {
                if(current == 0)
                {
                    isStartPinned = false;
                    isClosePinned = false;
                }
                else
                {
                    isStartPinned = true;
                    isClosePinned = true;
                }
            }
            else
            {
                isStartPinned = true;
                isClosePinned = false;
            }

            bool isEndPinned;
            if(next != int.MinValue)
            {
                if(next == 0)
                {
                    isEndPinned = false;
                }
                else
                {
                    isEndPinned = true;
                }
            }
            else
            {
                isEndPinned = true;
            }

            // The tuple is ordered start, end, close, not the order the flags are computed in;
            // GetFinalStringFormat reads Item2 as the closing ">" and Item3 as the kerning prefix.
            Tuple<bool, bool, bool> result = new Tuple<bool, bool, bool>(isStartPinned, isEndPinned, isClosePinned);
            return result;
        }

        /// <summary>
        /// Draws a solid polyline through the overload with no dash pattern.
        /// </summary>
        public void DrawLines(Color color, double thickness, params Point[] points)
        {
            this.DrawLines(color, thickness, null, 0, points);
        }

        /// <summary>
        /// Strokes one open polyline through the points in order; at least one point is needed,
        /// since points[0] is read unconditionally. With a non-empty dashArray the lengths are
        /// converted to points and doubled before the d operator; a null or empty array keeps the
        /// dash setting of the enclosing state.
        /// </summary>
        public void DrawLines(Color color, double thickness, double[] dashArray, double dashOffset, params Point[] points)
        {
            using(this.PushState())
            {
                this.writer.WriteRawLine(PdfFormatHelper.FormatColorNonHighlight(color));
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture,
@"{0} w", Unit.DipToPoint(thickness)));

                if(dashArray != null && dashArray.Length > 0)
                {
                    this.writer.WriteObject(dashArray.Select(i => Unit.DipToPoint(i) * 2).ToArray());
                    this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @" {0} d", Unit.DipToPoint(dashOffset)));
                }

                // "m" starts the path and each later point adds an "l" segment; "S" strokes
                // without closing, so a closed shape must repeat its first point, as DrawRectangle
                // does.
                Point p1 = this.TranslatePoint(points[0]);
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture,
@"{0} {1} m", p1.X, p1.Y));

                for(int i = 1; i < points.Length; i++)
                {
                    Point p = this.TranslatePoint(points[i]);
                    this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture,
@"{0} {1} l", p.X, p.Y));
                }

                this.writer.WriteRawLine("S");
            }
        }

        /// <summary>
        /// Fills a path through the four corners and back to the first, using "f"; the color goes
        /// through the same helper as text, while strokes use FormatColorNonHighlight.
        /// </summary>
        public void FillRectangle(Color color, Rect rectangle)
        {
            using(this.PushState())
            {
                this.writer.WriteRawLine(PdfFormatHelper.FormatColorHighlight(color));
                
                Point topLeft = this.TranslatePoint(new Point(rectangle.Left, rectangle.Top));
                Point topRight = this.TranslatePoint(new Point(rectangle.Right, rectangle.Top));
                Point bottomRight = this.TranslatePoint(new Point(rectangle.Right, rectangle.Bottom));
                Point bottomLeft = this.TranslatePoint(new Point(rectangle.Left, rectangle.Bottom));
                
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"{0} {1} m", topLeft.X, topLeft.Y));
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"{0} {1} l", topRight.X, topRight.Y));
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"{0} {1} l", bottomRight.X, bottomRight.Y));
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"{0} {1} l", bottomLeft.X, bottomLeft.Y));
                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"{0} {1} l", topLeft.X, topLeft.Y));
                this.writer.WriteRawLine(@"f");
            }
        }

        public void FillRectangle(Color color, RectangleF rectangle)
        {
            this.FillRectangle(color, rectangle.ToRect());
        }

        /// <summary>
        /// Outlines the rectangle by stroking five points, the last repeating the first so the
        /// border closes; corners stay in DIPs because DrawLines translates them.
        /// </summary>
        public void DrawRectangle(Color color, double thickness, RectangleF rectangle)
        {
            this.DrawLines(color, thickness, new Point[]
            {
                new Point(rectangle.Left, rectangle.Top),
                new Point(rectangle.Right, rectangle.Top),
                new Point(rectangle.Right, rectangle.Bottom),
                new Point(rectangle.Left, rectangle.Bottom),
                new Point(rectangle.Left, rectangle.Top)
            });
        }
        /// <summary>
        /// Image XObjects are painted into the unit square, so the matrix first moves the origin to
        /// the target's lower-left corner and then scales by the target size in points; scaling
        /// first would also scale the offset.
        /// </summary>
        public void DrawImage(PdfImage image, RectangleF targetRectangle)
        {
            // Left and Bottom in DIPs become the lower-left corner once y is flipped.
            Point topLeft = TranslatePoint(
                new Point(targetRectangle.Left, targetRectangle.Bottom));
            Point size = new Point(
                Unit.DipToPoint(targetRectangle.Width),
                Unit.DipToPoint(targetRectangle.Height));

            using (PushState())
            {
                TranslateInternal(topLeft);
                ScaleInternal(size);

                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"/{0} Do", this.pageResources[image].EscapedName));
            }
        }

        /// <summary>
        /// Adds a relative translation to the current matrix; p is already in points, with y
        /// pointing up.
        /// </summary>
        void TranslateInternal(Point p)
        {
            this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture,
@"1 0 0 1 {0} {1} cm",
p.X, p.Y));
        }

        /// <summary>
        /// Converts the offset to points but does not flip y, so a positive Y moves content up the
        /// page; it writes no q/Q, so the caller scopes it with PushState.
        /// </summary>
        public void Translate(Point p)
        {
            this.TranslateInternal(new Point(Unit.DipToPoint(p.X), Unit.DipToPoint(p.Y)));
        }

        void ScaleInternal(Point p)
        {
            this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"{0} 0 0 {1} 0 0 cm", p.X, p.Y));
        }

        /// <summary>
        /// Same conversion and scoping as Translate; the center is taken in the y-up frame, not
        /// flipped.
        /// </summary>
        public void Rotate(Point center, double degrees)
        {
            this.RotateInternal(new Point(Unit.DipToPoint(center.X), Unit.DipToPoint(center.Y)), degrees);
        }

        /// <summary>
        /// Moves to the center, rotates and moves back, so the rotation pivots on center. The angle
        /// is negated, so positive degrees turn clockwise on the page. Example: 90 degrees gives
        /// -π/2, cos ≈ 0 and sin = -1, so the matrix is roughly "0 -1 1 0 0 0 cm".
        /// </summary>
        void RotateInternal(Point center, double degrees)
        {
            double radianAngle = (-degrees / 180) * Math.PI;
            this.TranslateInternal(new Point(center.X, center.Y));
            double sin = Math.Sin(radianAngle);
            double cos = Math.Cos(radianAngle);

            this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture,
@"{0} {1} {2} {3} 0 0 cm",
cos, sin, -sin, cos));

            this.TranslateInternal(new Point(-center.X, -center.Y));
        }

        public void DrawRotatedImage(PdfImage image, RectangleF targetRectangle, double rotationAroundCenter)
        {
            Point topLeft = TranslatePoint(
                new Point(targetRectangle.Left, targetRectangle.Bottom));
            Point size = new Point(
                Unit.DipToPoint(targetRectangle.Width),
                Unit.DipToPoint(targetRectangle.Height));

            using (this.PushState())
            {
                // A zero angle skips the rotation matrices. The rotation comes first, so the later
                // move and scale happen in the rotated frame, turning the image about its own
                // center: its lower-left corner plus half its size in points.
                if (rotationAroundCenter != 0)
                {
                    RotateInternal(
                        new Point(
                            topLeft.X + size.X / 2.0,
                            topLeft.Y + size.Y / 2.0),
                        rotationAroundCenter);
                }
                TranslateInternal(topLeft);
                ScaleInternal(size);

                this.writer.WriteRawLine(string.Format(CultureInfo.InvariantCulture, @"/{0} Do", this.pageResources[image].EscapedName));
            }
        }

        /// <summary>
        /// Brackets a graphics-state save and restore: each instance writes one "q" when built and
        /// one "Q" per Dispose, so it must be disposed exactly once.
        /// </summary>
        public class StatePusher : IDisposable
        {
            readonly PdfWriter writer;

            public StatePusher(PdfWriter writer)
            {
                this.writer = writer;
                this.writer.WriteRawLine("q");
            }

            public void Dispose()
            {
                this.writer.WriteRawLine("Q");
            }
        }
    }
}
