/*
 * Carries the text and character formatting of one run as a RadObject, raising
 * OnNotifyPropertyChanged with the property name whenever a value actually changes. Text starts
 * empty and the other values start at their type defaults. Empty hands out one shared instance
 * created on first use.
 */
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class Run : RadObject
    {
        /// <summary>
        /// Created lazily by Empty and shared by all its callers, so a change made to it is seen by
        /// every one of them.
        /// </summary>
        private static Run emptyRun;
        private FontFamily fontFamily;
        private FlowDirection flowDirection;
        private FontWeight fontWeight;
        private double fontSize;
        private string text = string.Empty;
        private SolidBrush foreground;
        private FontStyle fontStyle;

        public static Run Empty
        {
            get
            {
                if (emptyRun == null)
                {
                    emptyRun = new Run();
                }
                return emptyRun;
            }
        }

        public FontFamily FontFamily
        {
            get
            {
                return this.fontFamily;
            }
            set
            {
                if (this.fontFamily != value)
                {
                    this.fontFamily = value;
                    this.OnNotifyPropertyChanged("FontFamily");
                }
            }
        }

        public FlowDirection FlowDirection
        {
            get
            {
                return this.flowDirection;
            }
            set
            {
                if (this.flowDirection != value)
                {
                    this.flowDirection = value;
                    this.OnNotifyPropertyChanged("FlowDirection");
                }
            }
        }

        public FontWeight FontWeight
        {
            get
            {
                return this.fontWeight;
            }
            set
            {
                if (this.fontWeight != value)
                {
                    this.fontWeight = value;
                    this.OnNotifyPropertyChanged("FontWeight");
                }
            }
        }

        public double FontSize
        {
            get
            {
                return this.fontSize;
            }
            set
            {
                // A NaN size is reported as a change on every assignment, because NaN != NaN.
                if (this.fontSize != value)
                {
                    this.fontSize = value;
                    this.OnNotifyPropertyChanged("FontSize");
                }
            }
        }

        public string Text
        {
            get
            {
                return this.text;
            }
            set
            {
                // String != compares contents, so assigning an equal string raises nothing. Null
                // against empty does count as a change.
                if (this.text != value)
                {
                    this.text = value;
                    this.OnNotifyPropertyChanged("Text");
                }
            }
        }

        public SolidBrush Foreground
        {
            get
            {
                return this.foreground;
            }
            set
            {
                // SolidBrush is compared by reference, so a new brush of the same color still
                // counts as a change and raises the notification.
                if (this.foreground != value)
                {
                    this.foreground = value;
                    this.OnNotifyPropertyChanged("Foreground");
                }
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return this.fontStyle;
            }
            set
            {
                if (this.fontStyle != value)
                {
                    this.fontStyle = value;
                    this.OnNotifyPropertyChanged("FontStyle");
                }
            }
        }
    }
}
