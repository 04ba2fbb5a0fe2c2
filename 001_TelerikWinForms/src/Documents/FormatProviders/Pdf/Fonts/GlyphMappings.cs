/*
 * Finds a font's glyph index for a character through GDI. Each call gets a screen device context
 * and creates a 12-point font from the key. It selects that font into the context, asks for the
 * index of a single character, then releases the context and deletes the font handle. A lookup
 * counts as successful only when the returned index is not the 0xFFFF marker for a missing glyph.
 */
using System;
using System.Runtime.InteropServices;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts
{
    internal class GlyphMappings
    {
        public const long GDI_ERROR = 0xFFFFFFFFL;
        public const int GGI_MARK_NONEXISTING_GLYPHS = 0x0001;

        public GlyphMappings()
        {
        }

        public bool TryGetGlyphId(PdfFontKey key, int unicode, out ushort glyphId)
        {
            // Convert.ToChar throws OverflowException for values outside 0 to 65535, so only
            // single UTF-16 code units can be looked up.
            char character = Convert.ToChar(unicode);

            var glyphIndices = new short[1];

            // A null window handle makes GetDC return the device context of the whole screen.
            var windowHandle = new HandleRef(null, IntPtr.Zero);
            var hdc = Telerik.WinControls.NativeMethods.GetDC(windowHandle);
            var sysFontStyle = (System.Drawing.FontStyle)key.FontStyle;
            // Any weight heavier than Normal is reduced to the Bold style flag.
            if (key.FontWeight > Telerik.WinControls.RichTextEditor.UI.FontWeights.Normal)
            {
                sysFontStyle |= System.Drawing.FontStyle.Bold;
            }

            // The size only serves to create a selectable font, since the glyph index does not
            // depend on point size.
            var font = new System.Drawing.Font(key.FontFamily, 12F, sysFontStyle);
            var hFont = font.ToHfont();

            Telerik.WinControls.NativeMethods.SelectObject(new HandleRef(null, hdc), new HandleRef(null, hFont));

            // The flags argument 1 equals GGI_MARK_NONEXISTING_GLYPHS, so a character the font
            // lacks comes back as index 0xFFFF.
            int glyphCount = Telerik.WinControls.NativeMethods.GetGlyphIndices(hdc, character.ToString(), 1, glyphIndices, 1);

            // The cast keeps the bits, so a returned -1 becomes 65535 (ushort.MaxValue).
            glyphId = (ushort)glyphIndices[0];

            Telerik.WinControls.NativeMethods.ReleaseDC(windowHandle, new HandleRef(null, hdc));
            Telerik.WinControls.NativeMethods.DeleteObject(new HandleRef(null, hFont));
            font.Dispose();

            return glyphCount != GDI_ERROR && glyphId != ushort.MaxValue;
        }
    }
}
