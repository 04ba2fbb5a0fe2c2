/*
 * Binds a rich text box's document to an HTML string through DataProviderBase, using the provider
 * registered for the "html" extension and the Html property. A second path uses the attached
 * Source property: setting it on any RadObject runs OnSourcePropertyChanged, which passes
 * UpdateAttachedDataProvider the factory, getter and setter that keep one DataProviderBase per
 * object in AttachedDataProviderProperty. When a box is bound, its
 * DocumentInheritsDefaultStyleSettings value is copied into the HTML import settings.
 */
using System;
using Telerik.WinControls;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    public class HtmlDataProvider : DataProviderBase
    {
        public static readonly RadProperty HtmlProperty = CreateStringProperty("Html");

        public static readonly RadProperty SourceProperty = RadProperty.RegisterAttached("Source", typeof(string), typeof(HtmlDataProvider), new RadPropertyMetadata(OnSourcePropertyChanged));

        internal static readonly RadProperty AttachedDataProviderProperty = RadProperty.RegisterAttached("AttachedDataProvider", typeof(DataProviderBase), typeof(HtmlDataProvider), new RadPropertyMetadata(OnAttachedDataProviderPropertyChanged));

        /// <summary>
        /// The explicit cast throws InvalidCastException if the provider registered for "html" is
        /// some other type.
        /// </summary>
        public HtmlDataProvider() : 
            base((HtmlFormatProvider)DocumentFormatProvidersManager.GetProviderByExtension("html"), HtmlDataProvider.HtmlProperty)
        {
        }

        /// <summary>
        /// Reads and writes the base String value, which is tied to HtmlProperty.
        /// </summary>
        public string Html
        {
            get
            {
                return this.String;
            }
            set
            {
                this.String = value;
            }
        }

        protected override void Bind(RadRichTextBox box)
        {
            base.Bind(box);

            IConfigurableHtmlFormatProvider configurableHtmlProvider = this.FormatProvider as IConfigurableHtmlFormatProvider;
            if (configurableHtmlProvider != null)
            {
                // This is copied on each Bind, so imports follow the setting of the box that is
                // bound at that moment.
                configurableHtmlProvider.ImportSettings.UseDefaultStylesheetForFontProperties = box.DocumentInheritsDefaultStyleSettings;
            }
        }

        public static void SetSource(RadObject dependencyObject, string sourceValue)
        {
            dependencyObject.SetValue(SourceProperty, sourceValue);
        }

        public static string GetSource(RadObject dependencyObject)
        {
            return (string)dependencyObject.GetValue(HtmlDataProvider.SourceProperty);
        }

        internal static void SetAttachedDataProvider(RadObject dependencyObject, DataProviderBase value)
        {
            dependencyObject.SetValue(AttachedDataProviderProperty, value);
        }

        public static DataProviderBase GetAttachedDataProvider(RadObject dependencyObject)
        {
            return (DataProviderBase)dependencyObject.GetValue(AttachedDataProviderProperty);
        }

        private static DataProviderBase CreateDataProvider(RadRichTextBox richTextBox)
        {
            // Each attached provider gets its own new HtmlFormatProvider, not the registered one,
            // and is keyed on SourceProperty.
            DataProviderBase dataProvider = new DataProviderBase(new HtmlFormatProvider(), richTextBox, HtmlDataProvider.SourceProperty);
            dataProvider.RichTextBox = richTextBox;
            return dataProvider;
        }

        private static void OnSourcePropertyChanged(RadObject dependencyObject, RadPropertyChangedEventArgs e)
        {
            // The new Source value is passed on, and the three delegates let the shared helper
            // find, create or store the attached provider for this object.
            UpdateAttachedDataProvider(dependencyObject, CreateDataProvider, GetAttachedDataProvider, SetAttachedDataProvider, AttachedDataProviderProperty, e.NewValue);
        }
    }
}
