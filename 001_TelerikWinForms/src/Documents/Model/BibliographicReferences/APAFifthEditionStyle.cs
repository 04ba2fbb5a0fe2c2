using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
    /// <summary>
    /// The APA (fifth edition) style: citations "(Author, Year)"; records "Author. (Year). Title.
    /// Container, Volume(Issue), Pages. City: Publisher. Retrieved from URL", the title in italics
    /// when the work stands alone.
    /// </summary>
    public class APAFifthEditionStyle : BibliographicReferenceStyleBase
    {
        public APAFifthEditionStyle()
        {
            foreach (BibliographicSourceType type in this.RequiredFields.Keys.ToList())
            {
                this.RequiredFields[type].Add(BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
                this.RequiredFields[type].Add(BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
                this.RequiredFields[type].Add(BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            }

            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.Book].Add(BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.JournalNamePropertyDefinition);
            this.RequiredFields[BibliographicSourceType.JournalArticle].Add(BibliographicReferencePropertyDefinitions.PagesPropertyDefinition);
            this.RequiredFields[BibliographicSourceType.InternetSite].Add(BibliographicReferencePropertyDefinitions.URLPropertyDefinition);
        }

        public override string Key
        {
            get { return "APA"; }
        }

        public override string Name
        {
            get { return "APA Fifth Edition"; }
        }

        private static string Citation(BibliographicSource source, string firstPart)
        {
            string first = !string.IsNullOrEmpty(firstPart) ? firstPart : source.Title;
            string year = string.IsNullOrEmpty(source.Year) ? "n.d." : source.Year;
            return "(" + (string.IsNullOrEmpty(first) ? year : first + ", " + year) + ")";
        }

        /// <summary>A record: first part, year, title (in italics when the work stands alone), then the rest in order.</summary>
        private static Paragraph Record(BibliographicSource source, string firstPart, bool italicTitle, string container, params string[] rest)
        {
            Paragraph paragraph = new Paragraph();
            StringBuilder head = new StringBuilder();
            if (!string.IsNullOrEmpty(firstPart))
            {
                head.Append(firstPart.TrimEnd('.')).Append(". ");
            }

            head.Append("(").Append(string.IsNullOrEmpty(source.Year) ? "n.d." : source.Year).Append("). ");
            paragraph.Inlines.Add(new Span(head.ToString()));
            if (!string.IsNullOrEmpty(source.Title))
            {
                Span title = new Span(source.Title.TrimEnd('.') + ".");
                if (italicTitle)
                {
                    title.FontStyle = Telerik.WinControls.RichTextEditor.UI.FontStyles.Italic;
                }

                paragraph.Inlines.Add(title);
            }

            StringBuilder tail = new StringBuilder();
            if (!string.IsNullOrEmpty(container))
            {
                tail.Append(" ").Append(container).Append(".");
            }

            foreach (string part in rest.Where(p => !string.IsNullOrEmpty(p)))
            {
                tail.Append(" ").Append(part.TrimEnd('.')).Append(".");
            }

            if (!string.IsNullOrEmpty(source.URL))
            {
                tail.Append(" Retrieved from ").Append(source.URL);
            }

            if (tail.Length > 0)
            {
                paragraph.Inlines.Add(new Span(tail.ToString()));
            }

            return paragraph;
        }

        private static string Place(BibliographicSource source)
        {
            if (string.IsNullOrEmpty(source.City))
            {
                return source.Publisher;
            }

            return string.IsNullOrEmpty(source.Publisher) ? source.City : source.City + ": " + source.Publisher;
        }

        private static string Periodical(string name, BibliographicSource source)
        {
            StringBuilder text = new StringBuilder(name ?? string.Empty);
            if (!string.IsNullOrEmpty(source.Volume))
            {
                text.Append(", ").Append(source.Volume);
                if (!string.IsNullOrEmpty(source.Issue))
                {
                    text.Append("(").Append(source.Issue).Append(")");
                }
            }

            if (!string.IsNullOrEmpty(source.Pages))
            {
                text.Append(", ").Append(source.Pages);
            }

            return text.ToString().TrimStart(',', ' ');
        }

        private static string Either(string first, string second)
        {
            return !string.IsNullOrEmpty(first) ? first : second;
        }

        protected override string GetBookCitation(BibliographicSource source) { return Citation(source, Either(source.Author, source.Editor)); }
        protected override string GetBookSectionCitation(BibliographicSource source) { return Citation(source, source.Author); }
        protected override string GetJournalArticleCitation(BibliographicSource source) { return Citation(source, source.Author); }
        protected override string GetArticleInAPeriodicalCitation(BibliographicSource source) { return Citation(source, source.Author); }
        protected override string GetConferenceProceedingsCitation(BibliographicSource source) { return Citation(source, source.Author); }
        protected override string GetReportCitation(BibliographicSource source) { return Citation(source, Either(source.Author, source.Institution)); }
        protected override string GetWebSiteCitation(BibliographicSource source) { return Citation(source, Either(source.Author, source.NameOfWebSite)); }
        protected override string GetDocumentFromWebSiteCitation(BibliographicSource source) { return Citation(source, Either(source.Author, source.NameOfWebSite)); }
        protected override string GetElectronicSourceCitation(BibliographicSource source) { return Citation(source, source.Author); }
        protected override string GetArtCitation(BibliographicSource source) { return Citation(source, Either(source.Artist, source.Author)); }
        protected override string GetSoundRecordingCitation(BibliographicSource source) { return Citation(source, Either(source.Composer, source.Performer)); }
        protected override string GetPerformanceCitation(BibliographicSource source) { return Citation(source, Either(source.Writer, source.Performer)); }
        protected override string GetFilmCitation(BibliographicSource source) { return Citation(source, Either(source.Director, source.ProducerName)); }
        protected override string GetInterviewCitation(BibliographicSource source) { return Citation(source, Either(source.Interviewee, source.Interviewer)); }
        protected override string GetPatentCitation(BibliographicSource source) { return Citation(source, Either(source.Inventor, source.Author)); }
        protected override string GetCaseCitation(BibliographicSource source) { return Citation(source, source.Title); }
        protected override string GetMiscellaneousCitation(BibliographicSource source) { return Citation(source, source.Author); }

        protected override Paragraph GetBookBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Author, source.Editor), true, null, string.IsNullOrEmpty(source.Edition) ? null : "(" + source.Edition + " ed.)", Place(source));
        }

        protected override Paragraph GetBookSectionBibliographyRecord(BibliographicSource source)
        {
            string container = "In " + Either(source.BookAuthor, source.Editor) + ", " + source.BookTitle + (string.IsNullOrEmpty(source.Pages) ? string.Empty : " (pp. " + source.Pages + ")");
            return Record(source, source.Author, false, container, Place(source));
        }

        protected override Paragraph GetJournalArticleBibliographyRecord(BibliographicSource source)
        {
            return Record(source, source.Author, false, Periodical(source.JournalName, source));
        }

        protected override Paragraph GetArticleInAPeriodicalBibliographyRecord(BibliographicSource source)
        {
            return Record(source, source.Author, false, Periodical(source.PeriodicalTitle, source));
        }

        protected override Paragraph GetConferenceProceedingsBibliographyRecord(BibliographicSource source)
        {
            return Record(source, source.Author, false, source.ConferencePublicationName, source.Pages, Place(source));
        }

        protected override Paragraph GetReportBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Author, source.Institution), true, null, source.ReportType, Place(source));
        }

        protected override Paragraph GetWebSiteBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Author, source.NameOfWebSite), false, null);
        }

        protected override Paragraph GetDocumentFromWebSiteBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Author, source.NameOfWebSite), false, source.NameOfWebSite);
        }

        protected override Paragraph GetElectronicSourceBibliographyRecord(BibliographicSource source)
        {
            return Record(source, source.Author, true, null, source.Medium, Place(source));
        }

        protected override Paragraph GetArtBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Artist, source.Author), true, null, source.Medium, source.Institution);
        }

        protected override Paragraph GetSoundRecordingBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Composer, source.Performer), true, source.AlbumTitle, source.ProductionCompany);
        }

        protected override Paragraph GetPerformanceBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Writer, source.Performer), true, null, source.Theater, source.City);
        }

        protected override Paragraph GetFilmBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Director, source.ProducerName), true, null, source.ProductionCompany);
        }

        protected override Paragraph GetInterviewBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Interviewee, source.Interviewer), false, source.BroadcastTitle, source.Broadcaster);
        }

        protected override Paragraph GetPatentBibliographyRecord(BibliographicSource source)
        {
            return Record(source, Either(source.Inventor, source.Author), true, null, source.CountryRegion, source.PatentNumber);
        }

        protected override Paragraph GetCaseBibliographyRecord(BibliographicSource source)
        {
            return Record(source, null, true, null, source.CaseNumber, source.Court, source.Reporter);
        }

        protected override Paragraph GetMiscellaneousBibliographyRecord(BibliographicSource source)
        {
            return Record(source, source.Author, true, source.PublicationTitle, Place(source));
        }
    }
}
