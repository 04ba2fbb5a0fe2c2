/*
 * Holds a horizontal and a vertical offset, raising PropertyChanged with the name of whichever
 * value actually changes. Both start at zero, and the class applies no movement itself.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public class TranslateTransform : RenderTransform
    {
        private double x;
        private double y;

        public double X
        {
            get
            {
                return this.x;
            }
            set
            {
                if (this.x != value)
                {
                    this.x = value;
                    this.OnPropertyChanged("X");
                }
            }
        }

        public double Y
        {
            get
            {
                return this.y;
            }
            set
            {
                if (this.y != value)
                {
                    this.y = value;
                    this.OnPropertyChanged("Y");
                }
            }
        }
    }
}
