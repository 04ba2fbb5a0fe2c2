// Stands in for Telerik.WinControls.NativeMethods, the core's Win32 GDI/user32 wrappers. There are no Windows DLLs
// here: device contexts, bitmaps and brushes are handles in a small table; InvertRect fills the rectangle on the
// Graphics behind the DC; PatBlt with PATINVERT XORs the rectangle on screen through ControlPaint; glyph lookups
// give each character's own code as its glyph index (no font tables here). Internal: only 001 (a friend assembly) calls
// it, and a public one would make the parts' own NativeMethods ambiguous where they import Telerik.WinControls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    internal static class NativeMethods
    {
        public const int BS_PATTERN = 3;
        public const int DCX_CACHE = 0x2;
        public const int DCX_LOCKWINDOWUPDATE = 0x400;
        public const int PATINVERT = 0x5A0049;

        public static readonly HandleRef NullHandleRef = new HandleRef(null, IntPtr.Zero);

        private static readonly Dictionary<IntPtr, object> handles = new Dictionary<IntPtr, object>();
        private static long nextHandle = 0x7F000000;

        [StructLayout(LayoutKind.Sequential)]
        public struct RECT
        {
            public int left;
            public int top;
            public int right;
            public int bottom;

            public RECT(int left, int top, int right, int bottom)
            {
                this.left = left;
                this.top = top;
                this.right = right;
                this.bottom = bottom;
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        public class LOGBRUSH
        {
            public int lbStyle;
            public int lbColor;
            public IntPtr lbHatch;
        }

        private sealed class DeviceContext
        {
            public Control Control;
            public object Selected;
        }

        private static IntPtr Register(object value)
        {
            lock (handles)
            {
                IntPtr h = new IntPtr(++nextHandle);
                handles[h] = value;
                return h;
            }
        }

        private static object Lookup(IntPtr handle)
        {
            lock (handles)
            {
                object value;
                return handles.TryGetValue(handle, out value) ? value : null;
            }
        }

        private static void Remove(IntPtr handle)
        {
            lock (handles)
            {
                handles.Remove(handle);
            }
        }

        public static IntPtr GetDC(HandleRef hWnd)
        {
            return Register(new DeviceContext { Control = hWnd.Wrapper as Control });
        }

        public static IntPtr GetDCEx(HandleRef hWnd, HandleRef hrgnClip, int flags)
        {
            return GetDC(hWnd);
        }

        public static int ReleaseDC(HandleRef hWnd, HandleRef hDC)
        {
            Remove(hDC.Handle);
            return 1;
        }

        public static IntPtr CreateBitmap(int width, int height, int planes, int bitsPerPixel, byte[] bits)
        {
            return Register(new Size(width, height));
        }

        public static IntPtr CreateBrushIndirect(LOGBRUSH lb)
        {
            return Register(lb);
        }

        public static IntPtr SelectObject(HandleRef hdc, HandleRef obj)
        {
            DeviceContext dc = Lookup(hdc.Handle) as DeviceContext;
            if (dc == null)
            {
                return IntPtr.Zero;
            }

            object old = dc.Selected;
            dc.Selected = obj.Handle;
            return old is IntPtr ? (IntPtr)old : IntPtr.Zero;
        }

        public static bool DeleteObject(HandleRef hObject)
        {
            Remove(hObject.Handle);
            return true;
        }

        /// <summary>PATINVERT: toggles the rectangle of the DC's window on screen (drawn twice, it is gone).</summary>
        public static bool PatBlt(HandleRef hdc, int x, int y, int width, int height, int rop)
        {
            DeviceContext dc = Lookup(hdc.Handle) as DeviceContext;
            Control control = dc != null ? dc.Control : hdc.Wrapper as Control;
            if (control == null || !control.IsHandleCreated)
            {
                return false;
            }

            ControlPaint.FillReversibleRectangle(control.RectangleToScreen(new Rectangle(x, y, width, height)), Color.Black);
            return true;
        }

        /// <summary>Darkens the rectangle on the Graphics the DC was taken from (the caret).</summary>
        public static bool InvertRect(IntPtr hDC, ref RECT rect)
        {
            try
            {
                using (Graphics g = Graphics.FromHdc(hDC))
                {
                    g.FillRectangle(Brushes.Black, Rectangle.FromLTRB(rect.left, rect.top, rect.right, rect.bottom));
                }

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>No GDI font tables here, and the font selected into the DC can't be read back from its handle:
        /// each character's glyph index is its own UTF-16 code, one index per character, as a font that holds every
        /// character would give; 0xFFFF (GDI's missing-glyph mark) stays missing.</summary>
        public static int GetGlyphIndices(IntPtr hdc, string text, int count, short[] glyphIndices, int flags)
        {
            for (int i = 0; i < count && i < glyphIndices.Length; i++)
            {
                glyphIndices[i] = unchecked((short)text[i]);
            }

            return count;
        }
    }
}
