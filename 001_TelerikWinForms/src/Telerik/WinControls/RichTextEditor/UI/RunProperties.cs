/*
 * Pairs a text run's formatting values with a Run object it creates and owns, mirroring each value
 * into that Run whenever it changes. The constructor attaches itself to the Run through the
 * attached property on RadTextBlock. That link lets the text block find it again and return it to
 * a pool when the inlines are cleared. Comparisons use object.Equals on boxed values, so a setter
 * that receives the current value touches neither the field nor the Run.
 */
using System;
using Telerik.WinForms.Documents.UI.TextBlocks;

namespace Telerik.WinControls.RichTextEditor.UI
{
    internal class RunProperties : IRadRun
    {
        /// <summary>
        /// Created once in the constructor and never replaced; GetRun hands out this same instance.
        /// </summary>
        private readonly Run run;
        private string text;
        private double fontSize;
        private FontFamily fontFamily;
        private FontWeight fontWeight;
        private FontStyle fontStyle;
        private FlowDirection flowDirection;
        private Color foregroundColor;

        public string Text
        {
            get
            {
                return this.text;
            }
            set
            {
                if (!object.Equals((object)this.text, (object)value))
                {
                    this.text = value;
                    this.run.Text = value;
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
                if (!object.Equals((object)this.FlowDirection, (object)value))
                {
                    this.flowDirection = value;
                    this.run.FlowDirection = value;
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
                if (!object.Equals((object)this.fontSize, (object)value))
                {
                    this.fontSize = value;
                    this.run.FontSize = value;
                }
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
                if (!object.Equals((object)this.fontFamily, (object)value))
                {
                    this.fontFamily = value;
                    this.run.FontFamily = value;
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
                if (!object.Equals((object)this.fontWeight, (object)value))
                {
                    this.fontWeight = value;
                    this.run.FontWeight = value;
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
                if (!object.Equals((object)this.fontStyle, (object)value))
                {
                    this.fontStyle = value;
                    this.run.FontStyle = value;
                }
            }
        }

        public Color ForegroundColor
        {
            get
            {
                return this.foregroundColor;
            }
            set
            {
                // The extra null check covers the Run's unset brush. The constructor caches Black
                // without creating a brush, so a first assignment of Black still builds one even
                // though the color is unchanged.
                if (!object.Equals((object)this.foregroundColor, (object)value) || this.run.Foreground == null)
                {
                    this.foregroundColor = value;
                    this.run.Foreground = new System.Drawing.SolidBrush((System.Drawing.Color)value);
                }
            }
        }

        public RunProperties()
        {
            this.run = new Run();
            // Links the Run back to this object before any value is mirrored.
            RunProperties.SetProperties(this.run, this);
            this.text = string.Empty;
            // Size and family go through the setters so the Run gets them too; the field starts at
            // 0, so 16 counts as a change. Text, weight, style and color are only cached, leaving
            // the Run's own values.
            this.FontSize = 16;
            this.FontFamily = new FontFamily("Verdana");
            this.fontWeight = FontWeights.Normal;
            this.fontStyle = FontStyles.Normal;
            this.foregroundColor = Colors.Black;
        }

        internal Run GetRun()
        {
            return this.run;
        }

        internal static void SetProperties(Run run, RunProperties runProperties)
        {
            // The first RunProperties attached to a Run keeps it; a later call for the same Run
            // changes nothing.
            if (RadTextBlock.GetRunProperties(run) == null)
            {
                RadTextBlock.SetRunProperties(run, runProperties);
            }
        }
    }
}
