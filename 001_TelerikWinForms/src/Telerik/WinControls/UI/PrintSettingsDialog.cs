using System;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    /// <summary>
    /// A text box hosted inside a Telerik text element (stand-in for the core type; the editor
    /// only names it to keep such boxes out of right-to-left mirroring).
    /// </summary>
    public class HostedTextBoxBase : TextBox
    {
    }

    /// <summary>
    /// Print settings of a print document (stand-in for the core dialog): a "Format" page and a
    /// "Page Setup" page with the margins (in hundredths of an inch) and the orientation. OK
    /// writes them to the document's default page settings.
    /// </summary>
    public class PrintSettingsDialog : RadForm
    {
        private readonly RadPrintDocument document;
        private readonly NumericUpDown left = Margin();
        private readonly NumericUpDown top = Margin();
        private readonly NumericUpDown right = Margin();
        private readonly NumericUpDown bottom = Margin();
        private readonly CheckBox landscape = new CheckBox { Text = "Landscape", AutoSize = true };

        public PrintSettingsDialog(RadPrintDocument document)
        {
            this.document = document;
            this.Text = "Print Settings";
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.StartPosition = FormStartPosition.CenterParent;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Width = 360;
            this.Height = 300;

            this.PageView = new RadPageView { Dock = DockStyle.Fill };
            RadPageViewPage format = new RadPageViewPage { Text = "Format" };
            RadPageViewPage pageSetup = new RadPageViewPage { Text = "Page Setup" };
            TableLayoutPanel table = new TableLayoutPanel { ColumnCount = 2, Dock = DockStyle.Fill };
            AddRow(table, "Left", this.left);
            AddRow(table, "Top", this.top);
            AddRow(table, "Right", this.right);
            AddRow(table, "Bottom", this.bottom);
            table.Controls.Add(this.landscape, 1, 4);
            pageSetup.Controls.Add(table);
            this.PageView.Pages.Add(format);
            this.PageView.Pages.Add(pageSetup);

            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            Button ok = new Button { Text = "OK" };
            ok.Click += (s, e) =>
            {
                this.SaveSettings();
                this.DialogResult = DialogResult.OK;
                this.Close();
            };
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            this.Controls.Add(this.PageView);
            this.Controls.Add(buttons);
            this.AcceptButton = ok;
            this.CancelButton = cancel;
            this.LoadSettings();
        }

        public RadPageView PageView { get; private set; }

        public RadPrintDocument PrintDocument
        {
            get { return this.document; }
        }

        private static NumericUpDown Margin()
        {
            return new NumericUpDown { Minimum = 0, Maximum = 1000 };
        }

        private static void AddRow(TableLayoutPanel table, string label, Control control)
        {
            int row = table.RowCount++;
            table.Controls.Add(new Label { Text = label, AutoSize = true }, 0, row);
            table.Controls.Add(control, 1, row);
        }

        private void LoadSettings()
        {
            PageSettings settings = this.document != null ? this.document.DefaultPageSettings : null;
            if (settings == null)
            {
                return;
            }

            this.left.Value = Math.Min(1000, settings.Margins.Left);
            this.top.Value = Math.Min(1000, settings.Margins.Top);
            this.right.Value = Math.Min(1000, settings.Margins.Right);
            this.bottom.Value = Math.Min(1000, settings.Margins.Bottom);
            this.landscape.Checked = settings.Landscape;
        }

        private void SaveSettings()
        {
            PageSettings settings = this.document != null ? this.document.DefaultPageSettings : null;
            if (settings == null)
            {
                return;
            }

            settings.Margins = new Margins((int)this.left.Value, (int)this.right.Value, (int)this.top.Value, (int)this.bottom.Value);
            settings.Landscape = this.landscape.Checked;
        }
    }
}
