/*
 * Formats bibliographic sources in one citation style as short in-text citations and as full
 * bibliography paragraphs. The instance constructor adds the required properties for each source
 * type to the base class's RequiredFields. The static constructor fills FieldPatterns, which
 * GetPropertyWithPatternIfPossible uses to decorate values such as pages or edition. Each citation
 * override passes an ordered list of fallback properties to GetCitationForSource, which returns
 * "(Name, Year)". Each bibliography override creates a Paragraph and a StringBuilder and calls
 * private Insert helpers that append text in reading order; to italicize a value, a helper first
 * moves the builder's text into a plain Span, adds an italic Span and clears the builder, and each
 * override ends by adding the builder's remaining text as the last Span.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
	/// <summary>
	/// The Harvard - Anglia 2008 citation style.
	/// </summary>
	public class HarvardAnglia2008Style : BibliographicReferenceStyleBase
	{
		/// <summary>
		/// Wraps the assembled citation body in parentheses, so "Smith, 2001" becomes "(Smith,
		/// 2001)".
		/// </summary>
		static readonly string CitationPattern = "({0})";
        /// <summary>
        /// Maps a property definition's Name to a format string with one {0} slot. It is static, so
        /// every instance shares it, and it is filled once by the static constructor; names that
        /// are not in the map pass through GetPropertyWithPatternIfPossible unchanged.
        /// </summary>
        static readonly Dictionary<string, string> FieldPatterns = new Dictionary<string, string>();
		
		/// <summary>
		/// Initializes a new instance of the <see cref="HarvardAnglia2008Style"/> class.
		/// </summary>
		public HarvardAnglia2008Style()
		{
			// RequiredFields is indexed by source type and comes from the base class; this
			// constructor only appends to the list of each type it indexes, so the base must
			// already hold a list for each of them. Within a type, properties are added in the
			// order shown here.
			RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.EditionPropertyDefinition);

            // A book section needs both its own Title and the containing BookTitle, plus Pages and
            // Editor, which the bibliography record prints after " In:".
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.BookTitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.EditorPropertyDefinition);

            // Journal articles require Volume and Issue, which
            // InsertFirstitalicDaymonthVolumeIssuePages combines as "4(2)" when both are present.
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.JournalNamePropertyDefinition);
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition);
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition);
            RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.IssuePropertyDefinition);

            // A periodical article is dated down to Month and Day;
            // InsertFirstitalicDaymonthVolumeIssuePages prints them after the italic periodical
            // title.
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.PeriodicalTitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition);

            RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);

            RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);

            // Web sources require the accessed date parts and the URL, which the record prints on
            // separate lines through InsertLinebreakUrl and InsertYearAccessed.
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.YearAccessedPropertyDefinition);
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.MonthAccessedPropertyDefinition);
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.DayAccessedPropertyDefinition);
            RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.URLPropertyDefinition);

            // Month and Day are required here in addition to the accessed date.
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.YearAccessedPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.MonthAccessedPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.DayAccessedPropertyDefinition);
            RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.URLPropertyDefinition);

            RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            // From here on several types name their creator with a property other than Author
            // (Artist, Composer, Writer, Interviewee, Inventor); the citation and record methods
            // below use the same property as the first element.
            RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition);
            RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.InstitutionPropertyDefinition);
            RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition);
            RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.WriterPropertyDefinition);
            RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            // Film and Case list no creator property, matching their citation methods, which start
            // with Title and skip the "Anon." fallback.
            RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition);
            RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition);
            RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition);
            RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);

            RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.InventorPropertyDefinition);
            RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition);
            RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.PatentNumberPropertyDefinition);

            // A case is identified by Title, Reporter and Year only; GetCaseBibliographyRecord
            // prints exactly these three.
            RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.ReporterPropertyDefinition);
            RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
		}

		/// <summary>
		/// Runs once before the first use of the type, so FieldPatterns is full before any instance
		/// formats a value. Dictionary.Add throws on a repeated key, so each Name added here must
		/// be distinct.
		/// </summary>
		static HarvardAnglia2008Style()
		{
			// Editor and Edition share the same suffix, so an edition of "2nd" becomes "2nd ed."
			// and an editor used as the first element becomes "Lee ed.".
			FieldPatterns.Add(BibliographicReferencePropertyDefinitions.EditorPropertyDefinition.Name, "{0} ed.");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.EditionPropertyDefinition.Name, "{0} ed.");
            // Pages get a prefix, so "12-15" becomes "p. 12-15"; Volume, Issue and Patent number
            // follow the same prefix pattern.
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition.Name, "p. {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition.Name, "Volume {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.IssuePropertyDefinition.Name, "Issue {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.PatentNumberPropertyDefinition.Name, "Patent No. {0}");
		}

        /// <summary>
		/// Gets the unique style key.
		/// </summary>
		public override string Key
		{
			get
			{
				// A fixed string, so every instance of this style reports the same key.
				return "\\HarvardAnglia2008OfficeOnline.xsl";
			}
		}

		/// <summary>
		/// Gets the style name.
		/// </summary>
		public override string Name
		{
			get
			{
				return "Harvard - Anglia 2008";
			}
		}

		/// <summary>
		/// Gets the citation for a book source.
		/// </summary>
		/// <param name="source">Source containing a book citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetBookCitation(BibliographicSource source)
		{
			// Uses Author and falls back to Editor when Author is empty; with both empty the
			// result is "(Anon., 2001)". The editor appears bare here, without the "ed." suffix,
			// because GetCitationForSource does not apply FieldPatterns.
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
				BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a book section source.
		/// </summary>
		/// <param name="source">Source containing a book section citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetBookSectionCitation(BibliographicSource source)
		{
			// Same Author-then-Editor fallback as the book citation.
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
				BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a journal article source.
		/// </summary>
		/// <param name="source">Source containing a journal article citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetJournalArticleCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
				BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for an article in a periodical source.
		/// </summary>
		/// <param name="source">Source containing an article in a periodical citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetArticleInAPeriodicalCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
				BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a conference proceedings source.
		/// </summary>
		/// <param name="source">Source containing a conference proceedings citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetConferenceProceedingsCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
				BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a report source.
		/// </summary>
		/// <param name="source">Source containing a report citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetReportCitation(BibliographicSource source)
		{
			// Report, web, and electronic citations list only Author, so an empty author goes
			// straight to "Anon.".
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a Web site source.
		/// </summary>
		/// <param name="source">Source containing a Web site citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetWebSiteCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a document from a Web site source.
		/// </summary>
		/// <param name="source">Source containing a document from a Web site citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetDocumentFromWebSiteCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for an electronic source.
		/// </summary>
		/// <param name="source">Source containing an electronic source citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetElectronicSourceCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for an art source.
		/// </summary>
		/// <param name="source">Source containing an art citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetArtCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a sound recording source.
		/// </summary>
		/// <param name="source">Source containing a sound recording citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetSoundRecordingCitation(BibliographicSource source)
		{
			// The first non-empty of Composer, Conductor and Performer wins; for example, with no
			// composer and conductor "Ray" the citation is "(Ray, 2001)".
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition,
                BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition,
                BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a performance source.
		/// </summary>
		/// <param name="source">Source containing a performance citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetPerformanceCitation(BibliographicSource source)
		{
            return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.WriterPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a film source.
		/// </summary>
		/// <param name="source">Source containing a film citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetFilmCitation(BibliographicSource source)
		{
			// Title is the leading element, and false turns off the "Anon." fallback: an empty
			// title gives just "(2001)" or "(n.d.)", with no name and no comma.
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
                BibliographicReferencePropertyDefinitions.TitlePropertyDefinition
			}, false);
		}

		/// <summary>
		/// Gets the citation for an interview source.
		/// </summary>
		/// <param name="source">Source containing an interview citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetInterviewCitation(BibliographicSource source)
		{
            return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
                BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a patent source.
		/// </summary>
		/// <param name="source">Source containing a patent citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetPatentCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.InventorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the citation for a case source.
		/// </summary>
		/// <param name="source">Source containing a case citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetCaseCitation(BibliographicSource source)
		{
			// Same as the film case: Title first, and nothing before the year when the title is
			// empty.
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.TitlePropertyDefinition
			}, false);
		}

		/// <summary>
		/// Gets the citation for a miscellaneous source.
		/// </summary>
		/// <param name="source">Source containing a miscellaneous citation data.</param>
		/// <returns>The result citation of the source.</returns>
		protected override string GetMiscellaneousCitation(BibliographicSource source)
		{
			return this.GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>
			{
				BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
				BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
			});
		}

		/// <summary>
		/// Gets the bibliography record for a book source.
		/// </summary>
		/// <param name="source">Source containing a book bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetBookBibliographyRecord(BibliographicSource source)
		{
			// With Author "Smith", Year "2001", Title "Cats", Edition "2", City "London" and
			// Publisher "Pub", the paragraph reads "Smith, 2001. " then italic "Cats" then ". 2
			// ed. London: Pub.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            // Appends the creator and year, moves them into a Span, adds the italic title, and
            // leaves "." in the builder for the following steps to extend.
            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition> 
            {
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition, 
                BibliographicReferencePropertyDefinitions.EditorPropertyDefinition 
            }, '.', itlicizeTitle: true);

            // Edition is optional here; when empty, nothing is written, and the city part follows
            // the title's full stop directly.
            if (!string.IsNullOrEmpty(source.Edition))
            {
                sb.Append(" ");
                // The value is formatted under the name of the source's edition property
                // definition, which selects the "{0} ed." pattern.
                sb.Append(this.GetPropertyWithPatternIfPossible(source.editionProperty.PropertyDefinition.Name, source.Edition));
            }

            // No pages and with state/province: prints " City (State): Publisher." with "s.l." and
            // "s.n" standing in for missing place and publisher.
            this.InsertCityStateprovincePublisherPages(source, sb);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a book section source.
		/// </summary>
		/// <param name="source">Source containing a book section bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetBookSectionBibliographyRecord(BibliographicSource source)
		{
			// Example: Author "Smith", Editor "Lee", Year "2001", Title "Ch", BookTitle "Big",
			// City "Rome", Publisher "P", Pages "5-9" gives "Smith, 2001. Ch. In: Lee, ed. " then
			// italic "Big" then ". Rome: P, p. 5-9.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition> 
            { 
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition, 
                BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
            }, '.');

            // The section title stays plain (no itlicizeTitle), and " In:" introduces the
            // containing book, whose title is the italic part of this record.
            sb.Append(" In:");
            // Adds the editor, the italic book title and the edition after " In:"; if none of them
            // can be printed, the helper adds nothing, and the text goes on straight to the place.
            this.InsertEditorBooktitleEdition(source, paragraph, sb);
            // true includes Pages, so the record ends like ": P, p. 5-9.".
            this.InsertCityStateprovincePublisherPages(source, sb, true);
            paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a journal article source.
		/// </summary>
		/// <param name="source">Source containing a journal article bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetJournalArticleBibliographyRecord(BibliographicSource source)
		{
			// The article title stays plain; the journal name is the italic part. Example: "Smith,
			// 2001. Art. " then italic "J" then ", 3 May, 4(2), p. 1-9.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition> 
            {
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition, 
                BibliographicReferencePropertyDefinitions.EditorPropertyDefinition 
            }, '.');

            // Passes the journal-name definition so the shared helper italicizes it; the
            // article-in-periodical record calls the same helper with the periodical title.
            this.InsertFirstitalicDaymonthVolumeIssuePages(source, sb, paragraph, BibliographicReferencePropertyDefinitions.JournalNamePropertyDefinition);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
			
		}

		/// <summary>
		/// Gets the bibliography record for an article in a periodical source.
		/// </summary>
		/// <param name="source">Source containing an article in a periodical bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetArticleInAPeriodicalBibliographyRecord(BibliographicSource source)
		{
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition> 
            { 
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition, 
                BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
            }, '.');

            this.InsertFirstitalicDaymonthVolumeIssuePages(source, sb, paragraph, BibliographicReferencePropertyDefinitions.PeriodicalTitlePropertyDefinition);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a conference proceedings source.
		/// </summary>
		/// <param name="source">Source containing a conference proceedings bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetConferenceProceedingsBibliographyRecord(BibliographicSource source)
		{
			// The proceedings title is italic, and the place part uses a comma instead of a colon
			// and includes pages: " Rome, P, p. 5-9.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
                                                                 {
                                                                     BibliographicReferencePropertyDefinitions.
                                                                         AuthorPropertyDefinition,
                                                                     BibliographicReferencePropertyDefinitions.
                                                                         EditorPropertyDefinition
                                                                 }, '.', itlicizeTitle: true);

			// Arguments: pages included, state/province suppressed, ',' between place and
			// publisher.
			this.InsertCityStateprovincePublisherPages(source, sb, true, false, ',');
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a report source.
		/// </summary>
		/// <param name="source">Source containing a report bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetReportBibliographyRecord(BibliographicSource source)
		{
			// lastChar ',' ends the italic title with a comma, giving "Smith, 2001. " then italic
			// "Rep" then ", London: P.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition> 
            {
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition 
            }, ',', itlicizeTitle: true);
			
			// No pages and no state/province, so only " City: Publisher." (or its "s.l."/"s.n"
			// fallbacks) follows.
			this.InsertCityStateprovincePublisherPages(source, sb, false, false);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a Web site source.
		/// </summary>
		/// <param name="source">Source containing a Web site bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetWebSiteBibliographyRecord(BibliographicSource source)
		{
			// Example with Author "Smith", Year "2001", Title "Site", URL "u" and accessed "3 May
			// 2005": "Smith, 2001. " then italic "Site" then ". [Online]", a line break,
			// "Available at: u", a line break, "[Accessed 3 May 2005].".
			Paragraph paragraph = new Paragraph();
            StringBuilder sb = new StringBuilder();
			this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
                {
                    BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition 
                }, '.', includeTitle: false);

            bool insertDotAtEnd = true;
            // includeTitle false above left the builder at "Smith, 2001."; this helper adds the
            // title itself, in italics, followed by "[Online]".
            this.InsertPropDefItalicOnline(source, paragraph, sb, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            // Returns false only when a URL line was written, so by default no full stop follows
            // the URL.
            insertDotAtEnd = this.InsertLinebreakUrl(source, paragraph, sb);
            // Passes the previous result through when there is no accessed year and returns true
            // after writing the accessed line, so a full stop is added after "[Accessed ...]" or
            // when neither line exists.
            insertDotAtEnd = this.InsertYearAccessed(source, paragraph, sb, insertDotAtEnd);
            // Only a record whose last written line is the URL ends without a full stop;
            // "Available at: u" keeps the address unchanged.
            if (insertDotAtEnd)
            {
                sb.Append(".");
            }
            
            paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a document from a Web site source.
		/// </summary>
		/// <param name="source">Source containing a document from a Web site bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetDocumentFromWebSiteBibliographyRecord(BibliographicSource source)
		{
			// Built the same way as the web site record: creator and year, italic title with
			// "[Online]", then optional URL and accessed lines. Month and Day are not printed
			// here.
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition
            }, '.', includeTitle: false);

            bool insertDotAtEnd = true;
            this.InsertPropDefItalicOnline(source, paragraph, sb, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            insertDotAtEnd = this.InsertLinebreakUrl(source, paragraph, sb);
            insertDotAtEnd = this.InsertYearAccessed(source, paragraph, sb, insertDotAtEnd);
            if (insertDotAtEnd)
            {
                sb.Append(".");
            }
            
            paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for an electronic source.
		/// </summary>
		/// <param name="source">Source containing an electronic source bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetElectronicSourceBibliographyRecord(BibliographicSource source)
		{
			// Same layout as the report: italic title followed by a comma, then " City:
			// Publisher.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition
            }, ',', itlicizeTitle: true);

            this.InsertCityStateprovincePublisherPages(source, sb, false, false);
            paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for an art source.
		/// </summary>
		/// <param name="source">Source containing an art bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetArtBibliographyRecord(BibliographicSource source)
		{
			// Example: Artist "Smith", Year "2001", Title "Sun", Institution "Tate" gives "Smith,
			// 2001. " then italic "Sun" then ". [Art] (Tate).".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition
            }, '.', itlicizeTitle: true);
			// With an empty title, InsertFirstYearTitle writes no closing full stop after the
			// title, so the text reads "Smith, 2001. [Art].".
			sb.Append(" [Art]");
			// The institution is optional and is added in parentheses only when present.
			if (!string.IsNullOrEmpty(source.Institution))
			{
				sb.Append(string.Format(" ({0})", source.Institution));
			}

			sb.Append(".");
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a sound recording source.
		/// </summary>
		/// <param name="source">Source containing a sound recording bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetSoundRecordingBibliographyRecord(BibliographicSource source)
		{
			// The creator is the first non-empty of Composer, Conductor and Performer, with the
			// pattern applied; the record reads like "Ray, 2001. " then italic "Song" then ".
			// [Sound Recording] (Label).".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition,
                BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition,
                BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition
            }, '.', itlicizeTitle: true);

			// The production company, if present, goes in parentheses after the type tag, and a
			// full stop ends the record.
			sb.Append(" [Sound Recording]");
			if (!string.IsNullOrEmpty(source.ProductionCompany))
			{
				sb.Append(string.Format(" ({0})", source.ProductionCompany));
			}

			sb.Append(".");
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a performance source.
		/// </summary>
		/// <param name="source">Source containing a performance bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetPerformanceBibliographyRecord(BibliographicSource source)
		{
            // Example: Writer "Ray", Year "2001", Title "Play", City "Rome", ProductionCompany
            // "Co" gives "Ray, 2001. " then italic "Play" then ". Rome: Co.".
            Paragraph paragraph = new Paragraph();
            StringBuilder sb = new StringBuilder();
            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
                {
                    BibliographicReferencePropertyDefinitions.WriterPropertyDefinition
                }, '.', itlicizeTitle: true);
            
			// Appends " City: Company." with "s.l." and "s.n" as fallbacks, so the place part is
			// printed even when both are empty: " s.l.: s.n.".
			this.InsertPropertyValueSeparatorPropertyValue(source, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, ':',
				BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a film source.
		/// </summary>
		/// <param name="source">Source containing a film bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetFilmBibliographyRecord(BibliographicSource source)
		{
			// Starts with the title instead of a creator. Example: Title "T", Year "2001",
			// Director "D", CountryRegion "US", ProductionCompany "Co" gives italic "T" then ".
			// 2001. [Film] Directed by D. US: Co.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            // The italic title Span is added to the paragraph before any builder text, so it leads
            // the record; without a title the builder text starts directly with the year.
            if (!string.IsNullOrEmpty(source.Title))
            {
                Span titleSpan = new Span(source.Title);
                titleSpan.FontStyle = FontStyles.Italic;
                paragraph.Children.Add(titleSpan);
                sb.Append(". ");
            }

			// Without a year the builder holds "n.d", and the ". [Film]" appended next completes
			// it to "n.d. [Film]".
			if (!string.IsNullOrEmpty(source.Year))
			{
				sb.Append(source.Year);
			}
			else
			{
				// The missing final dot is supplied by the next Append.
				sb.Append("n.d");
			}

			// The type tag always follows the date, whether a year or "n.d" was written.
			sb.Append(". [Film]");
			if (!string.IsNullOrEmpty(source.Director))
			{
				sb.Append(string.Format(" Directed by {0}.", source.Director));
			}

            // Uses the same place-and-company helper as the performance record, with CountryRegion
            // in the place slot: " US: Co." or " s.l.: s.n.".
            this.InsertPropertyValueSeparatorPropertyValue(source, sb, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition, ':', BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for an interview source.
		/// </summary>
		/// <param name="source">Source containing an interview bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetInterviewBibliographyRecord(BibliographicSource source)
		{
			// null lastChar adds nothing after the italic title. Example: Interviewee "Kim", Year
			// "2001", Title "Talk", Month "May", Day "3" gives "Kim, 2001. " then italic "Talk"
			// then " [Interview] (3 May 2001).".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition
            }, null, itlicizeTitle: true);

			// The tag goes straight after the title with no separator, because lastChar was null.
			sb.Append(" [Interview]");
			// Adds the interview date; the year appears again here, once it appeared after the
			// interviewee.
			this.InsertYearMonthDay(source, sb);
            paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a patent source.
		/// </summary>
		/// <param name="source">Source containing a patent bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetPatentBibliographyRecord(BibliographicSource source)
		{
			// Example: Inventor "Kim", Year "2001", Title "Widget", CountryRegion "UK",
			// PatentNumber "123" gives "Kim, 2001. " then italic "Widget" then ". UK, Patent No.
			// 123.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();
			// Both emptiness flags are taken before anything is written and drive the separator
			// choices below.
			bool countryIsEmpty = string.IsNullOrEmpty(source.CountryRegion);
			bool patentIsEmpty = string.IsNullOrEmpty(source.PatentNumber);

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.InventorPropertyDefinition
            }, '.', itlicizeTitle: true);

			// A missing country is written as "s.l.", so an empty country with number "123" gives
			// " s.l. Patent No. 123." with no comma.
			sb.Append(" ");
			if (!countryIsEmpty)
			{
				sb.Append(source.CountryRegion);
			}
			else
			{
				sb.Append("s.l.");
			}

			// When the patent number is empty, nothing is written after the country or "s.l.", not
			// even a full stop.
			if (!patentIsEmpty)
			{
				// The comma goes only after a real country; after "s.l." its own full stop already
				// separates the two.
				if (!countryIsEmpty)
				{
					sb.Append(",");
				}

				sb.Append(" ");
                sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.PatentNumberPropertyDefinition.Name, source.PatentNumber));
				sb.Append(".");
			}

            paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a case source.
		/// </summary>
		/// <param name="source">Source containing a case bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetCaseBibliographyRecord(BibliographicSource source)
		{
			// Example: Title "A v B", Year "2001", Reporter "R" gives italic "A v B" then " (2001)
			// R."; an empty year gives "(n.d.)".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();
			bool titleIsEmpty = string.IsNullOrEmpty(source.Title);
			bool yearIsEmpty = string.IsNullOrEmpty(source.Year);
			bool reporterIsEmpty = string.IsNullOrEmpty(source.Reporter);
            // The title Span goes into the paragraph first, and the builder then starts with the
            // space that separates it from the year.
            if (!titleIsEmpty)
            {
                Span titleSpan = new Span(source.Title);
                titleSpan.FontStyle = FontStyles.Italic;
                paragraph.Children.Add(titleSpan);
                sb.Append(" ");
            }
            
			// The year is always written in parentheses, with "(n.d.)" when it is empty.
			if (!yearIsEmpty)
			{
				sb.Append(string.Format("({0})", source.Year));
			}
			else
			{
				sb.Append("(n.d.)");
			}

			// The reporter is optional; when it is empty, the record ends right after the
			// parenthesized year.
			if (!reporterIsEmpty)
			{
				sb.Append(" ");
				sb.Append(source.Reporter);
			}

			// The final full stop is unconditional, so even an empty source yields "(n.d.).".
			sb.Append(".");
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Gets the bibliography record for a miscellaneous source.
		/// </summary>
		/// <param name="source">Source containing a miscellaneous bibliography record data.</param>
		/// <returns>The result bibliography record of the source.</returns>
		protected override Paragraph GetMiscellaneousBibliographyRecord(BibliographicSource source)
		{
			// Same layout as the book record, with an italic title, optional edition and " City
			// (State): Publisher.".
			Paragraph paragraph = new Paragraph();
			StringBuilder sb = new StringBuilder();

            this.InsertFirstYearTitle(source, sb, paragraph, new List<BibliographicReferencePropertyDefinition>
            {
                BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                BibliographicReferencePropertyDefinitions.EditorPropertyDefinition
            }, '.', itlicizeTitle: true);

			// The edition is formatted under the static Edition definition's name, giving "2 ed.".
			if (!string.IsNullOrEmpty(source.Edition))
			{
				sb.Append(" ");
                sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.EditionPropertyDefinition.Name, source.Edition));
			}

			// Defaults: no pages, state/province included, ':' between place and publisher.
			this.InsertCityStateprovincePublisherPages(source, sb);
			paragraph.Children.Add(new Span(sb.ToString()));
			return paragraph;
		}

		/// <summary>
		/// Builds the in-text citation. It takes the first non-empty value from firstPart in list
		/// order and writes "Name, " (or "Anon., " when none is found and addFirstIfAllEmmpty is
		/// true), then the year or "n.d.", and wraps the result with CitationPattern. Values are
		/// used as is, without FieldPatterns.
		/// </summary>
		private string GetCitationForSource(BibliographicSource source, List<BibliographicReferencePropertyDefinition> firstPart, bool addFirstIfAllEmmpty = true)
		{
			string part1 = string.Empty;
			StringBuilder sb = new StringBuilder();
			foreach (var item in firstPart)
			{
				// GetPropertyValue returns an object; a null value maps to "" so ToString is never
				// called on null. The break keeps the first hit, so later fallbacks are ignored.
				string temp = source.GetPropertyValue(item) == null ? "" : source.GetPropertyValue(item).ToString();
				if (!string.IsNullOrEmpty(temp))
				{
					part1 = temp;
					break;
				}
			}

			// Tracks whether anything precedes the year, so that the ", " separator is written
			// only then.
			bool part1IsInserted = false;
			if (!string.IsNullOrEmpty(part1))
			{
				sb.Append(part1);
				part1IsInserted = true;
			}
			else if (addFirstIfAllEmmpty)
			{
				sb.Append("Anon.");
				part1IsInserted = true;
			}

			// With addFirstIfAllEmmpty false and no name, the result has no comma: "(2001)" rather
			// than "(, 2001)".
			if (part1IsInserted)
			{
				sb.Append(", ");
			}

			// An empty year becomes "n.d.", giving for example "(Anon., n.d.)".
			if (!string.IsNullOrEmpty(source.Year))
			{
				sb.Append(source.Year);
			}
			else
			{
				sb.Append("n.d.");
			}

			// {0} in CitationPattern receives the whole body, for example "(Smith, 2001)".
			return string.Format(CitationPattern, sb.ToString());
		}

		/// <summary>
		/// Appends the interview date after a leading space. It writes "n.d." when there is no
		/// year, "(3 May 2001)." when a month is present (the day only with a month), or "2001."
		/// when only the year is present.
		/// </summary>
		private void InsertYearMonthDay(BibliographicSource source, StringBuilder sb)
		{
			bool yearIsEmpty = string.IsNullOrEmpty(source.Year);
			bool monthIsEmpty = string.IsNullOrEmpty(source.Month);
			bool dayIsEmpty = string.IsNullOrEmpty(source.Day);
			// The space is written before the year check, so even the "n.d." case is separated
			// from the preceding text.
			sb.Append(" ");

			// Returning here skips the final full stop and ignores month and day, so a missing
			// year gives " n.d." whatever else is set.
			if (yearIsEmpty)
			{
				sb.Append("n.d.");
				return;
			}

			// A day without a month is never printed, because the day is only written inside the
			// month branch.
			if (!monthIsEmpty)
			{
				sb.Append("(");
				if (!dayIsEmpty)
				{
					sb.Append(source.Day).Append(" ");
				}

				sb.Append(source.Month).Append(" ").Append(source.Year).Append(")");
			}
			else
			{
				sb.Append(source.Year);
			}
			
			sb.Append(".");
		}

        /// <summary>
        /// Appends " First&lt;separator&gt; Second." with FieldPatterns applied to each value. An
        /// empty first value becomes "s.l." and an empty second becomes "s.n", so City "Rome" with
        /// no company gives " Rome: s.n.".
        /// </summary>
        private void InsertPropertyValueSeparatorPropertyValue(BibliographicSource source, StringBuilder sb, BibliographicReferencePropertyDefinition firstPropertyDef, char separator, BibliographicReferencePropertyDefinition secondPropertyDef)
        {
            // Both values are read through the property definitions, so the same helper serves
            // City/ProductionCompany and CountryRegion/ProductionCompany.
            string part1 = source.GetPropertyValue(firstPropertyDef) == null ? "" : source.GetPropertyValue(firstPropertyDef).ToString();
            string part2 = source.GetPropertyValue(secondPropertyDef) == null ? "" : source.GetPropertyValue(secondPropertyDef).ToString();
            bool part1IsEmpty = string.IsNullOrEmpty(part1);
            bool part2IsEmpty = string.IsNullOrEmpty(part2);
            sb.Append(" ");
            if (!part1IsEmpty)
            {
                sb.Append(this.GetPropertyWithPatternIfPossible(firstPropertyDef.Name, part1));
            }
            else
            {
                // The place fallback is written even when the second value exists, giving for
                // example " s.l.: Co.".
                sb.Append("s.l.");
            }

            // A space always follows the separator, so the publisher part reads ": Co" rather than
            // ":Co".
            sb.Append(separator.ToString()).Append(" ");
            if (!part2IsEmpty)
            {
                sb.Append(this.GetPropertyWithPatternIfPossible(secondPropertyDef.Name, part2));
            }
            else
            {
                // No dot is added here, because the final full stop below completes "s.n.".
                sb.Append("s.n");
            }

            sb.Append(".");
        }

        /// <summary>
        /// Appends a space, then the italic value of propDef followed by ". ", and then "[Online]".
        /// When the value is empty, the builder just gets " [Online]" after its existing text.
        /// </summary>
        private void InsertPropDefItalicOnline(BibliographicSource source, Paragraph paragraph, StringBuilder sb, BibliographicReferencePropertyDefinition propDef)
        {
            string part1 = source.GetPropertyValue(propDef) == null ? "" : source.GetPropertyValue(propDef).ToString();

            bool part1IsEmpty = string.IsNullOrEmpty(part1);
            // The space is appended before the builder is flushed, so it ends the plain Span that
            // precedes the italic title, as in "Smith, 2001. ".
            sb.Append(" ");
            // The builder is flushed into a Span and cleared before the italic Span is added;
            // otherwise the pending plain text would land after the title, or appear twice.
            if (!part1IsEmpty)
            {
                paragraph.Children.Add(new Span(sb.ToString()));
                sb.Clear();
                Span titleSpan = new Span(part1);
                titleSpan.FontStyle = FontStyles.Italic;
                paragraph.Children.Add(titleSpan);
                sb.Append(". ");
            }

            // "[Online]" is written whether or not a title exists, so a web record always carries
            // it.
            sb.Append("[Online]");
        }

        /// <summary>
        /// Puts the URL on its own line. It returns true when there is no URL, so the caller adds
        /// the final full stop, and false after writing "Available at: &lt;url&gt;", so no full
        /// stop follows the address.
        /// </summary>
        private bool InsertLinebreakUrl(BibliographicSource source, Paragraph paragraph, StringBuilder sb)
        {
            bool urlIsEmpty = string.IsNullOrEmpty(source.URL);
            // Without a URL, neither the paragraph nor the builder is touched.
            if (urlIsEmpty)
            {
                return true;
            }

            // The builder is flushed only when it holds text, so no empty Span is added before the
            // line break.
            if (sb.Length > 0)
            {
                paragraph.Children.Add(new Span(sb.ToString()));
                sb.Clear();
            }

            // The Break is added to the paragraph between Spans, so the URL text that stays in the
            // builder is placed after it.
            paragraph.Children.Add(new Break(BreakType.LineBreak));
            sb.Append(string.Format("Available at: {0}", source.URL));

            return false;
        }

        /// <summary>
        /// Adds "[Accessed day month year]" on a new line. The day is shown only with a month, and
        /// the month only if present, so the tag can be "[Accessed 2005]". It returns the caller's
        /// flag unchanged when there is no accessed year, and true otherwise.
        /// </summary>
        private bool InsertYearAccessed(BibliographicSource source, Paragraph paragraph, StringBuilder sb, bool insertDotAtEnd)
        {
            bool yearIsEmppty = string.IsNullOrEmpty(source.YearAccessed);
            bool monthIsEmpty = string.IsNullOrEmpty(source.MonthAccessed);
            bool dayIsEmpty = string.IsNullOrEmpty(source.DayAccessed);

            // The accessed date hinges on the year alone: a month or day without a year is
            // dropped.
            if (yearIsEmppty)
            {
                return insertDotAtEnd;
            }

            // Flushes pending text, for example the URL line, so that it comes before the new line
            // break.
            if (sb.Length > 0)
            {
                paragraph.Children.Add(new Span(sb.ToString()));
                sb.Clear();
            }

            paragraph.Children.Add(new Break(BreakType.LineBreak));
            sb.Append("[Accessed ");
            // A day without a month is not shown, because the day is only written inside the month
            // branch.
            if (!monthIsEmpty)
            {
                if (!dayIsEmpty)
                {
                    sb.Append(source.DayAccessed).Append(" ");
                }

                sb.Append(source.MonthAccessed).Append(" ");
            }

            sb.Append(source.YearAccessed).Append("]");

            // A full stop should follow the closing bracket, so true is returned regardless of the
            // incoming flag.
            return true;
        }

		/// <summary>
		/// Writes the italic container title (the journal or periodical, chosen by first), then the
		/// date, volume/issue and pages, separated by ", " and ended by ".". Volume and issue
		/// together become "4(2)", volume alone "Volume 4" and issue alone "Issue 2".
		/// </summary>
		private void InsertFirstitalicDaymonthVolumeIssuePages(BibliographicSource source, StringBuilder sb, Paragraph paragraph, BibliographicReferencePropertyDefinition first)
		{
            string part1 = source.GetPropertyValue(first) == null ? "" : source.GetPropertyValue(first).ToString();
            string dayConvert = source.Day;
            string monthConvert = source.Month;
            string volumeConvert = source.Volume;
            string issueConvert = source.Issue;
            string pagesConvert = source.Pages;
            bool titleIsEmpty = string.IsNullOrEmpty(part1);
            bool dayIsEmpty = string.IsNullOrEmpty(dayConvert);
            bool monthIsEmpty = string.IsNullOrEmpty(monthConvert);
            bool volumeIsEmpty = string.IsNullOrEmpty(volumeConvert);
            bool issueIsEmpty = string.IsNullOrEmpty(issueConvert);
            bool pagesIsEmpty = string.IsNullOrEmpty(pagesConvert);
            // The day is left out of this test, because it is only printed with a month; when
            // nothing else is set, the method returns without writing even a space or a dot.
            if (titleIsEmpty && monthIsEmpty && volumeIsEmpty && issueIsEmpty && pagesIsEmpty)
            {
                return;
            }

            // previousSet is true once any earlier part has been written, and it decides whether
            // ", " goes before the next one; the first part written gets no leading comma.
            bool previousSet = false;
            sb.Append(" ");
            // An empty title leaves the leading space in the builder, so the text continues like "
            // May, Volume 4." in plain style.
            if (!titleIsEmpty)
            {
                paragraph.Children.Add(new Span(sb.ToString()));
                sb.Clear();
                Span titleSpan = new Span(part1);
                titleSpan.FontStyle = FontStyles.Italic;
                paragraph.Children.Add(titleSpan);
                previousSet = true;
            }

            // The month branch also writes the day, as "3 May"; a day alone is skipped.
            if (!monthIsEmpty)
            {
                if (previousSet)
                {
                    sb.Append(", ");
                }

                // The day is written before the month followed by a space, as in "3 May".
                if (!dayIsEmpty)
                {
                    sb.Append(dayConvert).Append(" ");
                }

                sb.Append(monthConvert);
                previousSet = true;
            }

            // With an issue present the volume is written bare, so that the issue can follow it in
            // parentheses; without one it gets the "Volume {0}" pattern.
            if (!volumeIsEmpty)
            {
                if (previousSet)
                {
                    sb.Append(", ");
                }

                // Only a lone volume gets the "Volume {0}" pattern, so a missing issue gives
                // "Volume 4".
                if (issueIsEmpty)
                {
                    sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition.Name, volumeConvert));
                }
                else
                {
                    sb.Append(volumeConvert);
                }

                previousSet = true;
            }

            // A lone issue gets its own comma and the "Issue {0}" pattern; with a volume it is
            // attached directly as "(2)" without a comma.
            if (!issueIsEmpty)
            {
                if (volumeIsEmpty)
                {
                    if (previousSet)
                    {
                        sb.Append(", ");
                    }

                    sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.IssuePropertyDefinition.Name, issueConvert));
                }

                // Attached directly to the volume number with no separator, giving "4(2)".
                if (!volumeIsEmpty)
                {
                    sb.Append(string.Format("({0})", issueConvert));
                }

                previousSet = true;
            }

            // Pages go last, with the "p. {0}" pattern, for example ", p. 1-9".
            if (!pagesIsEmpty)
            {
                if (previousSet)
                {
                    sb.Append(", ");
                }

                sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition.Name, pagesConvert));
            }

            // Every record that passes the early return ends with a full stop here.
            sb.Append(".");
		}

		/// <summary>
		/// Writes the part of a book-section record after " In:". The editor is shown as "Lee, ed."
		/// only when an author also exists, since with no author InsertFirstYearTitle already used
		/// the editor as the first element. Then it adds the italic book title with "." and the
		/// edition with its pattern.
		/// </summary>
		private void InsertEditorBooktitleEdition(BibliographicSource source, Paragraph paragraph, StringBuilder sb)
		{
			bool authorIsEmpty = string.IsNullOrEmpty(source.Author);
			bool editorIsEmpty = string.IsNullOrEmpty(source.Editor);
			bool bookTitleIsEmpty = string.IsNullOrEmpty(source.BookTitle);
			bool editionIsEmpty = string.IsNullOrEmpty(source.Edition);
			// The method returns without writing anything when there is no editor to show (author
			// or editor missing), no book title and no edition.
			if ((authorIsEmpty || editorIsEmpty) && bookTitleIsEmpty && editionIsEmpty)
			{
				return;
			}

			sb.Append(" ");
			bool dotIsPut = false;
			// Uses a literal ", ed." suffix, not the "{0} ed." pattern, so the editor reads "Lee,
			// ed." here but "Lee ed." when used as the first element.
			if (!authorIsEmpty && !editorIsEmpty)
			{
				sb.Append(string.Format("{0}, ed.", source.Editor));
				dotIsPut = true;
			}

			// The book title is the italic part. Pending text, including the space before it, is
			// flushed first, and the builder then holds only "." after the title.
			if (!bookTitleIsEmpty)
			{
				if (dotIsPut)
				{
					sb.Append(" ");
				}

				// Flushing keeps " In: Lee, ed. " before the italic title in the paragraph.
				paragraph.Children.Add(new Span(sb.ToString()));
				sb.Clear();
                Span titleSpan = new Span(source.BookTitle);
                titleSpan.FontStyle = FontStyles.Italic;
                paragraph.Children.Add(titleSpan);
				sb.Append(".");
				dotIsPut = true;
			}

			// The edition is separated by a space after a preceding part, giving "Big. 2 ed.";
			// alone, it follows the leading space directly.
			if (!editionIsEmpty)
			{
				if (dotIsPut)
				{
					sb.Append(" ");
				}

                // The edition is formatted under the source's edition property name, as in the
                // book record, so "2" becomes "2 ed.".
                sb.Append(this.GetPropertyWithPatternIfPossible(source.editionProperty.PropertyDefinition.Name, source.Edition));
				dotIsPut = true;
			}
		}

		/// <summary>
		/// Applies the FieldPatterns entry for propertyName to propertyValue, so the pages name
		/// with "5-9" gives "p. 5-9"; a name with no entry returns the value unchanged.
		/// </summary>
		private string GetPropertyWithPatternIfPossible(string propertyName, string propertyValue)
		{
			string pattern;
			return FieldPatterns.TryGetValue(propertyName, out pattern) ? string.Format(pattern, propertyValue) : propertyValue;
		}

        /// <summary>
        /// Writes the common record opening. It takes the first non-empty creator from firstPart
        /// with its pattern applied, or "Anon.", then ", " and "Year." or "n.d.". When includeTitle
        /// is true and a title exists, it adds a space, the title (italic in its own Span, or plain
        /// in the builder) and lastChar if one is given. Example: "Smith, 2001. Cats.".
        /// </summary>
        private void InsertFirstYearTitle(
            BibliographicSource source, 
            StringBuilder sb, 
            Paragraph paragraph, 
            List<BibliographicReferencePropertyDefinition> firstPart,
            char? lastChar,
            bool includeTitle = true,
            bool itlicizeTitle = false)
        {
            bool titleEmpty = string.IsNullOrEmpty(source.Title);
            string part1 = string.Empty;
            // The list order decides precedence: the first property with a value wins, and later
            // ones are ignored.
            foreach (BibliographicReferencePropertyDefinition propertyDef in firstPart)
            {
                string temp = source.GetPropertyValue(propertyDef) == null ? "" : source.GetPropertyValue(propertyDef).ToString();
                if (!string.IsNullOrEmpty(temp))
                {
                    // Unlike the citation, the pattern is applied here, so a fallback editor "Lee"
                    // is written as "Lee ed.".
                    part1 = this.GetPropertyWithPatternIfPossible(propertyDef.Name, temp);
                    break;
                }
            }

            // There is no option to skip the name: an empty creator always gives "Anon., ".
            if (!string.IsNullOrEmpty(part1))
            {
                sb.Append(part1);
            }
            else
            {
                sb.Append("Anon.");
            }

            sb.Append(", ");
            // The year already ends with ".", and the fallback "n.d." brings its own, so both
            // branches end with a full stop.
            if (!string.IsNullOrEmpty(source.Year))
            {
                sb.Append(source.Year).Append(".");
            }
            else
            {
                sb.Append("n.d.");
            }

            // When the title is skipped, lastChar is not written either, and the builder ends at
            // the year's full stop with no trailing space.
            if (!titleEmpty && includeTitle)
            {
                sb.Append(" ");
                if (itlicizeTitle)
                {
                    // Flushing keeps the creator and year before the italic title in the
                    // paragraph; clearing stops the same text from being added again by the
                    // caller's final Span.
                    paragraph.Children.Add(new Span(sb.ToString()));
                    sb.Clear();
                    Span titleSpan = new Span(source.Title);
                    titleSpan.FontStyle = FontStyles.Italic;
                    paragraph.Children.Add(titleSpan);
                }
                else
                {
                    sb.Append(source.Title);
                }

                // lastChar is appended to the builder, so after an italic title it starts the next
                // Span, as in italic "Cats" followed by ".".
                if (lastChar != null)
                {
                    sb.Append(lastChar.ToString());
                }
            }
        }

		/// <summary>
		/// Appends the place, publisher and optional pages. It writes " City (State)", the bare
		/// city or state, or "s.l.", then the separator and the publisher or "s.n", then ", p. X"
		/// if pages are included, and a closing ".". Example: City "Rome", State "LZ", Publisher
		/// "P" gives " Rome (LZ): P.".
		/// </summary>
		private void InsertCityStateprovincePublisherPages(
			BibliographicSource source,
			StringBuilder sb,
			bool includePages = false,
			bool includeStateProvince = true,
			char characterDeviderBetweenCityPublisher = ':')
		{
			bool cityIsEmpty = string.IsNullOrEmpty(source.City);
			bool stateProvinceIsEmpty = string.IsNullOrEmpty(source.StateProvince);
			bool publisherIsEmpty = string.IsNullOrEmpty(source.Publisher);
			bool pagesIsEmpty = string.IsNullOrEmpty(source.Pages);
            // The include flags work by marking the value as empty, so a suppressed part takes the
            // same path as a missing one.
            if (!includePages)
            {
                pagesIsEmpty = true;
            }

            // With state/province suppressed, a source with no city falls to "s.l." even if it has
            // a state.
            if (!includeStateProvince)
            {
                stateProvinceIsEmpty = true;
            }

			sb.Append(" ");
			bool previousSet = false;
			if (!cityIsEmpty)
			{
				sb.Append(source.City);
				previousSet = true;
			}

			// The parentheses are used only after a city; a state alone is written bare, as in "
			// LZ: P.".
			if (!stateProvinceIsEmpty)
			{
				if (previousSet)
				{
					sb.Append("(");
				}

				sb.Append(source.StateProvince);
				if (previousSet)
				{
					sb.Append(")");
				}

				previousSet = true;
			}

			// "s.l." is written only when neither city nor state was written.
			if (!previousSet)
			{
				sb.Append("s.l.");
			}

			// The separator is ':' by default and ',' for conference proceedings, always followed
			// by a space.
			sb.Append(characterDeviderBetweenCityPublisher.ToString()).Append(" ");
			if (!publisherIsEmpty)
			{
				sb.Append(source.Publisher);
			}
			else
			{
				sb.Append("s.n");
			}

			// Pages are added after the publisher with a comma, for example ": P, p. 5-9.".
			if (!pagesIsEmpty)
			{
				// "s.n" lacks a dot, so one is added before the comma to give "s.n., p. 5-9"; a
				// real publisher gets none.
				if (publisherIsEmpty)
				{
					sb.Append(".");
				}

				sb.Append(", ");
                sb.Append(this.GetPropertyWithPatternIfPossible(source.pagesProperty.PropertyDefinition.Name, source.Pages));
			}

            // The final full stop completes "s.n" to "s.n." when there are no pages, and ends the
            // record otherwise.
            sb.Append(".");
		}
	}
}
