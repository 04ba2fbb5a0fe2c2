/*
 * Connects a rich text box's content to a XAML string. An instance exposes the text through its
 * Xaml property, with the conversion done by the provider registered for the xaml extension. The
 * attached Source property does the same for any RadObject. When Source changes, its callback
 * hands a factory and accessors to DataProviderBase.UpdateAttachedDataProvider, which manages a
 * provider stored in the internal AttachedDataProvider property.
 */
using System;
using Telerik.WinControls;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
    public class XamlDataProvider : DataProviderBase
    {
        public static readonly RadProperty XamlProperty = DataProviderBase.CreateStringProperty("Xaml");

        public static readonly RadProperty SourceProperty = RadProperty.RegisterAttached("Source", typeof(string), typeof(XamlDataProvider), new RadPropertyMetadata(new PropertyChangedCallback(OnSourcePropertyChanged)));
        /// <summary>
        /// Holds the provider created for an object from its Source value. Changes to it are
        /// handled by the base class callback.
        /// </summary>
        internal static readonly RadProperty AttachedDataProviderProperty = RadProperty.RegisterAttached("AttachedDataProvider", typeof(DataProviderBase), typeof(XamlDataProvider), new RadPropertyMetadata(new PropertyChangedCallback(DataProviderBase.OnAttachedDataProviderPropertyChanged)));

        /// <summary>
        /// The provider registered for the "xaml" extension must be a XamlFormatProvider, or the
        /// cast fails when this constructor runs.
        /// </summary>
        public XamlDataProvider()
            : base((ITextBasedDocumentFormatProvider)(XamlFormatProvider)DocumentFormatProvidersManager.GetProviderByExtension("xaml"), XamlProperty)
        {
            
        }

        /// <summary>
        /// Passes through to the base String value, which is the one tracked by XamlProperty.
        /// </summary>
        public string Xaml
        {
            get { return this.String; }
            set { this.String = value; }
        }

        public static void SetSource(RadObject dependencyObject, string sourceValue)
        {
            dependencyObject.SetValue(SourceProperty, sourceValue);
        }

        public static string GetSource(RadObject dependencyObject)
        {
            return (string)dependencyObject.GetValue(XamlDataProvider.SourceProperty);
        }

        internal static void SetAttachedDataProvider(RadObject dependencyObject, DataProviderBase value)
        {
            dependencyObject.SetValue(XamlDataProvider.AttachedDataProviderProperty, value);
        }

        public static DataProviderBase GetAttachedDataProvider(RadObject dependencyObject)
        {
            return (DataProviderBase)dependencyObject.GetValue(XamlDataProvider.AttachedDataProviderProperty);
        }

        private static DataProviderBase CreateDataProvider(RadRichTextBox richTextBox)
        {
            // Each attached provider gets its own XamlFormatProvider. It is bound to
            // SourceProperty, so it follows the attached Source value rather than XamlProperty.
            DataProviderBase dataProvider = new DataProviderBase(new XamlFormatProvider(), richTextBox, SourceProperty);
            dataProvider.RichTextBox = richTextBox;
            return dataProvider;
        }        

        private static void OnSourcePropertyChanged(RadObject dependencyObject, RadPropertyChangedEventArgs e)
        {
            // The factory, getter and setter let the shared base logic find, create or update this
            // object's provider for the new Source value.
            DataProviderBase.UpdateAttachedDataProvider(dependencyObject, new Func<RadRichTextBox, DataProviderBase>(XamlDataProvider.CreateDataProvider), new Func<RadObject, DataProviderBase>(XamlDataProvider.GetAttachedDataProvider), new Action<RadObject, DataProviderBase>(XamlDataProvider.SetAttachedDataProvider), XamlDataProvider.AttachedDataProviderProperty, e.NewValue);
        }
    }
}
