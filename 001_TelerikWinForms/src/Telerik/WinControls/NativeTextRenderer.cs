using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    /// <summary>A range of Unicode code points a font has glyphs for (both ends included).</summary>
    public struct FontRange
    {
        public FontRange(ushort low, ushort high)
        {
            this.Low = low;
            this.High = high;
        }

        public ushort Low;
        public ushort High;
    }

    /// <summary>
    /// Draws text with GDI (TextRenderer) on a graphics surface, one call per string, and reads
    /// the Unicode ranges a font covers. Stand-in for the core's renderer; only what the
    /// rich-text editor calls. As with GDI on a device context, points are in the surface's own
    /// (control) coordinates: the graphics' world transform is not applied to them.
    /// </summary>
    public class NativeTextRenderer : IDisposable
    {
        private const TextFormatFlags DrawFlags = TextFormatFlags.NoPadding | TextFormatFlags.NoPrefix | TextFormatFlags.NoClipping;

        private Graphics graphics;

        public NativeTextRenderer(Graphics graphics)
        {
            this.graphics = graphics;
        }

        public void DrawString(string text, Font font, Color color, Point point)
        {
            if (this.graphics == null || string.IsNullOrEmpty(text))
            {
                return;
            }

            System.Drawing.Drawing2D.GraphicsState state = this.graphics.Save();
            try
            {
                this.graphics.ResetTransform();
                TextRenderer.DrawText(this.graphics, text, font, point, color, DrawFlags);
            }
            finally
            {
                this.graphics.Restore(state);
            }
        }

        private float scaleX = 1f;
        private float scaleY = 1f;

        /// <summary>Stretches what is drawn next (1, 1: no stretch); positions are scaled too.</summary>
        public void SetWorldScale(float scaleX, float scaleY)
        {
            this.scaleX = scaleX;
            this.scaleY = scaleY;
        }

        public void DrawString(string text, Font font, Color color, PointF point)
        {
            if (this.scaleX == 1f && this.scaleY == 1f)
            {
                this.DrawString(text, font, color, Point.Round(point));
                return;
            }

            this.DrawScaled(text, font, color, point);
        }

        /// <summary>
        /// Text with an alpha colour (GDI cannot blend): drawn with GDI+ inside the box of the given
        /// size at the point.
        /// </summary>
        public void DrawTransparentText(string text, Font font, Color color, PointF point, SizeF size)
        {
            if (this.graphics == null || string.IsNullOrEmpty(text))
            {
                return;
            }

            if (this.scaleX != 1f || this.scaleY != 1f)
            {
                this.DrawScaled(text, font, color, point);
                return;
            }

            System.Drawing.Drawing2D.GraphicsState state = this.graphics.Save();
            try
            {
                this.graphics.ResetTransform();
                using (SolidBrush brush = new SolidBrush(color))
                {
                    this.graphics.DrawString(text, font, brush, new RectangleF(point, new SizeF(Math.Max(size.Width, 1), Math.Max(size.Height, 1))), StringFormat.GenericTypographic);
                }
            }
            finally
            {
                this.graphics.Restore(state);
            }
        }

        private void DrawScaled(string text, Font font, Color color, PointF point)
        {
            if (this.graphics == null || string.IsNullOrEmpty(text))
            {
                return;
            }

            System.Drawing.Drawing2D.GraphicsState state = this.graphics.Save();
            try
            {
                this.graphics.ResetTransform();
                this.graphics.ScaleTransform(this.scaleX, this.scaleY);
                using (SolidBrush brush = new SolidBrush(color))
                {
                    this.graphics.DrawString(text, font, brush, point, StringFormat.GenericTypographic);
                }
            }
            finally
            {
                this.graphics.Restore(state);
            }
        }

        public void Dispose()
        {
            this.graphics = null;
        }

        /// <summary>
        /// The ranges of the font's character map (GetFontUnicodeRanges of GDI); where GDI is not
        /// available, the printable Basic Latin and Latin-1/Latin Extended ranges.
        /// </summary>
        public static List<FontRange> GetUnicodeRangesForFont(Font font)
        {
            List<FontRange> result = new List<FontRange>();
            if (Environment.OSVersion.Platform == PlatformID.Win32NT)
            {
                try
                {
                    using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
                    {
                        IntPtr hdc = g.GetHdc();
                        IntPtr hfont = font.ToHfont();
                        IntPtr old = SelectObject(hdc, hfont);
                        try
                        {
                            uint size = GetFontUnicodeRanges(hdc, IntPtr.Zero);
                            if (size > 0)
                            {
                                IntPtr glyphSet = Marshal.AllocHGlobal((int)size);
                                try
                                {
                                    GetFontUnicodeRanges(hdc, glyphSet);
                                    // GLYPHSET: cbThis, flAccel, cGlyphsSupported, cRanges, then
                                    // WCRANGE { wcLow, cGlyphs } pairs.
                                    int count = Marshal.ReadInt32(glyphSet, 12);
                                    for (int i = 0; i < count; i++)
                                    {
                                        ushort low = (ushort)Marshal.ReadInt16(glyphSet, 16 + i * 4);
                                        ushort glyphs = (ushort)Marshal.ReadInt16(glyphSet, 18 + i * 4);
                                        result.Add(new FontRange(low, (ushort)(low + glyphs - 1)));
                                    }
                                }
                                finally
                                {
                                    Marshal.FreeHGlobal(glyphSet);
                                }
                            }
                        }
                        finally
                        {
                            SelectObject(hdc, old);
                            DeleteObject(hfont);
                            g.ReleaseHdc(hdc);
                        }
                    }
                }
                catch (DllNotFoundException)
                {
                    result.Clear();
                }
                catch (EntryPointNotFoundException)
                {
                    result.Clear();
                }
            }

            if (result.Count == 0)
            {
                result.Add(new FontRange(0x20, 0x7E));
                result.Add(new FontRange(0xA0, 0x24F));
            }

            return result;
        }

        [DllImport("gdi32.dll")]
        private static extern uint GetFontUnicodeRanges(IntPtr hdc, IntPtr lpgs);

        [DllImport("gdi32.dll")]
        private static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);

        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);
    }
}
