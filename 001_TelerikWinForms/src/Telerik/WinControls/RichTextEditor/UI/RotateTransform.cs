/*
 * Holds a rotation angle and its center point, raising PropertyChanged with the property name
 * whenever one of the three values actually changes. All three start at zero, and the class only
 * stores them; it applies no rotation itself.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public class RotateTransform : RenderTransform
    {
        private double angle;
        private double centerX;
        private double centerY;

        public double Angle
        {
            get
            {
                return this.angle;
            }
            set
            {
                // Assigning the current value raises nothing. A NaN always counts as a change,
                // because NaN != NaN.
                if (this.angle != value)
                {
                    this.angle = value;
                    this.OnPropertyChanged("Angle");
                }
            }
        }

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
    }
}
