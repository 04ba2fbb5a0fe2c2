using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The watermark of a header: none, a text or an image.
    /// </summary>
    public class DocumentWatermarkSettings : INotifyPropertyChanged
    {
        private WatermarkType type = WatermarkType.NoWatermark;
        private WatermarkTextSettings textSettings;
        private WatermarkImageSettings imageSettings;

        public event PropertyChangedEventHandler PropertyChanged;

        [XamlSerializable]
        public WatermarkType Type
        {
            get { return this.type; }
            set { this.type = value; this.OnPropertyChanged("Type"); }
        }

        [XamlCompositePropertySerializable]
        public WatermarkTextSettings TextSettings
        {
            get { return this.textSettings; }
            set { this.textSettings = value; this.OnPropertyChanged("TextSettings"); }
        }

        [XamlCompositePropertySerializable]
        public WatermarkImageSettings ImageSettings
        {
            get { return this.imageSettings; }
            set { this.imageSettings = value; this.OnPropertyChanged("ImageSettings"); }
        }

        /// <summary>
        /// Makes this one of the built-in text watermarks (e.g. "CONFIDENTIAL", drawn diagonally for the Rotated kinds).
        /// </summary>
        public void SetPredefinedWatermark(PredefinedWatermarkType predefinedType)
        {
            string name = predefinedType.ToString();
            bool rotated = name.EndsWith("Rotated");
            string text = rotated ? name.Substring(0, name.Length - "Rotated".Length) : name;
            if (text == "DoNotCopy")
            {
                text = "Do not copy";
            }

            this.TextSettings = new WatermarkTextSettings
            {
                Text = text.ToUpperInvariant(),
                RotateAngle = rotated ? DocumentDefaultSettings.WATERMARK_ROTATION_ANGLE : DocumentDefaultSettings.WATERMARK_NO_ROTATION_ANGLE
            };
            this.Type = WatermarkType.TextWatermark;
        }

        public DocumentWatermarkSettings CreateDeepCopy()
        {
            return new DocumentWatermarkSettings
            {
                type = this.type,
                textSettings = this.textSettings != null ? this.textSettings.CreateDeepCopy() : null,
                imageSettings = this.imageSettings
            };
        }

        protected virtual void OnPropertyChanged(string name)
        {
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
