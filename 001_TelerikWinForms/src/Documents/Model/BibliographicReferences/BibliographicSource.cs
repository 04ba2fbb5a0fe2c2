/*
 * Holds the data of one bibliographic source: a tag name, a source type and a fixed set of
 * string-valued properties, each wrapped in a BibliographicReferenceProperty object created in the
 * constructor. Those objects are reachable two ways: through the typed fields behind the public
 * string properties, and through the properties dictionary keyed by
 * BibliographicReferencePropertyDefinition, which GetPropertyValue and SetPropertyValue use. The
 * dictionary is filled through RegisterProperty while the property objects are created, so it must
 * exist before the first one is built. The copy constructor uses both paths: it builds a fresh set
 * of properties, then copies values across by definition.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
    /// <summary>
    /// A source that citations and the bibliography refer to by its tag name: its type and one text value per
    /// bibliographic property (author, title, year ...), each held by a BibliographicReferenceProperty.
    /// </summary>
    public class BibliographicSource
    {
        /// <summary>
        /// Created by a field initializer, which runs before any constructor body, so it is empty
        /// and ready when the first property object registers itself. Keys are definitions, so
        /// lookups depend on how BibliographicReferencePropertyDefinition compares for equality.
        /// RegisterProperty is the only method here that adds to it.
        /// </summary>
        private readonly Dictionary<BibliographicReferencePropertyDefinition, BibliographicReferenceProperty> properties =
            new Dictionary<BibliographicReferencePropertyDefinition, BibliographicReferenceProperty>();

        /// <summary>
        /// Each typed field is readonly and assigned once in the tag-name constructor, so a source
        /// keeps the same property objects for its whole life. The public setters change the value
        /// held inside them, never the objects themselves. Being internal, the fields let code
        /// elsewhere in the assembly reach the wrapper object itself, not just its string.
        /// </summary>
        internal readonly BibliographicReferenceProperty<string> authorProperty;
        internal readonly BibliographicReferenceProperty<string> titleProperty;
        internal readonly BibliographicReferenceProperty<string> yearProperty;
        internal readonly BibliographicReferenceProperty<string> cityProperty;
        internal readonly BibliographicReferenceProperty<string> stateProvinceProperty;
        internal readonly BibliographicReferenceProperty<string> countryRegionProperty;
        internal readonly BibliographicReferenceProperty<string> publisherProperty;
        internal readonly BibliographicReferenceProperty<string> editorProperty;
        internal readonly BibliographicReferenceProperty<string> volumeProperty;
        internal readonly BibliographicReferenceProperty<string> numberOfVolumesProperty;
        internal readonly BibliographicReferenceProperty<string> translatorProperty;
        internal readonly BibliographicReferenceProperty<string> shortTitleProperty;
        internal readonly BibliographicReferenceProperty<string> standardNumberProperty;
        internal readonly BibliographicReferenceProperty<string> pagesProperty;
        internal readonly BibliographicReferenceProperty<string> editionProperty;
        internal readonly BibliographicReferenceProperty<string> commentsProperty;
        internal readonly BibliographicReferenceProperty<string> mediumProperty;
        internal readonly BibliographicReferenceProperty<string> yearAccessedProperty;
        internal readonly BibliographicReferenceProperty<string> monthAccessedProperty;
        internal readonly BibliographicReferenceProperty<string> dayAccessedProperty;
        internal readonly BibliographicReferenceProperty<string> urlProperty;
        internal readonly BibliographicReferenceProperty<string> doiProperty;
        internal readonly BibliographicReferenceProperty<string> bookAuthorProperty;
        internal readonly BibliographicReferenceProperty<string> bookTitleProperty;
        internal readonly BibliographicReferenceProperty<string> chapterNumberProperty;
        internal readonly BibliographicReferenceProperty<string> journalNameProperty;
        internal readonly BibliographicReferenceProperty<string> monthProperty;
        internal readonly BibliographicReferenceProperty<string> dayProperty;
        internal readonly BibliographicReferenceProperty<string> issueProperty;
        internal readonly BibliographicReferenceProperty<string> periodicalTitleProperty;
        internal readonly BibliographicReferenceProperty<string> conferencePublicationNameProperty;
        internal readonly BibliographicReferenceProperty<string> departmentProperty;
        internal readonly BibliographicReferenceProperty<string> institutionProperty;
        internal readonly BibliographicReferenceProperty<string> reportTypeProperty;
        internal readonly BibliographicReferenceProperty<string> nameOfWebSiteProperty;
        internal readonly BibliographicReferenceProperty<string> producerNameProperty;
        internal readonly BibliographicReferenceProperty<string> productionCompanyProperty;
        internal readonly BibliographicReferenceProperty<string> versionProperty;
        internal readonly BibliographicReferenceProperty<string> publicationTitleProperty;
        internal readonly BibliographicReferenceProperty<string> artistProperty;
        internal readonly BibliographicReferenceProperty<string> composerProperty;
        internal readonly BibliographicReferenceProperty<string> conductorProperty;
        internal readonly BibliographicReferenceProperty<string> performerProperty;
        internal readonly BibliographicReferenceProperty<string> albumTitleProperty;
        internal readonly BibliographicReferenceProperty<string> recordingNumberProperty;
        internal readonly BibliographicReferenceProperty<string> writerProperty;
        internal readonly BibliographicReferenceProperty<string> directorProperty;
        internal readonly BibliographicReferenceProperty<string> theaterProperty;
        internal readonly BibliographicReferenceProperty<string> distributorProperty;
        internal readonly BibliographicReferenceProperty<string> intervieweeProperty;
        internal readonly BibliographicReferenceProperty<string> broadcastTitleProperty;
        internal readonly BibliographicReferenceProperty<string> interviewerProperty;
        internal readonly BibliographicReferenceProperty<string> broadcasterProperty;
        internal readonly BibliographicReferenceProperty<string> stationProperty;
        internal readonly BibliographicReferenceProperty<string> inventorProperty;
        internal readonly BibliographicReferenceProperty<string> compilerProperty;
        internal readonly BibliographicReferenceProperty<string> typeProperty;
        internal readonly BibliographicReferenceProperty<string> patentNumberProperty;
        internal readonly BibliographicReferenceProperty<string> caseNumberProperty;
        internal readonly BibliographicReferenceProperty<string> reporterProperty;
        internal readonly BibliographicReferenceProperty<string> courtProperty;
        internal readonly BibliographicReferenceProperty<string> counselProperty;
        internal readonly BibliographicReferenceProperty<string> abbreviatedCaseNumberProperty;

        /// <summary>
        /// Chains to the tag-name constructor with an empty tag, so a source built this way still
        /// gets its full set of properties; only the tag is left to be set later through TagName.
        /// </summary>
        public BibliographicSource()
            : this(string.Empty)
        {
        }

        /// <summary>
        /// Every other constructor ends up here, so this is the single place the property objects
        /// are created.
        /// </summary>
        public BibliographicSource(string tagName)
        {
            // The tag is stored before the properties are created. Nothing here checks it, so null
            // or a tag another source already uses is accepted as is.
            this.TagName = tagName;
            // Each property registers itself with this source (BibliographicReferenceProperty's constructor).
            this.authorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.AuthorPropertyDefinition);
            this.titleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.TitlePropertyDefinition);
            this.yearProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.YearPropertyDefinition);
            this.cityProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CityPropertyDefinition);
            this.stateProvinceProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.StateProvincePropertyDefinition);
            this.countryRegionProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CountryRegionPropertyDefinition);
            this.publisherProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.PublisherPropertyDefinition);
            this.editorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.EditorPropertyDefinition);
            this.volumeProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.VolumePropertyDefinition);
            this.numberOfVolumesProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.NumberOfVolumesPropertyDefinition);
            this.translatorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.TranslatorPropertyDefinition);
            this.shortTitleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ShortTitlePropertyDefinition);
            this.standardNumberProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.StandardNumberPropertyDefinition);
            this.pagesProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.PagesPropertyDefinition);
            this.editionProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.EditionPropertyDefinition);
            this.commentsProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CommentsPropertyDefinition);
            this.mediumProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.MediumPropertyDefinition);
            this.yearAccessedProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.YearAccessedPropertyDefinition);
            this.monthAccessedProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.MonthAccessedPropertyDefinition);
            this.dayAccessedProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.DayAccessedPropertyDefinition);
            this.urlProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.URLPropertyDefinition);
            this.doiProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.DOIPropertyDefinition);
            this.bookAuthorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.BookAuthorPropertyDefinition);
            this.bookTitleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.BookTitlePropertyDefinition);
            this.chapterNumberProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ChapterNumberPropertyDefinition);
            this.journalNameProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.JournalNamePropertyDefinition);
            this.monthProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.MonthPropertyDefinition);
            this.dayProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.DayPropertyDefinition);
            this.issueProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.IssuePropertyDefinition);
            this.periodicalTitleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.PeriodicalTitlePropertyDefinition);
            this.conferencePublicationNameProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ConferencePublicationNamePropertyDefinition);
            this.departmentProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.DepartmentPropertyDefinition);
            this.institutionProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.InstitutionPropertyDefinition);
            this.reportTypeProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ReportTypePropertyDefinition);
            this.nameOfWebSiteProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.NameOfWebSitePropertyDefinition);
            this.producerNameProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ProducerNamePropertyDefinition);
            this.productionCompanyProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ProductionCompanyPropertyDefinition);
            this.versionProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.VersionPropertyDefinition);
            this.publicationTitleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.PublicationTitlePropertyDefinition);
            this.artistProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ArtistPropertyDefinition);
            this.composerProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ComposerPropertyDefinition);
            this.conductorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ConductorPropertyDefinition);
            this.performerProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.PerformerPropertyDefinition);
            this.albumTitleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.AlbumTitlePropertyDefinition);
            this.recordingNumberProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.RecordingNumberPropertyDefinition);
            this.writerProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.WriterPropertyDefinition);
            this.directorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.DirectorPropertyDefinition);
            this.theaterProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.TheaterPropertyDefinition);
            this.distributorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.DistributorPropertyDefinition);
            this.intervieweeProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.IntervieweePropertyDefinition);
            this.broadcastTitleProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.BroadcastTitlePropertyDefinition);
            this.interviewerProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.InterviewerPropertyDefinition);
            this.broadcasterProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.BroadcasterPropertyDefinition);
            this.stationProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.StationPropertyDefinition);
            this.inventorProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.InventorPropertyDefinition);
            this.compilerProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CompilerPropertyDefinition);
            this.typeProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.TypePropertyDefinition);
            this.patentNumberProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.PatentNumberPropertyDefinition);
            this.caseNumberProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CaseNumberPropertyDefinition);
            this.reporterProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.ReporterPropertyDefinition);
            this.courtProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CourtPropertyDefinition);
            this.counselProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.CounselPropertyDefinition);
            // After this last assignment, the dictionary holds one entry per distinct definition
            // used above. If two definitions compared equal, the later property would replace the
            // earlier one in the dictionary while both typed fields kept their own objects.
            this.abbreviatedCaseNumberProperty = new BibliographicReferenceProperty<string>(this, BibliographicReferencePropertyDefinitions.AbbreviatedCaseNumberPropertyDefinition);
        }

        /// <summary>
        /// A copy with the same tag name, type and values.
        /// </summary>
        public BibliographicSource(BibliographicSource source)
            : this(source.TagName)
        {
            // The chained constructor has already run, so this copy owns fresh property objects
            // before any value is copied. A null source throws NullReferenceException earlier,
            // when source.TagName is read for the chained call. SourceType is an enum, so this
            // assignment copies the value outright.
            this.SourceType = source.SourceType;
            // Walks the other source's dictionary, not its typed fields, so every property
            // registered there is visited. Each key is looked up in this source's own dictionary,
            // which works because both sources created their properties from the same definitions.
            foreach (KeyValuePair<BibliographicReferencePropertyDefinition, BibliographicReferenceProperty> property in source.properties)
            {
                // If a key from the other source were missing here, the indexer in
                // SetPropertyValue would throw KeyNotFoundException and leave this copy partly
                // filled.
                this.SetPropertyValue(property.Key, property.Value.GetValueAsObject());
            }
        }

        /// <summary>
        /// No validation: null, empty or duplicate tags are stored as given, and changing the tag
        /// does not touch any property values.
        /// </summary>
        public string TagName { get; set; }

        /// <summary>The tag the source is cited by (its tag name).</summary>
        internal string Tag
        {
            // Has no setter or storage of its own, so assigning TagName is the only way to change
            // it.
            get { return this.TagName; }
        }

        /// <summary>
        /// Holds the type that the styles switch on in GetCitation and GetBibliographyRecord; a new
        /// source starts with the enum's default value. Changing it neither clears nor checks
        /// property values, so fields that the new type does not use stay stored.
        /// </summary>
        public BibliographicSourceType SourceType { get; set; }

        /// <summary>
        /// Each public string property is a thin pass-through: the getter returns the typed
        /// property's Value and the setter hands the new string to SetValue. This class does no
        /// trimming, parsing or null check, so several names written as one string are stored as
        /// that one string.
        /// </summary>
        public string Author
        {
            // No default is substituted here, so an author that was never set reads as whatever
            // the property object holds initially.
            get { return this.authorProperty.Value; }
            // The setter does not look at SourceType, so a field can be set on a source type whose
            // formatters never read it. The value is still kept and carried over by the copy
            // constructor.
            set { this.authorProperty.SetValue(value); }
        }

        public string Title
        {
            get { return this.titleProperty.Value; }
            set { this.titleProperty.SetValue(value); }
        }

        /// <summary>
        /// Year is a string, so a range or a note such as n.d. can be held as given; nothing here
        /// converts it to a number.
        /// </summary>
        public string Year
        {
            get { return this.yearProperty.Value; }
            set { this.yearProperty.SetValue(value); }
        }

        /// <summary>
        /// City, StateProvince and CountryRegion are separate fields. Joining them into one place
        /// string, if at all, is left to the style that reads them.
        /// </summary>
        public string City
        {
            get { return this.cityProperty.Value; }
            set { this.cityProperty.SetValue(value); }
        }

        public string StateProvince
        {
            get { return this.stateProvinceProperty.Value; }
            set { this.stateProvinceProperty.SetValue(value); }
        }

        public string CountryRegion
        {
            get { return this.countryRegionProperty.Value; }
            set { this.countryRegionProperty.SetValue(value); }
        }

        public string Publisher
        {
            get { return this.publisherProperty.Value; }
            set { this.publisherProperty.SetValue(value); }
        }

        /// <summary>
        /// Editor, like Translator and Compiler, holds one string, so several names share one value
        /// and any splitting is up to whoever reads it.
        /// </summary>
        public string Editor
        {
            get { return this.editorProperty.Value; }
            set { this.editorProperty.SetValue(value); }
        }

        /// <summary>
        /// Volume, NumberOfVolumes, Pages and Edition are strings, so values such as 12-34 for
        /// pages or Revised for an edition fit without conversion.
        /// </summary>
        public string Volume
        {
            get { return this.volumeProperty.Value; }
            set { this.volumeProperty.SetValue(value); }
        }

        public string NumberOfVolumes
        {
            get { return this.numberOfVolumesProperty.Value; }
            set { this.numberOfVolumesProperty.SetValue(value); }
        }

        public string Translator
        {
            get { return this.translatorProperty.Value; }
            set { this.translatorProperty.SetValue(value); }
        }

        public string ShortTitle
        {
            get { return this.shortTitleProperty.Value; }
            set { this.shortTitleProperty.SetValue(value); }
        }

        public string StandardNumber
        {
            get { return this.standardNumberProperty.Value; }
            set { this.standardNumberProperty.SetValue(value); }
        }

        public string Pages
        {
            get { return this.pagesProperty.Value; }
            set { this.pagesProperty.SetValue(value); }
        }

        public string Edition
        {
            get { return this.editionProperty.Value; }
            set { this.editionProperty.SetValue(value); }
        }

        public string Comments
        {
            get { return this.commentsProperty.Value; }
            set { this.commentsProperty.SetValue(value); }
        }

        public string Medium
        {
            get { return this.mediumProperty.Value; }
            set { this.mediumProperty.SetValue(value); }
        }

        /// <summary>
        /// The accessed date is split into three independent strings. This class does not check
        /// that a month like 13, or a day of 31 for a short month, is valid; it only passes each
        /// value to SetValue.
        /// </summary>
        public string YearAccessed
        {
            get { return this.yearAccessedProperty.Value; }
            set { this.yearAccessedProperty.SetValue(value); }
        }

        public string MonthAccessed
        {
            get { return this.monthAccessedProperty.Value; }
            set { this.monthAccessedProperty.SetValue(value); }
        }

        public string DayAccessed
        {
            get { return this.dayAccessedProperty.Value; }
            set { this.dayAccessedProperty.SetValue(value); }
        }

        /// <summary>
        /// URL and DOI are stored as text with no format check, so a relative link or a bare
        /// identifier is kept as entered.
        /// </summary>
        public string URL
        {
            get { return this.urlProperty.Value; }
            set { this.urlProperty.SetValue(value); }
        }

        public string DOI
        {
            get { return this.doiProperty.Value; }
            set { this.doiProperty.SetValue(value); }
        }

        /// <summary>
        /// BookAuthor and BookTitle are separate from Author and Title. A book-section source can
        /// therefore carry both the section's author and title and those of the containing book.
        /// </summary>
        public string BookAuthor
        {
            get { return this.bookAuthorProperty.Value; }
            set { this.bookAuthorProperty.SetValue(value); }
        }

        public string BookTitle
        {
            get { return this.bookTitleProperty.Value; }
            set { this.bookTitleProperty.SetValue(value); }
        }

        public string ChapterNumber
        {
            get { return this.chapterNumberProperty.Value; }
            set { this.chapterNumberProperty.SetValue(value); }
        }

        public string JournalName
        {
            get { return this.journalNameProperty.Value; }
            set { this.journalNameProperty.SetValue(value); }
        }

        /// <summary>
        /// Month and Day are independent of the accessed-date fields; setting one group leaves the
        /// other untouched.
        /// </summary>
        public string Month
        {
            get { return this.monthProperty.Value; }
            set { this.monthProperty.SetValue(value); }
        }

        public string Day
        {
            get { return this.dayProperty.Value; }
            set { this.dayProperty.SetValue(value); }
        }

        public string Issue
        {
            get { return this.issueProperty.Value; }
            set { this.issueProperty.SetValue(value); }
        }

        public string PeriodicalTitle
        {
            get { return this.periodicalTitleProperty.Value; }
            set { this.periodicalTitleProperty.SetValue(value); }
        }

        public string ConferencePublicationName
        {
            get { return this.conferencePublicationNameProperty.Value; }
            set { this.conferencePublicationNameProperty.SetValue(value); }
        }

        public string Department
        {
            get { return this.departmentProperty.Value; }
            set { this.departmentProperty.SetValue(value); }
        }

        public string Institution
        {
            get { return this.institutionProperty.Value; }
            set { this.institutionProperty.SetValue(value); }
        }

        public string ReportType
        {
            get { return this.reportTypeProperty.Value; }
            set { this.reportTypeProperty.SetValue(value); }
        }

        public string NameOfWebSite
        {
            get { return this.nameOfWebSiteProperty.Value; }
            set { this.nameOfWebSiteProperty.SetValue(value); }
        }

        public string ProducerName
        {
            get { return this.producerNameProperty.Value; }
            set { this.producerNameProperty.SetValue(value); }
        }

        public string ProductionCompany
        {
            get { return this.productionCompanyProperty.Value; }
            set { this.productionCompanyProperty.SetValue(value); }
        }

        /// <summary>
        /// Version, like Medium and Comments, is stored the same way; a style decides whether it
        /// appears in a citation or record.
        /// </summary>
        public string Version
        {
            get { return this.versionProperty.Value; }
            set { this.versionProperty.SetValue(value); }
        }

        /// <summary>
        /// PublicationTitle, PeriodicalTitle, JournalName and ConferencePublicationName are
        /// distinct properties. Filling one does not fill the others, so a style must read
        /// whichever one it uses for the source type.
        /// </summary>
        public string PublicationTitle
        {
            get { return this.publicationTitleProperty.Value; }
            set { this.publicationTitleProperty.SetValue(value); }
        }

        /// <summary>
        /// The people fields such as Artist, Composer, Conductor and Performer are independent, so
        /// a sound-recording source can fill several at once. Each getter reads only its own
        /// property, so none falls back to Author when empty.
        /// </summary>
        public string Artist
        {
            get { return this.artistProperty.Value; }
            set { this.artistProperty.SetValue(value); }
        }

        public string Composer
        {
            get { return this.composerProperty.Value; }
            set { this.composerProperty.SetValue(value); }
        }

        public string Conductor
        {
            get { return this.conductorProperty.Value; }
            set { this.conductorProperty.SetValue(value); }
        }

        public string Performer
        {
            get { return this.performerProperty.Value; }
            set { this.performerProperty.SetValue(value); }
        }

        public string AlbumTitle
        {
            get { return this.albumTitleProperty.Value; }
            set { this.albumTitleProperty.SetValue(value); }
        }

        public string RecordingNumber
        {
            get { return this.recordingNumberProperty.Value; }
            set { this.recordingNumberProperty.SetValue(value); }
        }

        public string Writer
        {
            get { return this.writerProperty.Value; }
            set { this.writerProperty.SetValue(value); }
        }

        public string Director
        {
            get { return this.directorProperty.Value; }
            set { this.directorProperty.SetValue(value); }
        }

        public string Theater
        {
            get { return this.theaterProperty.Value; }
            set { this.theaterProperty.SetValue(value); }
        }

        public string Distributor
        {
            get { return this.distributorProperty.Value; }
            set { this.distributorProperty.SetValue(value); }
        }

        public string Interviewee
        {
            get { return this.intervieweeProperty.Value; }
            set { this.intervieweeProperty.SetValue(value); }
        }

        public string BroadcastTitle
        {
            get { return this.broadcastTitleProperty.Value; }
            set { this.broadcastTitleProperty.SetValue(value); }
        }

        public string Interviewer
        {
            get { return this.interviewerProperty.Value; }
            set { this.interviewerProperty.SetValue(value); }
        }

        public string Broadcaster
        {
            get { return this.broadcasterProperty.Value; }
            set { this.broadcasterProperty.SetValue(value); }
        }

        public string Station
        {
            get { return this.stationProperty.Value; }
            set { this.stationProperty.SetValue(value); }
        }

        public string Inventor
        {
            get { return this.inventorProperty.Value; }
            set { this.inventorProperty.SetValue(value); }
        }

        public string Compiler
        {
            get { return this.compilerProperty.Value; }
            set { this.compilerProperty.SetValue(value); }
        }

        /// <summary>
        /// Holds a string value of the source, not a System.Type and not SourceType. Changing it
        /// has no effect on which formatter GetCitation or GetBibliographyRecord picks.
        /// </summary>
        public string Type
        {
            get { return this.typeProperty.Value; }
            set { this.typeProperty.SetValue(value); }
        }

        public string PatentNumber
        {
            get { return this.patentNumberProperty.Value; }
            set { this.patentNumberProperty.SetValue(value); }
        }

        /// <summary>
        /// CaseNumber and AbbreviatedCaseNumber are independent values; setting one does not derive
        /// or update the other.
        /// </summary>
        public string CaseNumber
        {
            get { return this.caseNumberProperty.Value; }
            set { this.caseNumberProperty.SetValue(value); }
        }

        public string Reporter
        {
            get { return this.reporterProperty.Value; }
            set { this.reporterProperty.SetValue(value); }
        }

        public string Court
        {
            get { return this.courtProperty.Value; }
            set { this.courtProperty.SetValue(value); }
        }

        public string Counsel
        {
            get { return this.counselProperty.Value; }
            set { this.counselProperty.SetValue(value); }
        }

        public string AbbreviatedCaseNumber
        {
            // Like every other property, this one is reachable both through this getter and by its
            // definition through GetPropertyValue.
            get { return this.abbreviatedCaseNumberProperty.Value; }
            set { this.abbreviatedCaseNumberProperty.SetValue(value); }
        }

        /// <summary>
        /// Looks the definition up with TryGetValue, so an unregistered definition gives null
        /// instead of an exception. A registered property may also report null through
        /// GetValueAsObject, so null alone does not tell the two cases apart.
        /// </summary>
        public object GetPropertyValue(BibliographicReferencePropertyDefinition propertyDefinition)
        {
            BibliographicReferenceProperty property;
            // A null definition is rejected by Dictionary.TryGetValue with ArgumentNullException
            // before any lookup.
            return this.properties.TryGetValue(propertyDefinition, out property) ? property.GetValueAsObject() : null;
        }

        /// <summary>
        /// Unlike GetPropertyValue, the indexer read here throws KeyNotFoundException for a
        /// definition that no property registered under, and ArgumentNullException for null;
        /// nothing is changed in either case. Any conversion or checking of the object value is
        /// left to the property's SetValue.
        /// </summary>
        public void SetPropertyValue(BibliographicReferencePropertyDefinition propertyDefinition, object value)
        {
            this.properties[propertyDefinition].SetValue(value);
        }

        /// <summary>
        /// Keyed by the property's own definition. Using the indexer instead of Add means a second
        /// registration under an equal definition silently replaces the first. The typed field that
        /// still points at the replaced object then no longer matches what GetPropertyValue and
        /// SetPropertyValue reach.
        /// </summary>
        internal void RegisterProperty(BibliographicReferenceProperty property)
        {
            this.properties[property.PropertyDefinition] = property;
        }
    }
}
