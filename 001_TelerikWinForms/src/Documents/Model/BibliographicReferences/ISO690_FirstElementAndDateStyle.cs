/*
 * Builds in-text citations and bibliography entries for one reference style, one pair of methods
 * per source type. A citation is plain text in parentheses: the first non-empty contributor from a
 * priority list, then the year, or the source's tag name when those and the titles are all empty.
 * A bibliography entry is a Paragraph made of spans: a bold lead span (contributor and year),
 * italic spans for titles, and plain text collected in a StringBuilder between them. Every record
 * method and helper shares that Paragraph and StringBuilder, and must flush the builder before
 * adding a styled span so the text stays in order. The static FieldPatterns table supplies the
 * bracketed role labels placed around contributor names.
 */
using System;
using System.Text;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{

    /// <summary>
    /// Each citation and record override passes its own choice of fields, order and end punctuation
    /// to the shared private helpers further down. Those helpers read the source only through
    /// GetPropertyValue or its typed properties and write only to the Paragraph and StringBuilder
    /// they are given. The constructor fills the required-field lists kept by the base class.
    /// </summary>
    public class ISO690_FirstElementAndDateStyle : BibliographicReferenceStyleBase
    {
        /// <summary>
        /// Composite format that wraps every finished citation, so an inner text of "Name, 2005"
        /// becomes "(Name, 2005)" and an empty inner text becomes "()".
        /// </summary>
        static readonly string CitationPattern = "({0})";
        /// <summary>
        /// Maps a property definition's Name, sometimes with a "1" or "2" suffix, to a format
        /// string with one {0} slot for the value. It is filled once in the static constructor and
        /// only read afterwards through GetPropertyWithPatternIfPossible, which falls back to the
        /// raw value when a key is absent.
        /// </summary>
        static readonly Dictionary<string, string> FieldPatterns;

        /// <summary>
        /// Runs once before the first use of the type. Dictionary.Add throws on a duplicate key, so
        /// two definitions sharing a Name, or one Name colliding with another Name plus a suffix,
        /// would make the type initializer fail and the style unusable.
        /// </summary>
        static ISO690_FirstElementAndDateStyle()
        {
            FieldPatterns = new Dictionary<string, string>();
            // The plain key gives the "role first" form, e.g. "[ed.] Name". It is used when a
            // contributor is listed after the lead element, through AddSingleProperty with
            // usePattern set or direct calls.
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.EditorPropertyDefinition.Name, "[ed.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition.Name, "[trans.] {0}");
            // The key with suffix "1" gives the "name first" form, e.g. "Name, [ed.]", and is
            // looked up only by InsertFirstYearTitle when this contributor is the lead element.
            // Roles without a "1" entry, such as Author, are written there as the bare value.
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.EditorPropertyDefinition.Name + "1", "{0}, [ed.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition.Name + "1", "{0}, [trans.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition.Name, "p. {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition.Name, "Vol. {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.BookAuthorPropertyDefinition.Name, "[book auth.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition.Name, "[prod.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition.Name + "1", "{0}, [prod.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition.Name, "[perf.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition.Name + "1", "{0}, [perf.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition.Name, "[comps.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition.Name + "1", "{0}, [comps.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition.Name, "[cond.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition.Name + "1", "{0}, [cond.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition.Name, "[dir.] {0}");
            // Writer gets a "2" key instead of "1", so InsertFirstYearTitle writes a lead writer
            // as "Name, [writ.]" only when called with useWriterPattern. Otherwise it finds no
            // "Writer1" entry and writes the bare name.
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.WriterPropertyDefinition.Name + "2", "{0}, [writ.]");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.WriterPropertyDefinition.Name, "[writ.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.InterviewerPropertyDefinition.Name, "[interv.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.CompilerPropertyDefinition.Name, "[compl.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.CounselPropertyDefinition.Name, "[counsl.] {0}");
            FieldPatterns.Add(BibliographicReferencePropertyDefinitions.CounselPropertyDefinition.Name + "1", "{0}, [counsl.]");

        }

        /// <summary>
        /// Registers, per source type, the properties this style treats as required, by appending
        /// to the collection the base class exposes through RequiredFields. The indexer is only
        /// read here, never assigned, so that collection must already hold an entry for every
        /// source type listed. The order of the Add calls is the order the definitions end up in
        /// each entry.
        /// </summary>
        public ISO690_FirstElementAndDateStyle()
        {
            // The Book entries line up with what GetBookBibliographyRecord prints as its core
            // parts: author, title, year, city, publisher and standard number.
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            // BookSection also requires the containing book's author and title, which
            // GetBookSectionBibliographyRecord prints after the section's own author and title.
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.BookAuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.BookTitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.BookSection].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.IssuePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.PeriodicalTitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.EditionPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ArticleInAPeriodical].Add(BibliographicReferencePropertyDefinitions.IssuePropertyDefinition);

            this.RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ConferenceProceedings].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Report].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            // Web sources need both the publication date parts and the access date parts, matching
            // the two date blocks written by InsertMonthDateYear and InsertCitedYearAccessed.
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.NameOfWebSitePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.YearAccessedPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.MonthAccessedPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.DayAccessedPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.URLPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.NameOfWebSitePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.YearAccessedPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.MonthAccessedPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.DayAccessedPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.URLPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.DocumentFromInternetSite].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.MediumPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.ElectronicSource].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            // Art and SoundRecording register Artist rather than Author, in line with the
            // contributor lists their citation and record methods use for the lead element.
            this.RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.InstitutionPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Art].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.AlbumTitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.MediumPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.SoundRecording].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            // Performance and Film register no Author entry, and their lead element is picked from
            // Writer, Director and other roles instead.
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.WriterPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.TheaterPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Performance].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);

            this.RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Film].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);

            // Interview registers Interviewee as its person field, and also Broadcaster, Station
            // and BroadcastTitle, which choose between the broadcast and print layouts in
            // GetInterviewBibliographyRecord.
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.BroadcastTitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.BroadcasterPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.StationPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Interview].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);

            // Patent registers Inventor together with the full date, country or region, type and
            // patent number, the parts printed by GetPatentBibliographyRecord.
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.InventorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.TypePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Patent].Add(BibliographicReferencePropertyDefinitions.PatentNumberPropertyDefinition);

            // Case registers both CaseNumber and AbbreviatedCaseNumber, which
            // GetCaseBibliographyRecord prints one after another with a comma between them.
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.CaseNumberPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.CourtPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Case].Add(BibliographicReferencePropertyDefinitions.AbbreviatedCaseNumberPropertyDefinition);

            // Misc gets the widest set, covering both the publication title block and the volume
            // and issue numbering.
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.PublicationTitlePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.VolumePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.IssuePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Misc].Add(BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);
        }

        /// <summary>
        /// Identifier string for this style, returned as a verbatim literal so the backslash is
        /// kept as written.
        /// </summary>
        public override string Key { get { return @"\ISO690.XSL"; } }

        /// <summary>
        /// Display name for this style.
        /// </summary>
        public override string Name { get { return "ISO 690 - First Element and Date"; } }

        /// <summary>
        /// Shared body of every citation override. firstPart is a priority list: the first property
        /// with a non-empty string value becomes the lead text, and the rest are ignored.
        /// missingParts is consulted only when neither a lead value nor a year exists. If all of
        /// missingParts are also empty, the tag name is used. If any of them has a value, the
        /// parentheses stay empty. Lead values are written raw, without FieldPatterns labels.
        /// </summary>
        private string GetCitationForSource(BibliographicSource source, List<BibliographicReferencePropertyDefinition> firstPart, List<BibliographicReferencePropertyDefinition> missingParts)
        {
            string firstPartExisting = string.Empty;
            foreach (var prop in firstPart)
            {
                // GetPropertyValue is called twice, once for the null check and once for ToString.
                // A null result is treated like an empty string, so both count as absent.
                string firstPartValue = source.GetPropertyValue(prop) == null ? "" : source.GetPropertyValue(prop).ToString();
                if (!string.IsNullOrEmpty(firstPartValue))
                {
                    // Stopping at the first hit makes list order the priority. With Author empty
                    // and Editor "Name", a Book citation starts with "Name".
                    firstPartExisting = firstPartValue;
                    break;
                }
            }

            StringBuilder sb = new StringBuilder();
            bool insertedValue = false;
            if (!string.IsNullOrEmpty(firstPartExisting))
            {
                sb.Append(firstPartExisting);
                insertedValue = true;
            }

            // The year is read from the typed Year property, not from the property lists, and is
            // joined to the lead with ", ". For example, Author "Name" and Year "2005" give "Name,
            // 2005", while a year alone gives "2005".
            if (!string.IsNullOrEmpty(source.Year))
            {
                if (insertedValue)
                {
                    sb.Append(", ");
                }

                sb.Append(source.Year);
                insertedValue = true;
            }

            // Fallback used only when the citation would otherwise be empty.
            if (!insertedValue)
            {

                bool fieldsAreMissing = true;
                foreach (var prop in missingParts)
                {
                    string missingValue = source.GetPropertyValue(prop) == null ? "" : source.GetPropertyValue(prop).ToString();

                    // Stays true only if every missing-part property is null or empty. With an
                    // empty list it stays true, so the tag name is used.
                    fieldsAreMissing = fieldsAreMissing && string.IsNullOrEmpty(missingValue);
                }

                // The tag name is used only when the lead, the year, Title and ShortTitle are all
                // empty. If a title exists but there is no lead or year, the result is "()".
                if (fieldsAreMissing)
                    sb.Append(source.TagName);
            }

            // Wraps the built text with CitationPattern. For example, no lead or year and an empty
            // Title and ShortTitle with TagName "Src1" give "(Src1)".
            return string.Format(CitationPattern, sb.ToString());
        }

        /// <summary>
        /// Book citations prefer Author, then Editor, then Translator, and fall back to the tag
        /// name only when the title fields are empty too.
        /// </summary>
        protected override string GetBookCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.EditorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetBookSectionCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Journal articles put Title ahead of Author, so any non-empty title becomes the lead. An
        /// article with both title and author is cited as "(Title, Year)".
        /// </summary>
        protected override string GetJournalArticleCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.EditorPropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetArticleInAPeriodicalCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Conference proceedings use the same Title, Author, Editor priority as journal articles.
        /// </summary>
        protected override string GetConferenceProceedingsCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.EditorPropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetReportCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetWebSiteCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetDocumentFromWebSiteCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Electronic sources try four roles in turn: Author, Editor, ProducerName and Translator.
        /// </summary>
        protected override string GetElectronicSourceCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.EditorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetArtCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Sound recordings try Artist first, then Performer, Composer, Conductor and ProducerName,
        /// matching the lead list in GetSoundRecordingBibliographyRecord.
        /// </summary>
        protected override string GetSoundRecordingCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Performance puts Writer before Director, while GetFilmCitation below reverses those two.
        /// </summary>
        protected override string GetPerformanceCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.WriterPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetFilmCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.WriterPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Interviews and patents each use a single lead property: Interviewee here, Inventor in
        /// GetPatentCitation.
        /// </summary>
        protected override string GetInterviewCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition },
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetPatentCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.InventorPropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Cases fall back to Counsel when Author is empty.
        /// </summary>
        protected override string GetCaseCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.CounselPropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        protected override string GetMiscellaneousCitation(BibliographicSource source)
        {
            return GetCitationForSource(source, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.EditorPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.CompilerPropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition},
                                                                                                       new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.TitlePropertyDefinition,
                                                                                                       BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition });
        }

        /// <summary>
        /// Builds a Book entry. InsertFirstYearTitle adds the bold lead and the italic title, and
        /// the rest is plain text in sb, flushed as one span at the end. For example, Author
        /// "Name", Editor "Ed", Year "2001", Title "Book", City "Paris", Publisher "Press" and
        /// Pages "10" give bold "Name. 2001.", italic " Book." and plain " [ed.] Ed. Paris : Press,
        /// 2001. p. 10.".
        /// </summary>
        protected override Paragraph GetBookBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            // Default arguments: the title is italicized and flushed as its own span, so sb is
            // empty when this call returns.
            InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                          BibliographicReferencePropertyDefinitions.EditorPropertyDefinition,
                                                                                          BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition });

            bool isAuthorEmpty = string.IsNullOrEmpty(source.Author);
            bool isEditorEmpty = string.IsNullOrEmpty(source.Editor);
            bool isTranslatorEmpty = string.IsNullOrEmpty(source.Translator);
            // Editor is repeated here only when Author is also present. If Author is empty, Editor
            // was already used as the lead element. The plain "Editor" key gives "[ed.] Ed.".
            if (!isAuthorEmpty && !isEditorEmpty)
            {
                if (par.Children.Count > 0)
                    sb.Append(" ");
                sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.EditorPropertyDefinition.Name, source.Editor)).Append(".");
            }

            // Translator is added whenever Author or Editor exists. In that case one of them took
            // the lead slot, so the translator was not already printed. When both are empty,
            // Translator itself was the lead candidate.
            if (!(isAuthorEmpty && isEditorEmpty))
            {
                if (!isTranslatorEmpty)
                {
                    if (par.Children.Count > 0 || sb.Length > 0)
                        sb.Append(" ");
                    sb.Append(this.GetPropertyWithPatternIfPossible(BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition.Name, source.Translator)).Append(".");
                }
            }

            // Edition, when present, is written raw and ends with '.'.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditionPropertyDefinition, false, false);

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            // Ends the city and publisher part with ',' when a year follows and with '.' when none
            // does, so the year below continues the sentence.
            this.InsertCityPublisher(source, sb, par, isYearEmpty);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false);

            // usePattern turns Pages "10" into " p. 10.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);
            // Volume and Comments share one sentence: Volume "2" and Comments "Reprint" give "
            // Vol. 2, Reprint.".
            this.InsertFirstComaSecond(source, sb, par, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            // The trailing plain text is always appended as a final span, even when sb is empty,
            // in which case the span has no text.
            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Builds a Book Section entry. The section title stays plain because italicizeTitle is
        /// false, and BookTitle is the italic span. Each item in the Year, Volume, ChapterNumber,
        /// Pages run ends with ',' when any later item of that run is non-empty and with '.'
        /// otherwise.
        /// </summary>
        protected override Paragraph GetBookSectionBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isVolumeEmpty = string.IsNullOrEmpty(source.Volume);
            bool isChapterNumberEmpty = string.IsNullOrEmpty(source.ChapterNumber);
            bool isPagesEmpty = string.IsNullOrEmpty(source.Pages);

            // With italicizeTitle false the section title is left in sb, so the contributor lines
            // below join it with a space in the same plain span.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition }, false);

            // The contained book's author, editor and translator get role labels through their
            // plain FieldPatterns keys, e.g. "[book auth.] Name.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.BookAuthorPropertyDefinition, true, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition, true, false);
            // Italic BookTitle flushes everything gathered so far into a plain span before adding
            // itself, preserving order.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.BookTitlePropertyDefinition, false, true);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditionPropertyDefinition, false, false);

            // The city and publisher part ends with '.' only if no year, volume, chapter or pages
            // follow. For example, with Year "1999" and nothing else after it, the result is "
            // Paris : Press, 1999.".
            this.InsertCityPublisher(source, sb, par, isYearEmpty && isVolumeEmpty && isChapterNumberEmpty && isPagesEmpty);

            // With Volume "3" present and Chapter and Pages empty, the Year ends with ',' and the
            // Volume with '.', giving " 1999, Vol. 3.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false, (isVolumeEmpty && isChapterNumberEmpty && isPagesEmpty) ? '.' : ',');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, true, false, (isChapterNumberEmpty && isPagesEmpty) ? '.' : ',');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ChapterNumberPropertyDefinition, false, false, (isPagesEmpty) ? '.' : ',');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Journal Article entry. The italic article title comes first, followed by a bold
        /// lead with the author or editor and year, then the issue, the place and publisher, the
        /// full date and the journal, volume and pages chain.
        /// </summary>
        protected override Paragraph GetJournalArticleBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isAuthorEmpty = string.IsNullOrEmpty(source.Author);
            bool isEditorEmpty = string.IsNullOrEmpty(source.Editor);

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isJornalNameEmpty = string.IsNullOrEmpty(source.JournalName);
            bool isVolumeEmpty = string.IsNullOrEmpty(source.Volume);            
            bool isPagesEmpty = string.IsNullOrEmpty(source.Pages);

            // The title is added before the lead. Because a styled span then exists,
            // InsertFirstYearTitle prefixes its bold text with a space.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition, false, true);

            // addTitle is false because the title was already printed above. italicizeTitle has no
            // effect when addTitle is false.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.EditorPropertyDefinition }, false, false);

            // As in the Book record, Editor is printed again only when Author took the lead slot.
            if (!isAuthorEmpty && !isEditorEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            }

            // Issue is written raw and always ends with ','.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.IssuePropertyDefinition, false, false, ',');

            // The place and publisher part ends with '.' only when the year, journal name, volume
            // and pages are all empty.
            this.InsertCityPublisher(source, sb, par, isYearEmpty && isJornalNameEmpty && isVolumeEmpty && isPagesEmpty);
            // The year appears again here with month and day, e.g. " May 3, 2010,", and ends with
            // ',' when a journal name, volume or pages follow.
            this.InsertMonthDateYear(source, sb, (!isJornalNameEmpty || !isVolumeEmpty || !isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.JournalNamePropertyDefinition, false, false, (!isVolumeEmpty || !isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, true, false, (!isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds an Article In A Periodical entry: an author lead with a plain title, then the
        /// editor, the italic periodical title, the edition, the date and the volume, issue and
        /// pages chain.
        /// </summary>
        protected override Paragraph GetArticleInAPeriodicalBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isVolumeEmpty = string.IsNullOrEmpty(source.Volume);
            bool isIssueEmpty = string.IsNullOrEmpty(source.Issue);
            bool isPagesEmpty = string.IsNullOrEmpty(source.Pages);

            // The title is left plain in sb, so the editor label that follows joins it in the same
            // span.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition }, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            // The italic periodical title flushes the pending plain text first.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PeriodicalTitlePropertyDefinition, false, true);
            // Edition ends with ',' if anything of the date or the volume, issue and pages chain
            // will follow. For example, Edition "2nd" with Year "2010" gives " 2nd, May 3, 2010.",
            // provided no volume, issue or pages follow.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditionPropertyDefinition, false, false, (!isYearEmpty || !isVolumeEmpty || !isIssueEmpty || !isPagesEmpty) ? ',' : '.');
            this.InsertMonthDateYear(source, sb, (!isVolumeEmpty || !isIssueEmpty || !isPagesEmpty) ? ',' : '.');

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, true, false, (!isIssueEmpty || !isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.IssuePropertyDefinition, false, false, (!isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Conference Proceedings entry with the same title-first opening as the journal
        /// record, then place and publisher, the year, the conference publication name, the volume
        /// and pages, comments and the standard number.
        /// </summary>
        protected override Paragraph GetConferenceProceedingsBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isAuthorEmpty = string.IsNullOrEmpty(source.Author);
            bool isEditorEmpty = string.IsNullOrEmpty(source.Editor);

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isPagesEmpty = string.IsNullOrEmpty(source.Pages);

            // The italic title comes first. InsertFirstYearTitle then adds the bold author or
            // editor and year with a leading space, and no second title.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition, false, true);

            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.EditorPropertyDefinition }, false, false);

            if (!isAuthorEmpty && !isEditorEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            }

            // The place and publisher part ends with ',' when a year follows, so " Paris : Press,"
            // joins the following " 2005.".
            this.InsertCityPublisher(source, sb, par, isYearEmpty);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ConferencePublicationNamePropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, true, false, (!isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Report entry: an author lead with an italic title, then department,
        /// institution, place and publisher, year, pages, report type, comments and standard
        /// number.
        /// </summary>
        protected override Paragraph GetReportBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            // This flag is read from Institution. It decides whether Department ends with ',' so
            // that it runs straight into the institution name.
            bool isDepartmentEmpty = string.IsNullOrEmpty(source.Institution);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isReportTypeEmpty = string.IsNullOrEmpty(source.ReportType);

            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition });

            // Department "Dept" with Institution "Inst" gives " Dept, Inst.". With no Institution
            // the result is " Dept.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.DepartmentPropertyDefinition, false, false, (!isDepartmentEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.InstitutionPropertyDefinition, false, false);

            this.InsertCityPublisher(source, sb, par, isYearEmpty);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false);
            // Pages ("p. 40") end with ',' when a report type follows and with '.' otherwise.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false, (isReportTypeEmpty) ? '.' : ',');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ReportTypePropertyDefinition, false, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

     
            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Web Site entry: a bold author and year, then a plain title and the italic site
        /// name, a literal "[Online]" marker, the version, production company, date, access date,
        /// comments, URL and standard number.
        /// </summary>
        protected override Paragraph GetWebSiteBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isProductionCompanyEmpty = string.IsNullOrEmpty(source.ProductionCompany);

            // addTitle is false here because the title is written plain just below, not italic.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition }, true, false);

            // The title is written plain and ends with '.'. The italic site name then flushes it
            // together with the earlier plain text.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.NameOfWebSitePropertyDefinition, false, true);

            // The space is added only when something precedes the marker. "[Online]" has no
            // trailing punctuation, and the next part brings its own leading space.
            if (par.Children.Count > 0 || sb.Length > 0)
                sb.Append(" ");

            sb.Append("[Online]");

            // Version ends with ',' when a production company or year follows, for example "
            // [Online] 2.0, Company, May 3, 2010.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VersionPropertyDefinition, false, false, (!isProductionCompanyEmpty || !isYearEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');

            this.InsertMonthDateYear(source, sb);
            this.InsertCitedYearAccessed(source, sb);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.URLPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Document From Web Site entry with the same layout as
        /// GetWebSiteBibliographyRecord, without a production company.
        /// </summary>
        protected override Paragraph GetDocumentFromWebSiteBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition }, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.NameOfWebSitePropertyDefinition, false, true);

            if (par.Children.Count > 0 || sb.Length > 0)
                sb.Append(" ");

            sb.Append("[Online]");

            // Version is followed directly by the date, so it ends with ',' exactly when a year
            // exists.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VersionPropertyDefinition, false, false, (isYearEmpty) ? '.' : ',');

            // InsertMonthDateYear writes nothing without a year. InsertCitedYearAccessed likewise
            // writes nothing without an access year.
            this.InsertMonthDateYear(source, sb);
            this.InsertCitedYearAccessed(source, sb);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.URLPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds an Electronic Source entry: the lead element, the medium in brackets, labelled
        /// contributors not used as the lead, then edition and place, the date, the publication
        /// title with volume, comments and standard number.
        /// </summary>
        protected override Paragraph GetElectronicSourceBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();


            bool isAuthorEmpty = string.IsNullOrEmpty(source.Author);
            bool isEditorEmpty = string.IsNullOrEmpty(source.Editor);
            bool isProducerNameEmpty = string.IsNullOrEmpty(source.ProducerName);
            bool isTranslatorEmpty = string.IsNullOrEmpty(source.Translator);

            bool isMediumEmpty = string.IsNullOrEmpty(source.Medium);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isVolumeEmpty = string.IsNullOrEmpty(source.Volume);

            // The lead is the first non-empty value among Author, Editor, ProducerName and
            // Translator. The title is added and italicized.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.EditorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition }, true, true);

            // The medium is written as "[CD]" with no end punctuation.
            if (!isMediumEmpty)
            {
                if (sb.Length > 0 || par.Children.Count > 0)
                    sb.Append(" ");
                sb.Append("[").Append(source.Medium).Append("]");
            }

            // This cascade is a rule shared by several records: a contributor is labelled here
            // only if some earlier role in the lead list is non-empty. That earlier role took the
            // lead slot, so the contributor is not printed twice.
            if (!isAuthorEmpty && !isEditorEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            }
            // ProducerName is added when Author or Editor is present. In that case the producer
            // was not the lead and gets "[prod.] Name.".
            if ((!isAuthorEmpty || !isEditorEmpty) && (!isProducerNameEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition, true, false);
            }
            if ((!isAuthorEmpty || !isEditorEmpty || !isProducerNameEmpty) && (!isTranslatorEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition, true, false);
            }

            // The edition and publication block ends with '.' when no year follows and with ','
            // when the date block will follow.
            this.InsertEditionCiyStateCountryPublisherProductionCompany(source, par, sb, (isYearEmpty) ? '.' : ',');
            this.InsertMonthDateYear(source, sb);

            // The publication title ends with ',' when a volume follows, e.g. " Series, Vol. 4.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PublicationTitlePropertyDefinition, false, false, (!isVolumeEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);


            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds an Art entry: an artist lead with an italic title, then one block for
        /// institution, place, publisher and year, then comments.
        /// </summary>
        protected override Paragraph GetArtBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition });
            // This helper also writes the year. This record has no separate year or date call,
            // unlike the others.
            this.InsertInstitutionCityStateCountryPublisherYear(source, par, sb);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Sound Recording entry: a contributor lead with a plain title, labelled extra
        /// contributors, the italic album title, the medium, place and production company, year,
        /// comments and standard number.
        /// </summary>
        protected override Paragraph GetSoundRecordingBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isArtistEmpty = string.IsNullOrEmpty(source.Artist);
            bool isPerformerEmpty = string.IsNullOrEmpty(source.Performer);
            bool isComposerEmpty = string.IsNullOrEmpty(source.Composer);
            bool isConductorEmpty = string.IsNullOrEmpty(source.Conductor);
            bool isProducerNameEmpty = string.IsNullOrEmpty(source.ProducerName);
            bool isMediumEmpty = string.IsNullOrEmpty(source.Medium);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            // The lead comes from the first non-empty value among Artist, Performer, Composer,
            // Conductor and ProducerName. The title stays plain in sb because italicizeTitle is
            // false.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition }, false, true);

            // The cascade rule again: each role is labelled only if an earlier role in the lead
            // list exists, e.g. " [comps.] Name." after an artist lead.
            if (!isArtistEmpty && !isPerformerEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition, true, false);
            }
            if ((!isArtistEmpty || !isPerformerEmpty) && (!isComposerEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition, true, false);
            }
            if ((!isArtistEmpty || !isPerformerEmpty || !isComposerEmpty) && (!isConductorEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition, true, false);
            }
            if ((!isArtistEmpty || !isPerformerEmpty || !isComposerEmpty || !isConductorEmpty) && (!isProducerNameEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition, true, false);
            }

            // The italic album title flushes the plain title and contributor text into a span of
            // their own.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.AlbumTitlePropertyDefinition, false, true);

            if (!isMediumEmpty)
            {
                if (sb.Length > 0 || par.Children.Count > 0)
                    sb.Append(" ");
                sb.Append("[").Append(source.Medium).Append("]");
            }

            // Uses ProductionCompany in place of Publisher. The part ends with '.' when no year
            // follows and with ',' when one does.
            this.InsertCityProductioncompany(source, sb, par, isYearEmpty);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Builds a Performance entry: a lead with an italic title, the cascaded contributors, a
        /// theater block for theater, place and production company, then the date, comments and
        /// standard number.
        /// </summary>
        protected override Paragraph GetPerformanceBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isWriterEmpty = string.IsNullOrEmpty(source.Writer);
            bool isDirectorEmpty = string.IsNullOrEmpty(source.Director);
            bool isPerformerEmpty = string.IsNullOrEmpty(source.Performer);
            bool isProducerNameEmpty = string.IsNullOrEmpty(source.ProducerName);

            // Writer is first in the lead list, but useWriterPattern is not set, so a lead writer
            // is written as the bare name.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.WriterPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition }, true, true);

            if (!isWriterEmpty && !isDirectorEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition, true, false);
            }
            if ((!isWriterEmpty || !isDirectorEmpty) && (!isPerformerEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition, true, false);
            }
            if ((!isWriterEmpty || !isDirectorEmpty || !isPerformerEmpty) && (!isProducerNameEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition, true, false);
            }

            // This block writes nothing when theater, city and production company are all empty.
            // Its last part ends with ',' before a year.
            this.InsertTheaterCiyStateCountryProductionCompany(source, par, sb);
            this.InsertMonthDateYear(source, sb);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));
            return par;
        }

        /// <summary>
        /// Builds a Film entry: a lead with an italic title, the medium, the cascaded contributors,
        /// then production company, distributor and year with end punctuation chosen by what
        /// follows.
        /// </summary>
        protected override Paragraph GetFilmBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isMediumEmpty = string.IsNullOrEmpty(source.Medium);
            bool isDirectorEmpty = string.IsNullOrEmpty(source.Director);
            bool isWriterEmpty = string.IsNullOrEmpty(source.Writer);
            bool isPerformerEmpty = string.IsNullOrEmpty(source.Performer);
            bool isProducerNameEmpty = string.IsNullOrEmpty(source.ProducerName);
            bool isDistributorEmpty = string.IsNullOrEmpty(source.Distributor);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            // The final true sets useWriterPattern. When Director is empty and Writer leads, the
            // lead reads "Name, [writ.].".
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.WriterPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition }, true, true, true);

            // Unlike the other records, this medium text ends with its own period: "[DVD].".
            if (!isMediumEmpty)
            {
                if (sb.Length > 0 || par.Children.Count > 0)
                    sb.Append(" ");
                sb.Append("[").Append(source.Medium).Append("].");
            }

            if (!isDirectorEmpty && !isWriterEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.WriterPropertyDefinition, true, false);
            }
            if ((!isDirectorEmpty || !isWriterEmpty) && (!isPerformerEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition, true, false);
            }
            if ((!isDirectorEmpty || !isWriterEmpty || !isPerformerEmpty) && (!isProducerNameEmpty))
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition, true, false);
            }

            // The production company ends with '.' when neither distributor nor year follows, with
            // ';' when a distributor follows, and with ',' when only a year follows. For example,
            // Company, Distributor and 2001 give " Company; Distributor, 2001.".
            char enChar = (isDistributorEmpty && isYearEmpty) ? '.' : ((!isDistributorEmpty) ? ';' : ',');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition, false, false, enChar);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.DistributorPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Builds an Interview entry. The layout depends on whether BroadcastTitle and Broadcaster
        /// are present. With either one, the entry is laid out as a broadcast, with a station, the
        /// broadcaster and an italic broadcast title. With both absent, it is laid out as a print
        /// item, with an italic title, editor, translator, compiler and publisher.
        /// </summary>
        protected override Paragraph GetInterviewBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isIntervieweeEmpty = string.IsNullOrEmpty(source.Interviewee);
            bool isBroadcastTitleEmpty = string.IsNullOrEmpty(source.BroadcastTitle);
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isBroadcasterEmpty = string.IsNullOrEmpty(source.Broadcaster);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isPublisherEmpty = string.IsNullOrEmpty(source.Publisher);

            // The interview title is italic only when both the broadcast title and the broadcaster
            // are empty. Otherwise it stays plain and the broadcast title, if any, is the italic
            // part.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition }, (isBroadcastTitleEmpty) ? isBroadcasterEmpty : false);

            // Interviewer is labelled "[interv.] Name." and added only when an interviewee exists
            // to lead the entry.
            if (!isIntervieweeEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.InterviewerPropertyDefinition, true, false);
            }
            if (!isBroadcastTitleEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.BroadcastTitlePropertyDefinition, false, true);
            }
            // Editor, translator and compiler are printed only in the print layout, with both
            // broadcast fields empty.
            if (isBroadcastTitleEmpty && isBroadcasterEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition, true, false);
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CompilerPropertyDefinition, true, false);
            }

            // The station is written only when a city exists and a broadcast field is present.
            // With no city, the station is omitted.
            if (!isCityEmpty)
            {
                if (!isBroadcasterEmpty || !isBroadcastTitleEmpty)
                    this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StationPropertyDefinition, false, false, ',');
                // The city gets a trailing ',' in two cases: the print layout with no publisher,
                // or a broadcast title without a broadcaster. Otherwise it gets no end character,
                // and the " :" below follows it directly.
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, false, false, ((isBroadcastTitleEmpty && isBroadcasterEmpty && isPublisherEmpty) || (!isBroadcastTitleEmpty && isBroadcasterEmpty)) ? ',' : (char?)null);
            }
            else
            {
                // With no city, "s.l." stands in for the place only when a broadcaster, or a
                // publisher in the print layout, will follow the colon.
                if (!isBroadcasterEmpty || (isBroadcastTitleEmpty && !isPublisherEmpty))
                {
                    if (sb.Length > 0 || par.Children.Count > 0)
                        sb.Append(" ");
                    sb.Append("s.l.");
                }
            }

            // The broadcaster, or in the print layout the publisher, comes after " :" and ends
            // with ',' when a year follows, e.g. " Paris : Broadcaster, May 3, 2010.".
            if (!isBroadcasterEmpty)
            {
                sb.Append(" :");
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.BroadcasterPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');
            }
            else if (isBroadcastTitleEmpty && !isPublisherEmpty)
            {
                sb.Append(" :");
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');
            }

            // Writes the full date with '.' at the end, or nothing when Year is empty.
            this.InsertMonthDateYear(source, sb);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Builds a Patent entry: an inventor lead with an italic title, then the italic patent
        /// number, labelled editor and translator, country or region, the date, type and comments.
        /// </summary>
        protected override Paragraph GetPatentBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();

            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.InventorPropertyDefinition });
            // The patent number is a second italic span with a null end character, so no
            // punctuation follows it.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PatentNumberPropertyDefinition, false, true, null);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition, true, false);
            // The country ends with ',' before the date, or with '.' when there is no year. For
            // example, Country "FR" with Year "2001" gives " FR, 2001.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition, false, false, (isYearEmpty) ? '.' : ',');

            this.InsertMonthDateYear(source, sb);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TypePropertyDefinition, true, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, true, false);

            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Builds a Case entry: an author or counsel lead with an italic title, then case numbers,
        /// counsel, place and court, date, reporter and comments.
        /// </summary>
        protected override Paragraph GetCaseBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();
            bool isAuthorEmpty = string.IsNullOrEmpty(source.Author);
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isCourtEmpty = string.IsNullOrEmpty(source.Court);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.CounselPropertyDefinition});

            // CaseNumber always ends with ','. The abbreviated number follows it and ends with
            // '.'.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CaseNumberPropertyDefinition, false, false, ',');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.AbbreviatedCaseNumberPropertyDefinition, false, false);

            // Counsel gets "[counsl.] Name." only when Author is present, because with no author,
            // counsel was the lead.
            if (!isAuthorEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CounselPropertyDefinition, true, false);
            }
            // The city is written with no end character, followed by " :". Without a city but with
            // a court, "s.l. :" fills the place slot.
            if (!isCityEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, false, false, null);
                sb.Append(" :");
            }
            else if (!isCourtEmpty)
            {
                if (sb.Length > 0 || par.Children.Count > 0)
                    sb.Append(" ");
                sb.Append("s.l. :");
            }

            // The court ends with ',' before a year. With a city but no court, " s.n." fills the
            // name slot. For example, City "Rome", no court and Year "1999" give " Rome : s.n.,
            // 1999.".
            if (!isCourtEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CourtPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');
            }
            else if (!isCityEmpty)
            {
                sb.Append(" s.n.");
                if (!isYearEmpty)
                    sb.Append(",");
            }

            this.InsertMonthDateYear(source, sb);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.ReporterPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Builds a Misc entry: a contributor lead with a plain title, edition, cascaded
        /// contributors, the italic publication title, the medium, an optional place, publisher and
        /// date block, then the volume, issue and pages chain, comments and standard number.
        /// </summary>
        protected override Paragraph GetMiscellaneousBibliographyRecord(BibliographicSource source)
        {
            Paragraph par = new Paragraph();
            StringBuilder sb = new StringBuilder();


            bool isAuthorEmpty = string.IsNullOrEmpty(source.Author);
            bool isEditorEmpty = string.IsNullOrEmpty(source.Editor);
            bool isCompilerEmpty = string.IsNullOrEmpty(source.Compiler);
            bool isTranslatorEmpty = string.IsNullOrEmpty(source.Translator);
            bool isMediumEmpty = string.IsNullOrEmpty(source.Medium);
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isStateProvinceEmpty = string.IsNullOrEmpty(source.StateProvince);
            bool isCountryRegionEmpty = string.IsNullOrEmpty(source.CountryRegion);
            bool isPublisherEmpty = string.IsNullOrEmpty(source.Publisher);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isIssueEmpty = string.IsNullOrEmpty(source.Issue);
            bool isPagesEmpty = string.IsNullOrEmpty(source.Pages);

            // The lead comes from Author, Editor, Compiler and Translator in that order. The title
            // stays plain in sb.
            this.InsertFirstYearTitle(source, par, sb, new List<BibliographicReferencePropertyDefinition>() { BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.EditorPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.CompilerPropertyDefinition,
                                                                                                              BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition }, false);
            // The edition has a null end character, so it runs straight into whatever follows.
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditionPropertyDefinition, false, false, null);

            if (!isAuthorEmpty && !isEditorEmpty)
            {
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition, true, false);
            }
            if (!isAuthorEmpty || !isEditorEmpty)
            {
                if (!isCompilerEmpty)
                    this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CompilerPropertyDefinition, true, false);
            }
            if (!isAuthorEmpty || !isEditorEmpty || !isCompilerEmpty)
            {
                if (!isTranslatorEmpty)
                    this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition, true, false);
            }

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PublicationTitlePropertyDefinition, false, true);

            if (!isMediumEmpty)
            {
                if (sb.Length > 0 || par.Children.Count > 0)
                    sb.Append(" ");
                sb.Append("[").Append(source.Medium).Append("].");
            }

            // The whole place, publisher and date block, including the date, is written only when
            // a city or a publisher exists. With neither, the year is never printed.
            if (!isCityEmpty || !isPublisherEmpty)
            {
                if (!isCityEmpty)
                {
                    // The city ends with ',' only when a state or country follows it. The same
                    // rule applies to "s.l." in the else branch.
                    this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, false, false, (!isStateProvinceEmpty || !isCountryRegionEmpty) ? ',' : (char?)null);
                }
                else
                {
                    if (sb.Length > 0 || par.Children.Count > 0)
                        sb.Append(" ");
                    sb.Append("s.l.");
                    if (!isStateProvinceEmpty || !isCountryRegionEmpty)
                        sb.Append(",");
                }

                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StateProvincePropertyDefinition, false, false, (!isCountryRegionEmpty) ? ',' : (char?)null);
                this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition, false, false, null);
                // The colon is always written in this block. When the publisher is empty, " s.n."
                // takes its place, plus ',' if a year follows.
                sb.Append(" :");
                if (!isPublisherEmpty)
                {
                    this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition, false, false, (!isYearEmpty)? ',' : '.');
                }
                else
                {
                    sb.Append(" s.n.");
                    if (!isYearEmpty)
                        sb.Append(",");
                }
                // For example, City "Paris", Publisher "Press" and Year "2001" give " Paris :
                // Press, 2001.".
                this.InsertMonthDateYear(source, sb);
            }

            // Volume, issue and pages form one chain, each ending with ',' when a later member is
            // non-empty. For example, Volume "2" and Pages "5" give " Vol. 2, p. 5.".
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition, true, false, (!isIssueEmpty || !isPagesEmpty) ? ',' : '.');
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.IssuePropertyDefinition, false, false, (!isPagesEmpty) ? ',' : '.');

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition, true, false);

            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition, false, false);
            this.AddSingleProperty(source, par, sb, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition, false, false);

            par.Children.Add(new Span(sb.ToString()));

            return par;
        }

        /// <summary>
        /// Writes "Theater, City, State, Country : Company" with "s.l." and "s.n." standing in for
        /// a missing place or name. It writes nothing when theater, city and production company are
        /// all empty, so a state or country alone is dropped.
        /// </summary>
        private void InsertTheaterCiyStateCountryProductionCompany(BibliographicSource source, Paragraph paragraph, StringBuilder sb)
        {
            bool isTheaterEmpty = string.IsNullOrEmpty(source.Theater);
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isStateProvinceEmpty = string.IsNullOrEmpty(source.StateProvince);
            bool isCountryRegionEmpty = string.IsNullOrEmpty(source.CountryRegion);
            bool isProductionCompanyEmpty = string.IsNullOrEmpty(source.ProductionCompany);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            if (isTheaterEmpty && isCityEmpty && isProductionCompanyEmpty)
                return;

            // The theater always ends with ','. AddSingleProperty writes nothing when the theater
            // is empty.
            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.TheaterPropertyDefinition, false, false, ',');

            if (!isCityEmpty)
            {
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, false, false, (!isStateProvinceEmpty || !isCountryRegionEmpty) ? ',' : (char?)null);
            }
            else
            {
                // Here the separating space before "s.l." depends only on whether a theater was
                // written, not on other text already in sb.
                if (!isTheaterEmpty)
                {
                    sb.Append(" ");
                }
                sb.Append("s.l.");
                if (!isStateProvinceEmpty || !isCountryRegionEmpty)
                    sb.Append(",");
            }

            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.StateProvincePropertyDefinition, false, false, (!isCountryRegionEmpty) ? ',' : (char?)null);
            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition, false, false, null);
            // The colon is always present. A missing production company becomes " s.n." with no
            // trailing comma. A present one ends with ',' before a year and with '.' otherwise.
            sb.Append(" :");
            if (isProductionCompanyEmpty)
                sb.Append(" s.n.");
            else
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');
        }

        /// <summary>
        /// Same as InsertCityPublisher but reads ProductionCompany. For example, City "Oslo" and
        /// Company "Label" give " Oslo : Label," when dotAtEnd is false and " Oslo : Label." when
        /// it is true.
        /// </summary>
        private void InsertCityProductioncompany(BibliographicSource source, StringBuilder sb, Paragraph paragraph, bool dotAtEnd = false)
        {
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isPublisherEmpty = string.IsNullOrEmpty(source.ProductionCompany);

            // Nothing is written, not even a separator, when both parts are empty.
            if (isCityEmpty && isPublisherEmpty)
                return;

            if (sb.Length > 0 || paragraph.Children.Count > 0)
                sb.Append(" ");

            bool atLeastOnePartIsAppended = false;

            // A missing city becomes "s.l.". Since this branch runs only when a company exists,
            // "City : " or "s.l. : " is always written.
            if (!isCityEmpty)
            {
                sb.Append(source.City);
                atLeastOnePartIsAppended = true;
            }
            else if (!isPublisherEmpty)
            {
                sb.Append("s.l.");
                atLeastOnePartIsAppended = true;
            }

            if (atLeastOnePartIsAppended)
                sb.Append(" : ");

            // This flag records whether the end period is still needed. It is cleared when "s.n."
            // was written, because that text already ends with a period.
            bool atLeastOnePartIsAppended1 = true;
            if (!isPublisherEmpty)
            {
                sb.Append(source.ProductionCompany);
                atLeastOnePartIsAppended = true;
            }
            else if (!isCityEmpty)
            {
                sb.Append("s.n.");
                atLeastOnePartIsAppended = true;
                atLeastOnePartIsAppended1 = false;
            }

            // dotAtEnd false always appends ',', even after "s.n.", giving "Oslo : s.n.,", so that
            // the caller's year can follow.
            if (dotAtEnd)
            {
                if (atLeastOnePartIsAppended1)
                    sb.Append(".");
            }
            else
                sb.Append(",");
        }

        /// <summary>
        /// Writes "Institution, City, State, Country : Publisher, Year." for Art records. Missing
        /// parts become "s.l." or "s.n.". The helper returns early when institution, city and
        /// publisher are all empty, and then the year is not written either.
        /// </summary>
        private void InsertInstitutionCityStateCountryPublisherYear(BibliographicSource source, Paragraph paragraph, StringBuilder sb)
        {
            bool isInstitutionEmpty = string.IsNullOrEmpty(source.Institution);
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isStateProvinceEmpty = string.IsNullOrEmpty(source.StateProvince);
            bool isCountryRegionEmpty = string.IsNullOrEmpty(source.CountryRegion);
            bool isPublisherEmpty = string.IsNullOrEmpty(source.Publisher);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);

            if (isInstitutionEmpty && isCityEmpty && isPublisherEmpty)
                return;

            // The institution always ends with ','. The space before "s.l." in the else branch
            // depends only on whether an institution was written.
            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.InstitutionPropertyDefinition, false, false, ',');
            if (!isCityEmpty)
            {
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, false, false, (!isStateProvinceEmpty || !isCountryRegionEmpty) ? ',' : (char?)null);
            }
            else
            {
                if (!isInstitutionEmpty)
                    sb.Append(" ");
                sb.Append("s.l.");
                if (!isStateProvinceEmpty || !isCountryRegionEmpty)
                    sb.Append(",");
            }

            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.StateProvincePropertyDefinition, false, false, (!isCountryRegionEmpty) ? ',' : (char?)null);
            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition, false, false, null);
            sb.Append(" :");
            // " s.n." is used only when both the publisher and the year are empty. With a year but
            // no publisher, nothing follows the colon except the year, e.g. " Museum, Oslo :
            // 1900.".
            if (isPublisherEmpty && isYearEmpty)
                sb.Append(" s.n.");
            else
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition, false, false, (!isYearEmpty) ? ',' : '.');

            // The year closes the block with '.'.
            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.YearPropertyDefinition, false, false);
        }

        /// <summary>
        /// Writes the edition, place, publisher and production company part of an Electronic Source
        /// entry. characterAtEnd is ',' when a date follows and '.' otherwise. The helper returns
        /// early when city, publisher and production company are all empty, so an edition or state
        /// alone is dropped.
        /// </summary>
        private void InsertEditionCiyStateCountryPublisherProductionCompany(BibliographicSource source, Paragraph paragraph, StringBuilder sb, char characterAtEnd)
        {
            bool isEditionEmpty = string.IsNullOrEmpty(source.Edition);
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isStateProvinceEmpty = string.IsNullOrEmpty(source.StateProvince);
            bool isCountryRegionEmpty = string.IsNullOrEmpty(source.CountryRegion);
            bool isPublisherEmpty = string.IsNullOrEmpty(source.Publisher);
            bool isProductionCompanyEmpty = string.IsNullOrEmpty(source.ProductionCompany);

            if (isCityEmpty && isPublisherEmpty && isProductionCompanyEmpty)
                return;

            // The edition is written only together with a city, and ends with ','. Without a city
            // it is not written anywhere in the record.
            if (!isEditionEmpty && !isCityEmpty)
            {
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.EditionPropertyDefinition, false, false, ',');
            }
            if (!isCityEmpty)
            {
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.CityPropertyDefinition, false, false, (!isStateProvinceEmpty || !isCountryRegionEmpty) ? ',' : (char?)null);
            }
            else
            {
                sb.Append("s.l.");
                if (!isStateProvinceEmpty || !isCountryRegionEmpty)
                    sb.Append(",");
            }

            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.StateProvincePropertyDefinition, false, false, (!isCountryRegionEmpty) ? ',' : (char?)null);
            this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition, false, false, null);
            sb.Append(" :");

            // With no publisher or production company, " s.n." is written, and a trailing ',' is
            // added only when a date follows, since "s.n." already ends with a period.
            if (isPublisherEmpty && isProductionCompanyEmpty)
            {
                sb.Append(" s.n.");
                if(characterAtEnd == ',')
                    sb.Append(characterAtEnd);
            }
            else
            {
                // With both names present the publisher ends with ',', e.g. " Paris : Press,
                // Company,", when a date follows.
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition, false, false, (!isProductionCompanyEmpty) ? ',' : characterAtEnd);
                this.AddSingleProperty(source, paragraph, sb, BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition, false, false, characterAtEnd);
            }
        }
        /// <summary>
        /// Writes the access date as " [Cited: May 3, 2010.]". Nothing is written without an access
        /// year, and a day is dropped when the month is missing.
        /// </summary>
        private void InsertCitedYearAccessed(BibliographicSource source, StringBuilder sb)
        {
            bool isYearAccessedEmpty = string.IsNullOrEmpty(source.YearAccessed);
            bool isMonthAccessedEmpty = string.IsNullOrEmpty(source.MonthAccessed);
            bool isDayAccessedEmpty = string.IsNullOrEmpty(source.DayAccessed);

            if (isYearAccessedEmpty)
                return;

            sb.Append(" ");
            sb.Append("[Cited: ");
            // The day and its comma are nested inside the month check, so a day is only printed
            // after a month.
            if (!isMonthAccessedEmpty)
            {
                sb.Append(source.MonthAccessed).Append(" ");
                if (!isDayAccessedEmpty)
                    sb.Append(source.DayAccessed).Append(", ");
            }

            sb.Append(source.YearAccessed).Append(".]");
        }

        /// <summary>
        /// Writes " Month Day, Year" plus characterAtEnd, e.g. " May 3, 2010." or " 2010,". Nothing
        /// is written when Year is empty, even if month or day exist. The leading space is
        /// unconditional.
        /// </summary>
        private void InsertMonthDateYear(BibliographicSource source, StringBuilder sb, char characterAtEnd = '.')
        {
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isMonthEmpty = string.IsNullOrEmpty(source.Month);
            bool isDayEmpty = string.IsNullOrEmpty(source.Day);

            if (isYearEmpty)
                return;

            sb.Append(" ");
            // As in InsertCitedYearAccessed, the day is printed only when a month precedes it.
            if (!isMonthEmpty)
            {
                sb.Append(source.Month).Append(" ");
                if (!isDayEmpty)
                    sb.Append(source.Day).Append(", ");
            }

            sb.Append(source.Year).Append(characterAtEnd);
        }

        /// <summary>
        /// Appends one property to the entry. A non-empty value gets a separating space, then
        /// either plain text in sb, optionally wrapped by its FieldPatterns label, or its own
        /// italic span. endChar follows the value unless it is null. The default '.' ends a
        /// sentence.
        /// </summary>
        private void AddSingleProperty(BibliographicSource source, Paragraph paragraph, StringBuilder sb, BibliographicReferencePropertyDefinition propDef, bool usePattern, bool italicize, char? endChar = '.')
        {
            object obj = source.GetPropertyValue(propDef);

            // A null value returns before anything is written. An empty string is also skipped, by
            // the check below.
            if (obj == null)
            {
                return;
            }

            string propertyValue = obj.ToString();
            bool isEmpty = string.IsNullOrEmpty(propertyValue);
            if (!isEmpty)
            {
                // The space goes into sb even in the italic branch, so it ends up at the end of
                // the flushed plain span rather than inside the italic one.
                if (paragraph.Children.Count > 0 || sb.Length > 0)
                    sb.Append(" ");
                if (!italicize)
                {
                    // usePattern applies only in this plain branch. Italic values are never
                    // labelled.
                    if (usePattern)
                        sb.Append(this.GetPropertyWithPatternIfPossible(propDef.Name, propertyValue));
                    else
                        sb.Append(propertyValue);
                    // For example, Pages "12-15" with usePattern and endChar ',' give " p.
                    // 12-15,".
                    if (endChar != null)
                        sb.Append(endChar);
                }
                else
                {
                    // Flushing sb first keeps the pending plain text ahead of the italic span. If
                    // sb holds only the separating space, that space becomes a span by itself.
                    if (sb.Length > 0)
                    {
                        paragraph.Children.Add(new Span(sb.ToString()));
                        sb.Clear();
                    }
                    string val = propertyValue;
                    // The end character sits inside the italic span, so "Title." is italic
                    // including its period.
                    if (endChar != null)
                        val = val + endChar;
                    Span span = new Span(val);
                    span.FontStyle = Telerik.WinControls.RichTextEditor.UI.FontStyles.Italic;
                    paragraph.Children.Add(span);
                }
            }
        }

        /// <summary>
        /// Formats propertyValue with the FieldPatterns entry keyed by propertyName, or returns it
        /// unchanged when no entry exists.
        /// </summary>
        private string GetPropertyWithPatternIfPossible(string propertyName, string propertyValue)
        {
            string value;
            if (!FieldPatterns.TryGetValue(propertyName, out value))
            {
                return propertyValue;
            }

            // The value is passed as an argument, not as the format, so braces inside it are not
            // interpreted. "Pages" with "12" gives "p. 12".
            string output = string.Format(value, propertyValue);

            return output;
        }

        /// <summary>
        /// Starts a bibliography record. It writes a bold span with the first non-empty lead value
        /// and the year, then optionally the title. The title is italic in its own span, or left in
        /// sb as plain text when italicizeTitle is false. Callers that pass addTitle false print
        /// the title themselves, and useWriterPattern selects the "Writer2" label.
        /// </summary>
        private void InsertFirstYearTitle(BibliographicSource source, Paragraph paragraph, StringBuilder sb, List<BibliographicReferencePropertyDefinition> firstPart, bool italicizeTitle = true, bool addTitle = true, bool useWriterPattern = false)
        {
            string firstPartExisting = string.Empty;
            string firstPartExistingName = string.Empty;
            // List order is priority, as in GetCitationForSource. The winning property's Name is
            // kept because it selects the label key below.
            foreach (var prop in firstPart)
            {
                string firstPartValue = source.GetPropertyValue(prop) == null ? "" : source.GetPropertyValue(prop).ToString();
                if (!string.IsNullOrEmpty(firstPartValue))
                {
                    firstPartExisting = firstPartValue;
                    firstPartExistingName = prop.Name;
                    break;
                }
            }
            bool firstPartIsEmpty = string.IsNullOrEmpty(firstPartExisting);
            bool isYearEmpty = string.IsNullOrEmpty(source.Year);
            bool isTitleEmpty = string.IsNullOrEmpty(source.Title);

            bool insertedValue = false;

            // The space before the lead depends only on whether the paragraph already has spans,
            // such as an italic title added first by the journal record. The space is part of the
            // bold span.
            if (!firstPartIsEmpty)
            {
                if (paragraph.Children.Count > 0)
                    sb.Append(" ");
                // The name is compared with the literal "Writer", so the "Writer2" key is used
                // only when that definition's Name is exactly "Writer". Otherwise Name plus "1" is
                // used. For example, Editor "Name" gives "Name, [ed.].", and Author gives the bare
                // "Name.".
                if (firstPartExistingName == "Writer" && useWriterPattern)
                    sb.Append(this.GetPropertyWithPatternIfPossible(firstPartExistingName + "2", firstPartExisting)).Append(".");
                else
                    sb.Append(this.GetPropertyWithPatternIfPossible(firstPartExistingName + "1", firstPartExisting)).Append(".");
                insertedValue = true;
            }

            // The year follows the lead after a space, or starts the bold text alone, e.g. "Name.
            // 2001." or "2001.".
            if (!isYearEmpty)
            {
                if (insertedValue)
                {
                    sb.Append(" ");
                }

                sb.Append(source.Year).Append(".");
                insertedValue = true;
            }

            // The bold span is created only when a lead or year was written. Clearing sb
            // afterwards keeps the bold text out of later plain spans.
            if (insertedValue)
            {
                Span span = new Span(sb.ToString());
                span.FontWeight = Telerik.WinControls.RichTextEditor.UI.FontWeights.Bold;
                paragraph.Children.Add(span);
                sb.Clear();
            }

            // The title is preceded by a space only when bold text came before it. Otherwise it
            // starts at the beginning of sb.
            if (addTitle && !isTitleEmpty)
            {
                if (insertedValue)
                {
                    sb.Append(" ");
                }

                sb.Append(source.Title).Append(".");
                // When italicizeTitle is false, " Title." stays in sb, and the next helper joins
                // it in the same plain span.
                if (italicizeTitle)
                {
                    Span span = new Span(sb.ToString());
                    span.FontStyle = Telerik.WinControls.RichTextEditor.UI.FontStyles.Italic;
                    paragraph.Children.Add(span);
                    sb.Clear();
                }
            }
        }

        /// <summary>
        /// Writes "City : Publisher", using "s.l." for a missing city and "s.n." for a missing
        /// publisher, then an end mark chosen by dotAtEnd. Nothing at all is written when both are
        /// empty.
        /// </summary>
        private void InsertCityPublisher(BibliographicSource source, StringBuilder sb, Paragraph paragraph, bool dotAtEnd = false)
        {
            bool isCityEmpty = string.IsNullOrEmpty(source.City);
            bool isPublisherEmpty = string.IsNullOrEmpty(source.Publisher);

            // The early return also skips the end mark. Callers that chose ',' because a year
            // follows rely on the year writing its own leading space.
            if (isCityEmpty && isPublisherEmpty)
                return;

            // Separates the block from earlier text in sb or from earlier spans.
            if (sb.Length > 0 || paragraph.Children.Count > 0)
                sb.Append(" ");

            bool atLeastOnePartIsAppended = false;

            // "s.l." is written only when a publisher exists, because the early return already
            // handled the case with both parts empty.
            if (!isCityEmpty)
            {
                sb.Append(source.City);
                atLeastOnePartIsAppended = true;
            }
            else if (!isPublisherEmpty)
            {
                sb.Append("s.l.");
                atLeastOnePartIsAppended = true;
            }

            // This flag is always true at this point, so the " : " separator is always written.
            if (atLeastOnePartIsAppended)
                sb.Append(" : ");

            // This flag means a closing period is still needed. It is false only after "s.n.",
            // which already ends with a period, so dotAtEnd never produces "s.n..".
            bool atLeastOnePartIsAppended1 = true;
            if (!isPublisherEmpty)
            {
                sb.Append(source.Publisher);
                atLeastOnePartIsAppended = true;
            }
            else if (!isCityEmpty)
            {
                sb.Append("s.n.");
                atLeastOnePartIsAppended = true;
                atLeastOnePartIsAppended1 = false;
            }

            // With dotAtEnd false the comma is added even after "s.n.". For example, City "Paris"
            // with no publisher gives " Paris : s.n.," ahead of a year.
            if (dotAtEnd)
            {
                if (atLeastOnePartIsAppended1)
                    sb.Append(".");
            }
            else
                sb.Append(",");
        }

        /// <summary>
        /// Writes two properties as one sentence, each through its FieldPatterns label if one
        /// exists, joined by ", " and closed with '.'. It writes nothing when both are empty, and
        /// with only the second one present the output is " Reprint.".
        /// </summary>
        private void InsertFirstComaSecond(BibliographicSource source, StringBuilder sb, Paragraph paragraph, BibliographicReferencePropertyDefinition firstPropDef, BibliographicReferencePropertyDefinition secondPropDef)
        {
            string firstPartValue = source.GetPropertyValue(firstPropDef) == null ? "" : source.GetPropertyValue(firstPropDef).ToString();
            string secondPartValue = source.GetPropertyValue(secondPropDef) == null ? "" : source.GetPropertyValue(secondPropDef).ToString();

            bool firstPartIsEmpty = string.IsNullOrEmpty(firstPartValue);
            bool secondPartIsEmpty = string.IsNullOrEmpty(secondPartValue);

            // Null property values are turned into empty strings above, so null and empty are
            // treated the same way.
            if (firstPartIsEmpty && secondPartIsEmpty)
                return;

            if (paragraph.Children.Count > 0 || sb.Length > 0)
                sb.Append(" ");

            bool atLeastOnePartIsAppended = false;

            if (!firstPartIsEmpty)
            {
                sb.Append(this.GetPropertyWithPatternIfPossible(firstPropDef.Name, firstPartValue));
                atLeastOnePartIsAppended = true;
            }

            // The comma is added only between two present values, so a lone first value gives "
            // Vol. 2." with no comma.
            if (atLeastOnePartIsAppended && !secondPartIsEmpty)
                sb.Append(", ");

            if (!secondPartIsEmpty)
                sb.Append(this.GetPropertyWithPatternIfPossible(secondPropDef.Name, secondPartValue));

            // The closing period is unconditional whenever either value was written.
            sb.Append(".");
        }
    }
}
