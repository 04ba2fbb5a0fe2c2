// Stands in for the Telerik WinForms forms and dialogs (Telerik.WinControls.UI / Telerik.WinControls): RadForm,
// ShapedForm, RadMessageBox, RadColorDialog, RadPrintDocument, RadPrintPreviewDialog and IPrintable. The forms are
// WinForms Forms; the message box and dialogs hand on to the WinForms ones; printing asks the IPrintable for pages.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Telerik.WinControls
{
    public enum RadMessageIcon
    {
        None,
        Info,
        Question,
        Exclamation,
        Error
    }

    /// <summary>Message boxes through the WinForms MessageBox; ThemeName is kept for callers and applies nothing.</summary>
    public static class RadMessageBox
    {
        /// <summary>
        /// ThemeName is only stored here, and SetThemeName only sets it. Telerik's RadMessageBox
        /// shows its own themed form and styles it with this theme, while every Show overload in
        /// this stub opens the plain WinForms MessageBox.
        /// </summary>
        public static string ThemeName { get; set; }

        public static void SetThemeName(string themeName) { ThemeName = themeName; }

        public static DialogResult Show(string text) { return MessageBox.Show(text); }

        public static DialogResult Show(string text, string caption) { return MessageBox.Show(text, caption); }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(text, caption, buttons); }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, RadMessageIcon icon)
        {
            return MessageBox.Show(text, caption, buttons, ToIcon(icon));
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, RadMessageIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return MessageBox.Show(text, caption, buttons, ToIcon(icon), defaultButton);
        }

        public static DialogResult Show(IWin32Window parent, string text) { return MessageBox.Show(parent, text); }

        public static DialogResult Show(IWin32Window parent, string text, string caption) { return MessageBox.Show(parent, text, caption); }

        public static DialogResult Show(IWin32Window parent, string text, string caption, MessageBoxButtons buttons) { return MessageBox.Show(parent, text, caption, buttons); }

        public static DialogResult Show(IWin32Window parent, string text, string caption, MessageBoxButtons buttons, RadMessageIcon icon)
        {
            return MessageBox.Show(parent, text, caption, buttons, ToIcon(icon));
        }

        public static DialogResult Show(IWin32Window parent, string text, string caption, MessageBoxButtons buttons, RadMessageIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return MessageBox.Show(parent, text, caption, buttons, ToIcon(icon), defaultButton);
        }

        private static MessageBoxIcon ToIcon(RadMessageIcon icon)
        {
            switch (icon)
            {
                case RadMessageIcon.Info: return MessageBoxIcon.Information;
                case RadMessageIcon.Question: return MessageBoxIcon.Question;
                case RadMessageIcon.Exclamation: return MessageBoxIcon.Exclamation;
                case RadMessageIcon.Error: return MessageBoxIcon.Error;
                default: return MessageBoxIcon.None;
            }
        }
    }
}

namespace Telerik.WinControls.UI
{
    /// <summary>A themed form: a WinForms Form with a root element and a theme name.</summary>
    public class RadForm : Form, IComponentTreeHandler, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private readonly ComponentThemableElementTree tree;
        private ComponentInputBehavior behavior;

        public RadForm()
        {
            this.tree = HostedElementTree.Create(this);
        }

        /// <summary>
        /// ThemeName and AllowTheming are only stored in this stub, so no theme is looked up or
        /// applied to the form. Telerik's RadForm restyles itself when ThemeName changes.
        /// </summary>
        public string ThemeName { get; set; }

        public bool AllowTheming { get; set; } = true;

