/*
 * Keeps a rich text box's content in sync with an RTF string, in one of two ways. An instance
 * exposes the string as Rtf, which is backed by the base class string stored under RtfProperty. An
 * attached Source property lets any RadObject carry RTF directly. Each change of Source runs
 * OnSourcePropertyChanged, which passes UpdateAttachedDataProvider the delegates it needs to
 * create, read and store that object's own provider in AttachedDataProviderProperty.
 */
using System;
using Telerik.WinControls;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf
{
	public class RtfDataProvider : DataProviderBase
	{
		public static readonly RadProperty RtfProperty =
			CreateStringProperty("Rtf");

		public static readonly RadProperty SourceProperty =
			RadProperty.RegisterAttached(
				"Source",
				typeof(string),
				typeof(RtfDataProvider),
				new RadPropertyMetadata(OnSourcePropertyChanged));

		internal static readonly RadProperty AttachedDataProviderProperty =
			RadProperty.RegisterAttached(
				"AttachedDataProvider",
				typeof(DataProviderBase),
				typeof(RtfDataProvider),
				new RadPropertyMetadata(OnAttachedDataProviderPropertyChanged));

		/// <summary>
		/// Takes the provider registered for the "rtf" extension, unlike CreateDataProvider, which
		/// builds its own.
		/// </summary>
		public RtfDataProvider()
			: base(
				(RtfFormatProvider)DocumentFormatProvidersManager.GetProviderByExtension("rtf"),
				RtfProperty)
		{
		}

		/// <summary>
		/// Reads and writes the base String, which the base class keeps under RtfProperty.
		/// </summary>
		public string Rtf
		{
			get { return this.String; }
			set { this.String = value;	}
		}

		protected override void Bind(RadRichTextBox box)
		{
			base.Bind(box);
		}

		public static void SetSource(RadObject dependencyObject, string sourceValue)
		{
			dependencyObject.SetValue(RtfDataProvider.SourceProperty, sourceValue);
		}

		public static string GetSource(RadObject dependencyObject)
		{
			return (string)dependencyObject.GetValue(RtfDataProvider.SourceProperty);
		}

		public static void SetAttachedDataProvider(RadObject dependencyObject, DataProviderBase value)
		{
			dependencyObject.SetValue(RtfDataProvider.AttachedDataProviderProperty, value);
		}

		public static DataProviderBase GetAttachedDataProvider(RadObject dependencyObject)
		{
			return (DataProviderBase)dependencyObject.GetValue(RtfDataProvider.AttachedDataProviderProperty);
		}

		private static DataProviderBase CreateDataProvider(RadRichTextBox richTextBox)
		{
			// Attached providers get a new RtfFormatProvider with default settings and are keyed
			// on SourceProperty, so the object's Source value is the text they track.
			DataProviderBase dataProvider = new DataProviderBase(new RtfFormatProvider(), richTextBox, RtfDataProvider.SourceProperty);
			dataProvider.RichTextBox = richTextBox;

			return dataProvider;
		}

		private static void OnSourcePropertyChanged(RadObject dependencyObject, RadPropertyChangedEventArgs e)
		{
			// The new Source value is passed on as e.NewValue.
			RtfDataProvider.UpdateAttachedDataProvider(
				dependencyObject,
				CreateDataProvider,
				RtfDataProvider.GetAttachedDataProvider,
				RtfDataProvider.SetAttachedDataProvider,
				RtfDataProvider.AttachedDataProviderProperty,
				e.NewValue);
		}
	}
}
