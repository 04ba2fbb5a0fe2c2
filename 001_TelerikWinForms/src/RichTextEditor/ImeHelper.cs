using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>A hook on the messages of a window: returns the result; handled stops further processing.</summary>
    internal delegate IntPtr NativeWindowHook(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled, ref bool defWndProc);

    /// <summary>
    /// Listens to the messages of an existing window (the editor's host control) and passes them
    /// to the hooks added, in order, before the window's own procedure.
    /// </summary>
    internal class NativeWindowAdapter : NativeWindow
    {
        private readonly List<NativeWindowHook> hooks = new List<NativeWindowHook>();

        public NativeWindowAdapter(IntPtr handle)
        {
            this.AssignHandle(handle);
        }

        public void AddHook(NativeWindowHook hook)
        {
            this.hooks.Add(hook);
        }

        public void RemoveHook(NativeWindowHook hook)
        {
            this.hooks.Remove(hook);
            if (this.hooks.Count == 0 && this.Handle != IntPtr.Zero)
            {
                this.ReleaseHandle();
            }
        }

        protected override void WndProc(ref Message m)
        {
            bool handled = false;
            bool defWndProc = false;
            foreach (NativeWindowHook hook in this.hooks.ToArray())
            {
                IntPtr result = hook(m.HWnd, m.Msg, m.WParam, m.LParam, ref handled, ref defWndProc);
                if (handled)
                {
                    m.Result = result;
                    if (!defWndProc)
                    {
                        return;
                    }

                    break;
                }
            }

            base.WndProc(ref m);
        }
    }

    /// <summary>The input method (IMM32) calls the editor's IME support makes.</summary>
    internal static class ImeHelper
    {
        private const int NI_COMPOSITIONSTR = 0x0015;
        private const int CPS_CANCEL = 0x0004;
        private const int CFS_POINT = 0x0002;

        [StructLayout(LayoutKind.Sequential)]
        private struct POINT
        {
            public int X;
            public int Y;
        }

        [StructLayout(LayoutKind.Sequential)]
        private struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }

        [StructLayout(LayoutKind.Sequential)]
        private struct COMPOSITIONFORM
        {
            public int dwStyle;
            public POINT ptCurrentPos;
            public RECT rcArea;
        }

        [DllImport("imm32.dll")]
        private static extern IntPtr ImmGetDefaultIMEWnd(IntPtr hWnd);

        [DllImport("imm32.dll")]
        private static extern IntPtr ImmGetContext(IntPtr hWnd);

        [DllImport("imm32.dll")]
        private static extern bool ImmReleaseContext(IntPtr hWnd, IntPtr hIMC);

        [DllImport("imm32.dll")]
        private static extern IntPtr ImmAssociateContext(IntPtr hWnd, IntPtr hIMC);

        [DllImport("imm32.dll")]
        private static extern bool ImmNotifyIME(IntPtr hIMC, int dwAction, int dwIndex, int dwValue);

        [DllImport("imm32.dll", CharSet = CharSet.Unicode)]
        private static extern int ImmGetCompositionStringW(IntPtr hIMC, int dwIndex, byte[] lpBuf, int dwBufLen);

        [DllImport("imm32.dll")]
        private static extern bool ImmSetCompositionWindow(IntPtr hIMC, ref COMPOSITIONFORM lpCompForm);

        [DllImport("user32.dll")]
        private static extern IntPtr GetFocus();

        /// <summary>
        /// IMM32 exists only on Windows; elsewhere (Mono on Linux) there is no input method context and every
        /// call below does nothing.
        /// </summary>
        private static readonly bool IsAvailable = Environment.OSVersion.Platform == PlatformID.Win32NT;

        public static IntPtr GetDefaultIMEWnd()
        {
            if (!IsAvailable)
            {
                return IntPtr.Zero;
            }

            return ImmGetDefaultIMEWnd(GetFocus());
        }

        public static IntPtr GetContext(IntPtr hWnd)
        {
            if (!IsAvailable)
            {
                return IntPtr.Zero;
            }

            return ImmGetContext(hWnd);
        }

        public static void ReleaseContext(IntPtr hWnd, IntPtr hIMC)
        {
            if (!IsAvailable)
            {
                return;
            }

            ImmReleaseContext(hWnd, hIMC);
        }

        /// <summary>Associates the input context with the window; returns the context it had before.</summary>
        public static IntPtr AssociateContext(NativeWindowAdapter window, IntPtr hIMC)
        {
            if (!IsAvailable)
            {
                return IntPtr.Zero;
            }

            return ImmAssociateContext(window.Handle, hIMC);
        }

        /// <summary>
        /// Composition through IMM32 is on for every window that has an input context, which
        /// AssociateContext has just given the editor's window; nothing more is needed here.
        /// </summary>
        public static void EnableImmComposition()
        {
        }

        public static void NotifyCompositionStringCancel(IntPtr hIMC)
        {
            if (!IsAvailable)
            {
                return;
            }

            ImmNotifyIME(hIMC, NI_COMPOSITIONSTR, CPS_CANCEL, 0);
        }

        /// <summary>The composition string of the given kind (GCS_COMPSTR 0x8, GCS_RESULTSTR 0x800).</summary>
        public static string GetImmCompositionString(IntPtr hIMC, int dwIndex)
        {
            if (!IsAvailable)
            {
                return string.Empty;
            }

            int length = ImmGetCompositionStringW(hIMC, dwIndex, null, 0);
            if (length <= 0)
            {
                return string.Empty;
            }

            byte[] buffer = new byte[length];
            ImmGetCompositionStringW(hIMC, dwIndex, buffer, length);
            return System.Text.Encoding.Unicode.GetString(buffer);
        }

        /// <summary>Places the composition window at the point (editor coordinates) of the editor's host control.</summary>
        public static void SetCompositionWindow(IntPtr hIMC, RadRichTextBox editor, System.Drawing.Point point)
        {
            if (!IsAvailable)
            {
                return;
            }

            System.Drawing.Rectangle bounds = editor.ControlBoundingRectangle;
            COMPOSITIONFORM form = new COMPOSITIONFORM();
            form.dwStyle = CFS_POINT;
            form.ptCurrentPos.X = bounds.X + point.X;
            form.ptCurrentPos.Y = bounds.Y + point.Y;
            ImmSetCompositionWindow(hIMC, ref form);
        }
    }
}
