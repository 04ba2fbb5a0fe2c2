namespace Telerik.WinForms.Documents.FormatProviders.Txt
{
	using Telerik.WinControls;
	using Telerik.WinForms.RichTextEditor;

	/// <summary>Provides a data binding provider for the RadRichTextBox control based on the RadRichTextBox class converted to TXT.</summary>
	public class TxtDataProvider : DataProviderBase
	{
		/// <summary>Exposes the Txt property. Represents the data that will be transferred between the data source and the RadRichTextBox UI.</summary>
		public static readonly RadProperty TextProperty = DataProviderBase.CreateStringProperty("Text");

		/// <summary>Exposes the Source dependency property. Specifies the data source for the current TxtDataProvider instance.</summary>
		public static readonly RadProperty SourceProperty =
			RadProperty.RegisterAttached(
				"Source",
				typeof(string),
				typeof(TxtDataProvider),
				new RadPropertyMetadata(OnSourcePropertyChanged));

		/// <summary>
		/// Holds the provider created per control, so a Source change can reuse or replace it.
		/// </summary>
		internal static readonly RadProperty AttachedDataProviderProperty =
			RadProperty.RegisterAttached("AttachedDataProvider", typeof(DataProviderBase),
				typeof(TxtDataProvider), new RadPropertyMetadata(OnAttachedDataProviderPropertyChanged));

		/// <summary>Initializes a new instance of the TxtDataProvider class.</summary>
		public TxtDataProvider()
			: base(
				(TxtFormatProvider)DocumentFormatProvidersManager.GetProviderByExtension("txt"),
				TextProperty)
		{

		}

		/// <summary>Gets or sets the text of the current TxtDataProvider instance.</summary>
		public string Text
		{
			get
			{
				// Text is a view over the base String value, so both stay in sync.
				return this.String;
			}
			set
			{
				this.String = value;
			}
		}

		/// <summary>An attached property setter. Sets the specified source to the TxtDataProvider instance attached to the provided dependency object.</summary>
		/// <param name="dependencyObject">Specifies the dependency object that hosts the attached data provider instance for which to set the source value.</param>
		/// <param name="sourceValue">The new source value.</param>
		public static void SetSource(RadObject dependencyObject, string sourceValue)
		{
			dependencyObject.SetValue(TxtDataProvider.SourceProperty, sourceValue);
		}

		/// <summary>An attached property getter. Gets the current source property value of the TxtDataProvider instance attached to the provided dependency object.</summary>
		/// <param name="dependencyObject">Specifies the dependency object that hosts the attached data provider instance for which to get the source value.</param>
		/// <returns>The current source value.</returns>
		public static string GetSource(RadObject dependencyObject)
		{
			return (string)dependencyObject.GetValue(TxtDataProvider.SourceProperty);
		}

		internal static void SetAttachedDataProvider(RadObject dependencyObject, DataProviderBase value)
		{
			dependencyObject.SetValue(TxtDataProvider.AttachedDataProviderProperty, value);
		}

		/// <summary>Gets the value of the attached data provider dependency property that is attached to the provided dependency object (see <see cref="TxtDataProvider.AttachedDataProviderProperty" />).</summary>
		/// <param name="dependencyObject">The dependency object whose attached data provider property to get.</param>
		/// <returns>DataProviderBase object representing the value of the dependency property.</returns>
		public static DataProviderBase GetAttachedDataProvider(RadObject dependencyObject)
		{
			return (DataProviderBase)dependencyObject.GetValue(TxtDataProvider.AttachedDataProviderProperty);
		}

		/// <summary>
		/// Built with a fresh TxtFormatProvider and bound to SourceProperty, so attached use reads
		/// and writes the Source value.
		/// </summary>
		private static DataProviderBase CreateDataProvider(RadRichTextBox richTextBox)
		{
			DataProviderBase provider = new DataProviderBase(new TxtFormatProvider(), richTextBox, TxtDataProvider.SourceProperty);
			provider.RichTextBox = richTextBox;

			return provider;
		}

		/// <summary>
		/// Delegates to the shared helper, passing the TXT-specific factory and accessors so it can
		/// create, look up or store the attached provider.
		/// </summary>
		private static void OnSourcePropertyChanged(RadObject dependencyObject, RadPropertyChangedEventArgs e)
		{
			DataProviderBase.UpdateAttachedDataProvider(
				dependencyObject, 
				TxtDataProvider.CreateDataProvider, 
				TxtDataProvider.GetAttachedDataProvider, 
				TxtDataProvider.SetAttachedDataProvider, 
				TxtDataProvider.AttachedDataProviderProperty, 
				e.NewValue);
		}
	}
}
