/*
 * Holds a numeric range with its default and step values, plus a color, all set by the constructor
 * and settable afterwards; nothing here checks that Minimum ≤ Default ≤ Maximum or that Step is
 * positive.
 */
using System.Windows.Forms;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Extensibility;
using System.Drawing;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders
{
    internal class StylePredefinedSettings
    {
        public double Minimum { get; set; }
        public double Maximum { get; set; }
        public double Default { get; set; }
        public double Step { get; set; }
        public Color Color { get; set; }

        public StylePredefinedSettings(double min, double max, double def, double step, Color color)
        {
            this.Minimum = min;
            this.Maximum = max;
            this.Default = def;
            this.Step = step;
            this.Color = color;
        }
    }
}
