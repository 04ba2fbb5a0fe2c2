/*
 * Adds watermark settings to a header part and keeps them wired, so any change to the settings, or
 * their replacement, raises WatermarkSettingsChanged and then the general Changed notification.
 * Giving a linked header a real watermark unlinks it from the previous one. A header counts as
 * empty only while the base content is empty and no watermark is set. Copies deep-copy the
 * settings, except that copying a linked header starts from fresh default settings.
 */
using System;
using System.ComponentModel;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    public class Header : HeaderFooterBase
    {
        DocumentWatermarkSettings watermarkSettings;

        [XamlCompositePropertySerializable]
        public DocumentWatermarkSettings WatermarkSettings
        {
            get
            {
                return this.watermarkSettings;
            }
            set
            {
                Guard.ThrowExceptionIfNull(value, "value");

                // Reassigning the same instance returns early, so the handler is not subscribed
                // twice and no change event fires.
                if (this.watermarkSettings == value)
                {
                    return;
                }

                if (this.watermarkSettings != null)
                {
                    this.watermarkSettings.PropertyChanged -= this.WatermarkSettingsPropertyChanged;
                }

                this.watermarkSettings = value;
                // Any watermark type other than NoWatermark clears IsLinkedToPrevious; setting
                // NoWatermark leaves the link as it is.
                if (this.IsLinkedToPrevious && this.watermarkSettings.Type != WatermarkType.NoWatermark)
                {
                    this.IsLinkedToPrevious = false;
                }
                this.watermarkSettings.PropertyChanged += this.WatermarkSettingsPropertyChanged;

                this.OnWatermarkSettingsChanged();
            }
        }

        public override bool IsEmpty
        {
            get
            {
                return base.IsEmpty && this.WatermarkSettings.Type == WatermarkType.NoWatermark;
            }
        }

        public Header()
        {
            this.WatermarkSettings = new DocumentWatermarkSettings();
        }

        public Header(Header header) : base(header)
        {
            // A linked header's own settings are not copied; the copy gets new default settings
            // instead.
            if (header.IsLinkedToPrevious)
            {
                this.WatermarkSettings = new DocumentWatermarkSettings();
                return;
            }

            this.WatermarkSettings = header.WatermarkSettings.CreateDeepCopy();
        }

        protected override void CopyPropertiesFromOverride(HeaderFooterBase fromHeaderFooter)
        {
            Header fromHeader = (Header)fromHeaderFooter;
            this.WatermarkSettings = fromHeader.watermarkSettings.CreateDeepCopy();
        }

        public override HeaderFooterBase CreateInstance()
        {
            return new Header();
        }

        void WatermarkSettingsPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.OnWatermarkSettingsChanged();
        }

        public event EventHandler WatermarkSettingsChanged;

        protected virtual void OnWatermarkSettingsChanged()
        {
            if (this.WatermarkSettingsChanged != null)
            {
                this.WatermarkSettingsChanged(this, EventArgs.Empty);
            }
            this.OnChanged(EventArgs.Empty);
        }
    }
}
