/*
 * Holds the text, font, color, size, rotation and opacity of a text watermark, and raises
 * PropertyChanged whenever a setter actually changes a value. The parameterless constructor fills
 * every field from DocumentDefaultSettings and a localized default text. The constructor that
 * takes a string then overwrites that text. CreateDeepCopy builds a new instance through that
 * constructor and the public setters. Event subscription uses a lock-free compare-and-swap update
 * of the handler delegate.
 */
using System.ComponentModel
;
using
 Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.RichTextEditor;
using System;

namespace Telerik
.WinForms.Documents.Model
{
    /// <summary>
    /// Provides text settings used for <see cref="RadDocument.WatermarkInUse">document watermarks</see>.
    /// </summary>
    public class WatermarkTextSettings : INotifyPropertyChanged
    {
        string text;
        FontFamily fontFamily;
        double fontSize;
        /// <summary>
        /// Nullable only in storage. Every constructor gives it a value, so the ForegroundColor
        /// getter's .Value call succeeds on instances built here.
        /// </summary>
        Color? foregroundColor;
        /// <summary>
        /// Backing field for the public RotateAngle property.
        /// </summary>
        double layoutRotation;
        double opacity;
        /// <summary>
        /// Backing delegate for the PropertyChanged event, updated by the accessors below.
        /// </summary>
        PropertyChangedEventHandler propertyChanged;

        /// <summary>
        /// Gets or sets the opacity level of the text watermark.
        /// </summary>
        [XamlSerializable(false)]
        public double Opacity
        {
            get
            {
                return this
.opacity;
            }
            set
            {
                if (this
.opacity != value)
                {
                    this
.opacity = value;
                    this
.OnPropertyChanged("Opacity");
                }
            }
        }

        /// <summary>
        /// Gets or sets the rotation angle of the text watermark.
        /// </summary>
        [XamlSerializable(0d)]
        public double RotateAngle
        {
            get
            {
                return this
.layoutRotation;
            }
            set
            {
                if (this
.layoutRotation != value)
                {
                    this
.layoutRotation = value;
                    this
.OnPropertyChanged("RotateAngle");
                }
            }
        }

        /// <summary>
        /// Gets or sets the foreground color of the text watermark.
        /// </summary>
        [XamlSerializable]
        public Color ForegroundColor
        {
            get
            {
                return this
.foregroundColor.Value;
            }
            set
            {
                // Raises a change when no color was stored yet or the stored color differs.
                // Assigning the same color again raises nothing.
                Color? foregroundColor = this
.foregroundColor;
                Color color = value;
                if (!foregroundColor.HasValue || foregroundColor.GetValueOrDefault() != color)
                {
                    this
.foregroundColor = value;
                    this
.OnPropertyChanged("ForegroundColor");
                }
            }
        }

        /// <summary>
        /// Gets or sets the font size of the text watermark.
        /// </summary>
        [XamlSerializable(84d)]
        public double FontSize
        {
            get
            {
                return this
.fontSize;
            }
            set
            {
                // Compares through the property getter, which returns the same field, so the check
                // behaves like the other setters.
                if (this
.FontSize != value)
                {
                    this
.fontSize = value;
                    this
.OnPropertyChanged("FontSize");
                }
            }
        }


        /// <summary>
        /// Gets or sets the font family of the text watermark.
        /// </summary>
        [XamlSerializable]
        public FontFamily FontFamily
        {
            get
            {
                return this
.fontFamily;
            }
            set
            {
                if (this
.FontFamily != value)
                {
                    this
.fontFamily = value;
                    this
.OnPropertyChanged("FontFamily");
                }
            }
        }

        /// <summary>
        /// Gets or sets the text of the watermark.
        /// </summary>
        [XamlSerializable]
        public string Text
        {
            get
            {
                return this
.text;
            }
            set
            {
                if (this
.text != value)
                {
                    this
.text = value;
                    this
.OnPropertyChanged("Text");
                }
            }
        }

        /// <summary>
        /// Initializes a new instance of the WatermarkTextSettings class.
        /// </summary>
        public WatermarkTextSettings()
        {
            // Fields are set directly, so construction raises no events. RotateAngle goes through
            // its setter, but no handler can be attached yet.
            this
.fontFamily = new FontFamily(DocumentDefaultSettings.WATERMARK_DEFAULT_FONT_FAMILY);
            // Matches the 84 given as the XamlSerializable default on FontSize.
            this
.fontSize = 84d;
            this
.foregroundColor = new Color?(DocumentDefaultSettings.WATERMARK_DEFAULT_COLOR);
            this
.opacity = DocumentDefaultSettings.WATERMARK_OPACITY;
            this
.RotateAngle = DocumentDefaultSettings.WATERMARK_NO_ROTATION_ANGLE;
            // The text field is still null at this point in a new instance, so the localized
            // default text is always assigned here.
            if (string.IsNullOrEmpty(this
.text))
            {
                this
.text = LocalizationManager.GetString("Documents_WatermarkSettingsDialog_Text");
            }
        }

        /// <summary>
        /// Initializes a new instance of the WatermarkTextSettings class with the specified text.
        /// </summary>
        public WatermarkTextSettings(string textToShow) : this()
        {
            // Replaces the localized default, even when textToShow is null or empty.
            this
.text = textToShow;
        }

        /// <summary>
        /// Creates a deep copy of this WatermarkTextSettings instance.
        /// </summary>
        public WatermarkTextSettings CreateDeepCopy()
        {
            // The copy starts with this text, and the setters then copy the remaining values.
            // FontFamily is assigned the same instance rather than a new family.
            return new WatermarkTextSettings(this
.Text)
            {
                FontFamily = this
.FontFamily,
                FontSize = this
.FontSize,
                ForegroundColor = this
.ForegroundColor,
                Opacity = this
.Opacity,
                RotateAngle = this
.RotateAngle
            };
        }

        public event PropertyChangedEventHandler PropertyChanged
        {
            // Rebuilds the handler list from a snapshot and retries until it is stored over an
            // unchanged field, so concurrent subscriptions are not lost.
            add
            {
                PropertyChangedEventHandler handler2;
                PropertyChangedEventHandler propertyChanged = this
.propertyChanged;
                do
                {
                    handler2 = propertyChanged;
                    PropertyChangedEventHandler handler3 = (PropertyChangedEventHandler)Delegate.Combine(handler2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref this
.propertyChanged, handler3, handler2);
                }
                while (propertyChanged != handler2);
            }
            // Uses the same retry loop with Delegate.Remove. Removing a handler that was never
            // added leaves the list unchanged.
            remove
            {
                PropertyChangedEventHandler handler2;
                PropertyChangedEventHandler propertyChanged = this
.propertyChanged;
                do
                {
                    handler2 = propertyChanged;
                    PropertyChangedEventHandler handler3 = (PropertyChangedEventHandler)Delegate.Remove(handler2, value);
                    propertyChanged = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref this
.propertyChanged, handler3, handler2);
                }
                while (propertyChanged != handler2);
            }
        }

        /// <summary>
        /// Does nothing when there are no subscribers. When there are, it raises the event with
        /// this instance as the sender.
        /// </summary>
        void OnPropertyChanged(string propertyName)
        {
            if (this
.propertyChanged != null)
            {
                this
.propertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
