/*
 * Declares the document-level style property definitions that hold default tab width, section page
 * layout and footnote and endnote numbering, each backed by a property on DocumentProperties with
 * a built-in default. Alongside them sit small static predicates and converters over fields,
 * styles, annotation ranges and key-value pairs. Instance members push this document's mail merge
 * items source into header and footer bodies, list every nested document (comment bodies, note
 * bodies, header and footer documents), and raise the user authentication request for permission
 * ranges.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.ComponentModel;
using System.Xml.Serialization;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using System.Windows.Markup;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinControls.Data;
using System.Windows.Input;

namespace Telerik.WinForms.Documents.Model
{
	public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
	{
		#region Static Fields

		public static readonly Size MAX_DOCUMENT_SIZE = LayoutUtils.MaxSize;
		static readonly int defaultContentChangedInterval = 30;
		/// <summary>
		/// The pattern is not anchored, so it matches any name containing "Heading" followed by a
		/// digit from 1 to 9: "Heading3" matches, "Heading10" also matches through its "Heading1"
		/// prefix, and "Heading" alone does not.
		/// </summary>
		static Regex HeadingStyleRegex = new Regex("Heading[1-9]");
		static readonly string HeadingFontFamilyName = "Cambria";
		internal static readonly double DefaultBreakFontSize = 11;
		internal static FontFamily DefaultBreakFontFamily = new FontFamily("Lucida Sans Unicode");

		#endregion

		#region DependencyProperties

		/// <summary>
		/// Each definition pairs a name, the options CanInherit and
		/// SkipInStyleDefinitionPersistence, a selector that picks the backing property from
		/// DocumentProperties, and the default used when nothing is set; for tab width that default
		/// is 48.
		/// </summary>
		public static readonly StylePropertyDefinition<double?, DocumentProperties> DefaultTabWidthProperty = new StylePropertyDefinition<double?, DocumentProperties>("DefaultTabWidth",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.defaultTabWidthProperty,
															48);

		/// <summary>
		/// The three section defaults (page size, margin and orientation) take their defaults from
		/// DocumentDefaultSettings, except orientation, which defaults to Rotate0.
		/// </summary>
		public static readonly StylePropertyDefinition<Size?, DocumentProperties> SectionDefaultPageSizeProperty = new StylePropertyDefinition<Size?, DocumentProperties>("SectionDefaultPageSize",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.sectionDefaultPageSizeProperty,
															DocumentDefaultSettings.DEFAULT_PAGE_SIZE);

		public static readonly StylePropertyDefinition<Padding?, DocumentProperties> SectionDefaultPageMarginProperty = new StylePropertyDefinition<Padding?, DocumentProperties>("SectionDefaultPageMargin",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.sectionDefaultPageMarginProperty,
															DocumentDefaultSettings.DEFAULT_PAGE_MARGIN);

		public static readonly StylePropertyDefinition<PageOrientation?, DocumentProperties> SectionDefaultPageOrientationProperty = new StylePropertyDefinition<PageOrientation?, DocumentProperties>("SectionDefaultPageOrientation",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.sectionDefaultPageOrientationProperty,
															PageOrientation.Rotate0);

		/// <summary>
		/// Footnotes default to decimal numbering starting at 1, numbered continuously and placed
		/// at the page bottom.
		/// </summary>
		public static readonly StylePropertyDefinition<ListNumberingFormat?, DocumentProperties> FootnotesNumberingFormatProperty = new StylePropertyDefinition<ListNumberingFormat?, DocumentProperties>("FootnotesNumberingFormat",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.footnotesNumberingFormatProperty,
															ListNumberingFormat.Decimal);

		public static readonly StylePropertyDefinition<int?, DocumentProperties> FootnotesFirstNumberProperty = new StylePropertyDefinition<int?, DocumentProperties>("FootnotesFirstNumber",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.footnotesFirstNumberProperty,
															1);

		public static readonly StylePropertyDefinition<NumberingRestartType?, DocumentProperties> FootnotesNumberingRestartTypeProperty = new StylePropertyDefinition<NumberingRestartType?, DocumentProperties>("FootnotesNumberingRestartType",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.footnotesNumberingRestartTypeProperty,
															NumberingRestartType.Continuous);

		public static readonly StylePropertyDefinition<FootnotesPosition?, DocumentProperties> FootnotesPositionProperty = new StylePropertyDefinition<FootnotesPosition?, DocumentProperties>("FootnotesPosition",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.footnotesPositionProperty,
															FootnotesPosition.PageBottom);

		/// <summary>
		/// Endnotes default to lower Roman numbering starting at 1, numbered continuously and
		/// placed at the document end, so they differ from footnotes only in format and position.
		/// </summary>
		public static readonly StylePropertyDefinition<ListNumberingFormat?, DocumentProperties> EndnotesNumberingFormatProperty = new StylePropertyDefinition<ListNumberingFormat?, DocumentProperties>("EndnotesNumberingFormat",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.endnotesNumberingFormatProperty,
															ListNumberingFormat.LowerRoman);

		public static readonly StylePropertyDefinition<int?, DocumentProperties> EndnotesFirstNumberProperty = new StylePropertyDefinition<int?, DocumentProperties>("EndnotesFirstNumber",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.endnotesFirstNumberProperty,
															1);

		public static readonly StylePropertyDefinition<NumberingRestartType?, DocumentProperties> EndnotesNumberingRestartTypeProperty = new StylePropertyDefinition<NumberingRestartType?, DocumentProperties>("EndnotesNumberingRestartType",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.endnotesNumberingRestartTypeProperty,
															NumberingRestartType.Continuous);

		public static readonly StylePropertyDefinition<EndnotesPosition?, DocumentProperties> EndnotesPositionProperty = new StylePropertyDefinition<EndnotesPosition?, DocumentProperties>("EndnotesPosition",
															StylePropertyOptions.CanInherit | StylePropertyOptions.SkipInStyleDefinitionPersistence,
															p => p.endnotesPositionProperty,
															EndnotesPosition.DocumentEnd);

		#endregion

		#region Methods

		#region UserRanges


		#endregion

		#region Bibliographic References



		#endregion

		#region Notes



		#endregion

		#region Fields

		/// <summary>
		/// Returns true for a MergeField or any subtype; a null Field gives false, because "is" is
		/// false for null.
		/// </summary>
		private static bool IsMergeField(FieldRangeStart f)
		{
			return f.Field is MergeField;
		}

		/// <summary>
		/// True only when the range start carries a field object; this says nothing about the
		/// field's type.
		/// </summary>
		private static bool HasField(FieldRangeStart f)
		{
			return f.Field != null;
		}






		#endregion

		#region UpdateHeadersFootersLinkedToMailMergeDataSource

		/// <summary>
		/// Bodies that already have a data source get this document's ItemsSource. Bodies without
		/// one are not given one, but every non-null body still gets
		/// MailMergeCurrentRecordInternal(true) so it refreshes against the current record.
		/// </summary>
		public void UpdateHeadersFootersLinkedToMailMergeDataSource()
		{
			RadDocument result = this;
			if (result != null)
			{
				foreach (Section section in Sections)
				{
					foreach (HeaderFooterBase headerFooter in section.AllHeadersFooters)
					{
						if (headerFooter != null && headerFooter.Body != null)
						{
							if (headerFooter.Body.MailMergeDataSource != null)
							{
								// Only ItemsSource is copied; the body keeps its own data source
								// object.
								headerFooter.Body.MailMergeDataSource.ItemsSource = result.MailMergeDataSource.ItemsSource;
							}

							headerFooter.Body.MailMergeCurrentRecordInternal(true);
						}
					}
				}
			}
		}

		#endregion

		#region Utils

		/// <summary>
		/// Maps one variable entry to a DocumentVariableInfo with the same key and value.
		/// </summary>
		private static DocumentVariableInfo ToDocumentVariableInfo(KeyValuePair<string, object> v)
		{
			return new DocumentVariableInfo(v.Key, v.Value);
		}

		/// <summary>
		/// Unwraps the caption definition from a keyed entry and discards the key.
		/// </summary>
		private static CaptionDefinition GetCaptionDefinition(KeyValuePair<string, CaptionDefinition> kvp)
		{
			return kvp.Value;
		}


		/// <summary>
		/// Lazily yields nested documents in a fixed order: comment bodies, then note bodies, then
		/// header and footer documents. The document itself is not included. Because this is an
		/// iterator, children are walked only as the caller consumes the sequence, so changes made
		/// before enumeration are seen.
		/// </summary>
		public IEnumerable<RadDocument> GetAllRadDocuments()
		{
			foreach (CommentRangeEnd crendEnd in EnumerateChildrenOfType<CommentRangeEnd>())
			{
				// Comment ends whose comment or body is null are skipped instead of yielding null.
				if (crendEnd.Comment != null && crendEnd.Comment.Body != null)
				{
					RadDocument doc = crendEnd.Comment.Body;
					yield return doc;
				}
			}

			foreach (NoteRangeEndBase noteRangeEnd in EnumerateChildrenOfType<NoteRangeEndBase>())
			{
				// The same null filtering applies to note ends, which covers both footnotes and
				// endnotes through NoteRangeEndBase.
				if (noteRangeEnd.Note != null && noteRangeEnd.Note.Body != null)
				{
					RadDocument doc = noteRangeEnd.Note.Body;
					yield return doc;
				}
			}

			foreach (RadDocument doc in this.GetAllHeaderFooterDocuments())
			{
				yield return doc;
			}
		}

		#endregion

		#region Styles

		private static bool ShouldSerializeStyle(StyleDefinition s)
		{
			return s.ShouldSerialize;
		}

		/// <summary>
		/// Orders styles by name using culture-sensitive, case-sensitive string.Compare; a null
		/// name sorts before any non-null name.
		/// </summary>
		private static int Compare(StyleDefinition x, StyleDefinition y)
		{
			return string.Compare(x.Name, y.Name);
		}

		#endregion

		#region Document Content Changed Event

		void DocumentContentChanged_Invoked()
		{
			OnDocumentContentChanged();
		}

		#endregion

		#region Editor Range comparers

		/// <summary>
		/// The three read-only predicates give the same result: true when the range is not
		/// editable, so they can act as filters that flag blocking ranges.
		/// </summary>
		static bool CompareEditableRange(AnnotationRangeStart rangeStart)
		{
			return !rangeStart.IsRangeEditable;
		}

		static bool AnnotationRangeIsReadOnly(AnnotationRangeStart rangeStart)
		{
			return !rangeStart.IsRangeEditable;
		}

		static bool AnnotationRangeIsReadOnlyAndIgnore(AnnotationRangeStart rangeStart)
		{
			return !rangeStart.IsRangeEditable;
		}

		/// <summary>
		/// Both deletability predicates return true when the range cannot be deleted, mirroring the
		/// editability checks above.
		/// </summary>
		static bool AnnotationRangeIsNotDeletable(AnnotationRangeStart rangeStart)
		{
			return !rangeStart.IsRangeDeletable;
		}

		static bool AnnotationRangeIsNotDeletableAndIgnore(AnnotationRangeStart rangeStart)
		{
			return !rangeStart.IsRangeDeletable;
		}

		#endregion

		#region Auth

		/// <summary>
		/// Builds the request from the range's permission info and raises it synchronously; the
		/// result is whatever handlers leave in IsAuthenticated, so with no handler the answer is
		/// the args' initial value.
		/// </summary>
		bool CheckUserAuthentication(PermissionRangeStart rangeStart)
		{
			UserAuthenticationRequestEventArgs args = new UserAuthenticationRequestEventArgs(rangeStart.Info);
			this.OnUserAuthenticationRequest(args);
			return args.IsAuthenticated;
		}

		#endregion

		#endregion
	}
}