        public RootRadElement RootElement { get { return this.tree.RootElement; } }
        public ComponentThemableElementTree ElementTree { get { return this.tree; } }
        public ComponentInputBehavior Behavior { get { return this.behavior ?? (this.behavior = new ComponentInputBehavior(this)); } }
    }

    /// <summary>A borderless form cut to its Shape.</summary>
    public class ShapedForm : Form, ISupportInitialize
    {
        public virtual void BeginInit() { }

        public virtual void EndInit() { }

        private ElementShape shape;

        public ShapedForm()
        {
            this.FormBorderStyle = FormBorderStyle.None;
        }

        public ElementShape Shape
        {
            get { return this.shape; }
            set
            {
                this.shape = value;
                this.ApplyShape();
            }
        }

        public Color BorderColor { get; set; } = SystemColors.ControlDark;

        public string ThemeName { get; set; }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            this.ApplyShape();
        }

        private void ApplyShape()
        {
            if (this.shape != null && this.Width > 0 && this.Height > 0)
            {
                this.Region = this.shape.CreateRegion(new Rectangle(Point.Empty, this.Size));
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Pen p = new Pen(this.BorderColor))
            {
                if (this.shape != null)
                {
                    using (System.Drawing.Drawing2D.GraphicsPath path = this.shape.CreatePath(new Rectangle(0, 0, this.Width - 1, this.Height - 1)))
                    {
                        e.Graphics.DrawPath(p, path);
                    }
                }
                else
                {
                    e.Graphics.DrawRectangle(p, 0, 0, this.Width - 1, this.Height - 1);
                }
            }
        }
    }

    /// <summary>The WinForms colour dialog under the Rad name.</summary>
    public class RadColorDialog : Component
    {
        /// <summary>
        /// Telerik's RadColorDialog shows its own colour selector form. This stub wraps the
        /// WinForms ColorDialog, opened with the custom-colour panel expanded, so only what that
        /// dialog offers is available.
        /// </summary>
        private readonly ColorDialog dialog = new ColorDialog { FullOpen = true };

        public Color SelectedColor
        {
            get { return this.dialog.Color; }
            set { this.dialog.Color = value; }
        }

        /// <summary>
        /// Stored only; no theme reaches the WinForms colour dialog.
        /// </summary>
        public string ThemeName { get; set; }

        public DialogResult ShowDialog() { return this.dialog.ShowDialog(); }

        public DialogResult ShowDialog(IWin32Window owner) { return this.dialog.ShowDialog(owner); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.dialog.Dispose();
            }

            base.Dispose(disposing);
        }
    }

    /// <summary>Something that can be printed page by page through a RadPrintDocument.</summary>
    public interface IPrintable
    {
        int BeginPrint(RadPrintDocument sender, PrintEventArgs args);
        bool EndPrint(RadPrintDocument sender, PrintEventArgs args);
        bool PrintPage(int pageNumber, RadPrintDocument sender, PrintPageEventArgs args);
        Form GetSettingsDialog(RadPrintDocument document);
    }

    /// <summary>A PrintDocument that prints the pages of its AssociatedObject.</summary>
    public class RadPrintDocument : PrintDocument
    {
        public IPrintable AssociatedObject { get; set; }

        public int PageCount { get; private set; }

        public int PrintedPage { get; private set; }

        public bool Landscape
        {
            get { return this.DefaultPageSettings.Landscape; }
            set { this.DefaultPageSettings.Landscape = value; }
        }

        protected override void OnBeginPrint(PrintEventArgs e)
        {
            base.OnBeginPrint(e);
            this.PrintedPage = 0;
            this.PageCount = this.AssociatedObject == null ? 0 : this.AssociatedObject.BeginPrint(this, e);
        }

        protected override void OnPrintPage(PrintPageEventArgs e)
        {
            base.OnPrintPage(e);
            this.PrintedPage++;
            bool more = this.AssociatedObject != null && this.AssociatedObject.PrintPage(this.PrintedPage, this, e);
            e.HasMorePages = more && this.PrintedPage < this.PageCount;
        }

        protected override void OnEndPrint(PrintEventArgs e)
        {
            if (this.AssociatedObject != null)
            {
                this.AssociatedObject.EndPrint(this, e);
            }

            base.OnEndPrint(e);
        }

        public void Print(bool showPrinterSettings, IPrintable printable)
        {
            this.AssociatedObject = printable;
            if (showPrinterSettings)
            {
                using (PrintDialog dialog = new PrintDialog { Document = this })
                {
                    if (dialog.ShowDialog() != DialogResult.OK)
                    {
                        return;
                    }
                }
            }

            this.Print();
        }
    }

    public class RadPrintPreviewDialog : PrintPreviewDialog
    {
        public RadPrintPreviewDialog() { }

        public RadPrintPreviewDialog(RadPrintDocument document)
        {
            this.Document = document;
        }

        /// <summary>
        /// ThemeName is stored only: the preview window is the WinForms PrintPreviewDialog, not
        /// Telerik's themed preview form.
        /// </summary>
        public string ThemeName { get; set; }
    }
}
