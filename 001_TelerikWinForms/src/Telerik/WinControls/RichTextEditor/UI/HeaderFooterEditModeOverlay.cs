/*
 * Draws the header/footer edit-mode frame: a semi-transparent white fill with a dashed line along
 * its top and bottom edges. Both lines are stretched to the element's width whenever its bounds
 * change. The text and linked-to-previous properties only store values.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    internal class HeaderFooterEditModeOverlay : FrameworkElement
    {
        Line topLine;
        Line bottomLine;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();

            this.Background = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(128, 255, 255, 255));

            this.topLine = new Line();
            this.topLine.StrokeDashArray = new DoubleCollection() { 3, 2 };
            this.topLine.Stroke = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 155, 187, 227));
            this.topLine.StrokeThickness = 2;
            this.Children.Add(this.topLine);

            this.bottomLine = new Line();
            this.bottomLine.StrokeDashArray = new DoubleCollection() { 3, 2 };
            this.bottomLine.Stroke = new System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(255, 155, 187, 227));
            this.bottomLine.StrokeThickness = 2;
            this.Children.Add(this.bottomLine);
        }

        protected override void OnBoundsChanged(RadPropertyChangedEventArgs e)
        {
            // The top line keeps its default Y, so it stays on the top edge. The bottom line is
            // raised by its stroke thickness, so its 2-unit stroke stays inside the bounds.
            this.topLine.X2 = this.bottomLine.X2 = this.Size.Width;
            this.bottomLine.Y1 = this.bottomLine.Y2 = this.Size.Height - bottomLine.StrokeThickness;

            base.OnBoundsChanged(e);
        }

        public string HeaderText
        {
            get;
            set;
        }

        public string FooterText
        {
            get;
            set;
        }

        public bool IsHeaderLinkedToPrevious
        {
            get;
            set;
        }

        public bool IsFooterLinkedToPrevious
        {
            get;
            set;
        }
    }
}
