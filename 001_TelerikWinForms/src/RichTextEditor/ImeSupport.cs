/*
 * Connects the rich text editor to the Windows input method editor (IME), so composed text such as
 * East Asian input is inserted into the document. Keyboard focus drives the lifetime: gaining
 * focus builds an IME context, links it to the editor window and hooks that window's messages, and
 * losing focus cancels any composition and undoes that setup. Inside the hook, message 269 starts
 * a composition, 271 inserts the in-progress string and moves the IME composition window under the
 * caret line, and 270 inserts the finished string. The field previousCompString tells the input
 * handler whether this composition has already put text into the document.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.RichTextEditor
{
    internal class ImeSupport
    {
        private readonly RadRichTextBox textBoxControl;

        /// <summary>
        /// Adapter over the editor control's window handle; it is set only between CreateContext
        /// and ClearContext, and ClearContext skips all teardown while it is null.
        /// </summary>
        private NativeWindowAdapter immSource;

        private IntPtr imeContext;

        /// <summary>
        /// Context that the window had before CreateContext replaced it; ClearContext restores it
        /// and then zeroes this field.
        /// </summary>
        private IntPtr imeOldContext;

        private IntPtr imeDefaultWnd = IntPtr.Zero;

        /// <summary>
        /// True between a start-composition and an end-composition message; update messages outside
        /// that span are ignored, and a repeated start message does not reset the state.
        /// </summary>
        private bool imeActive;

        /// <summary>
        /// Last in-progress string sent to the input handler, or empty when nothing has been
        /// inserted yet; every insertion passes "is this empty" as the third argument, and final
        /// insertions reset it to empty.
        /// </summary>
        private string previousCompString = string.Empty;

        /// <summary>
        /// Caret position in view coordinates; StartComposition records it, and each update
        /// overwrites it and moves it down one line height before placing the composition window.
        /// </summary>
        private Point startCaretLocation;

        public ImeSupport(RadRichTextBox textBox)
        {
            this.textBoxControl = textBox;
            this.imeDefaultWnd = IntPtr.Zero;

            // The context and message hook are rebuilt on every focus gain and removed on every
            // focus loss, so composition messages are handled only while the editor has focus.
            this.textBoxControl.ElementTree.Control.GotFocus += this.OnGotKeyboardFocus;
            this.textBoxControl.ElementTree.Control.LostFocus += this.OnLostKeyboardFocus;
        }

        private void OnGotKeyboardFocus(object sender, EventArgs e)
        {
            this.CreateContext();
        }

        private void OnLostKeyboardFocus(object sender, EventArgs e)
        {
            // The cancel runs before ClearContext because it needs imeContext, which ClearContext
            // sets to IntPtr.Zero.
            this.CloseIme();
            this.ClearContext();
        }

        private void CloseIme()
        {
            if (this.imeContext != IntPtr.Zero)
            {
                ImeHelper.NotifyCompositionStringCancel(this.imeContext);
            }
        }

        private void CreateContext()
        {
            this.immSource = new NativeWindowAdapter(this.textBoxControl.ElementTree.Control.Handle);
            if (this.immSource != null)
            {
                this.imeDefaultWnd = ImeHelper.GetDefaultIMEWnd();
                this.imeContext = ImeHelper.GetContext(this.imeDefaultWnd);
                this.imeOldContext = ImeHelper.AssociateContext(this.immSource, this.imeContext);
                // The hook is added after the context is associated, so composition messages reach
                // WndProc only once the new context is in place.
                this.immSource.AddHook(this.WndProc);
                ImeHelper.EnableImmComposition();
            }
        }

        /// <summary>
        /// Returns IntPtr.Zero for every message and never changes handled or defWndProc.
        /// </summary>
        private IntPtr WndProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled, ref bool defWndProc)
        {
            switch (msg)
            {
                case 269:
                    this.StartComposition();
                    break;
                case 270:
                    this.EndComposition();
                    break;
                case 271: // Update composition
                    if (this.imeActive == true)
                    {
                        if (this.IsKorean() == true)
                        {
                            // The 0x0800 bit is tested, so it matches even when combined with other
                            // bits. Korean text is then inserted as soon as it is reported,
                            // not only at the end.
                            int flag = (int)lParam;
                            // Example: an lParam of 0x0808 has the 0x0800 bit set, so this branch
                            // runs; 0x0008 alone does not.
                            if ((flag & 0x0800) != 0)
                            {
                                var comp = ImeHelper.GetImmCompositionString(this.imeContext, 0x0800);
                                textBoxControl.InputHandler.InsertIMEText(comp, true, this.previousCompString == string.Empty);
                                this.previousCompString = string.Empty;
                            }
                        }

                        this.UpdateCompositionWindow();
                    }
                    break;
                default:
                    break;
            }

            return IntPtr.Zero;
        }

        private bool IsKorean()
        {
            // Returns true only when the LCID of the current input language's culture equals 1042.
            return InputLanguage.CurrentInputLanguage.Culture.LCID == 1042;
        }

        private void StartComposition()
        {
            if (!this.imeActive)
            {
                this.imeActive = true;
                this.previousCompString = string.Empty;

                // The caret is converted from a document position to a point in the active
                // presenter's view.
                startCaretLocation = (Point)textBoxControl.ActiveEditorPresenter.GetViewPointFromDocumentPosition(textBoxControl.Document.CaretPosition);
            }
        }

        private void EndComposition()
        {
            if (this.imeActive)
            {
                this.imeActive = false;
                // The finished string is read with the 0x0800 flag and inserted with true as the
                // second argument, whereas in-progress text from UpdateCompositionWindow is
                // inserted with false.
                var compString = ImeHelper.GetImmCompositionString(this.imeContext, 0x0800);
                this.textBoxControl.InputHandler.InsertIMEText(compString, true, this.previousCompString == string.Empty);
                this.previousCompString = string.Empty;
            }
        }

        private void ClearContext()
        {
            if (this.immSource != null)
            {
                // Removing the hook first means no message reaches WndProc while the old context
                // is restored and the current one released.
                this.immSource.RemoveHook(this.WndProc);
                ImeHelper.AssociateContext(this.immSource, this.imeOldContext);
                this.imeOldContext = IntPtr.Zero;
                ImeHelper.ReleaseContext(this.imeDefaultWnd, this.imeContext);
                this.immSource = null;
                this.imeContext = IntPtr.Zero;
                this.imeDefaultWnd = IntPtr.Zero;
            }
        }

        private void UpdateCompositionWindow()
        {
            var immCompositionString = ImeHelper.GetImmCompositionString(this.imeContext, 8); // GCS_COMPSTR
            // An empty composition string leaves the document, previousCompString and the window
            // position as they are.
            if (immCompositionString == string.Empty)
            {
                return;
            }

            textBoxControl.InputHandler.InsertIMEText(immCompositionString, false, this.previousCompString == string.Empty);

            this.previousCompString = immCompositionString;

            InlineLayoutBox currentInlineBox = textBoxControl.Document.CaretPosition.GetCurrentInlineBox();
            // When the caret has no inline box, a height of 20 is used. Example: caret at (120,
            // 48) with an 18-high box gives a composition window at (120, 66).
            int lineHeight = currentInlineBox == null ? 20 : (int)currentInlineBox.ControlBoundingRectangle.Height;

            startCaretLocation = (Point)textBoxControl.ActiveEditorPresenter.GetViewPointFromDocumentPosition(textBoxControl.Document.CaretPosition);
            startCaretLocation.Y += lineHeight;

            this.UpdateCompositionWindowLocation(startCaretLocation);
        }

        private void UpdateCompositionWindowLocation(Point point)
        {
            // This is skipped when no context exists, for example after ClearContext has zeroed
            // it.
            if (imeContext != IntPtr.Zero)
            {
                ImeHelper.SetCompositionWindow(this.imeContext, this.textBoxControl, point);
            }
        }
    }
}
