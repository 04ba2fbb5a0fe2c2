/*
 * Holds a scale center and separate horizontal and vertical factors, raising PropertyChanged with
 * the property name when any of them actually changes. Transform applies the two factors to a
 * point.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public class ScaleTransform : RenderTransform
    {
        private double centerX;
        private double centerY;
        private double scaleX;
        private double scaleY;

        public double CenterX
        {
            get
            {
                return this.centerX;
            }
            set
            {
                if (this.centerX != value)
                {
                    this.centerX = value;
                    this.OnPropertyChanged("CenterX");
                }
            }
        }

        public double CenterY
        {
            get
            {
                return this.centerY;
            }
            set
            {
                if (this.centerY != value)
                {
                    this.centerY = value;
                    this.OnPropertyChanged("CenterY");
                }
            }
        }

        public double ScaleX
        {
            get
            {
                return this.scaleX;
            }
            set
            {
                if (this.scaleX != value)
                {
                    this.scaleX = value;
                    this.OnPropertyChanged("ScaleX");
                }
            }
        }

        public double ScaleY
        {
            get
            {
                return this.scaleY;
            }
            set
            {
                if (this.scaleY != value)
                {
                    this.scaleY = value;
                    this.OnPropertyChanged("ScaleY");
                }
            }
        }

        public Point Transform(Point point)
        {
            // Only the factors are used and the center is ignored, so ScaleX 2 and ScaleY 0.5 map
            // (10, 8) to (20, 4). Both factors start at zero, so until they are set every point
            // maps to (0, 0).
            return new Point(point.X * this.ScaleX, point.Y * this.ScaleY);
        }
    }
}
