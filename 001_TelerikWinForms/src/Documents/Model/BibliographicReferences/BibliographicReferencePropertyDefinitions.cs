/*
 * Builds a fixed catalog of bibliographic property definitions and hands out lists of them per
 * source type. Each definition is built from three strings: a name literal, a string looked up
 * through LocalizationManager, and an example text. Most example texts are made by passing a
 * sample value into the shared ExampleText pattern, so the four example strings at the top must be
 * set before any definition is created. GetFieldsForSourceType maps each of seventeen
 * BibliographicSourceType values to one builder method and throws ArgumentException for any other
 * value. Each builder creates a new list on every call and adds the shared static definitions in a
 * fixed order. Every list holds Title, Year, ShortTitle, Comments, Medium, the three accessed-date
 * fields and URL, and ends with DOI.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Telerik.WinForms.Documents.Model.BibliographicReferences;

namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
        /// <summary>
        /// Being static, the class has no instances. All of its state is in static fields, which
        /// are initialized top to bottom, once, no later than the first access to one of them.
        /// </summary>
        public static class BibliographicReferencePropertyDefinitions
        {
            #region Example Text
            /// <summary>
            /// Pattern made of the localized prefix plus ": {0}". Every definition except Comments
            /// formats its sample through it. For a localized prefix P, the Year example becomes
            /// "P: 2006". Because the localized text becomes part of a format string, a brace in it
            /// would make string.Format throw FormatException while the type initializes.
            /// </summary>
            internal static string ExampleText = Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ExampleText") + ": {0}";
            /// <summary>
            /// Used verbatim as the Comments example, without the ExampleText prefix and without
            /// string.Format.
            /// </summary>
            internal static string CommentsExampleText = Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_CommentsExampleText");
            /// <summary>
            /// Shared sample for three definitions, Title, BookTitle and AlbumTitle, each wrapped
            /// in the ExampleText pattern.
            /// </summary>
            internal static string TitleExampleText = Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_TitleExampleText");
            /// <summary>
            /// Shared sample for both Month and MonthAccessed. Like the other localized strings
            /// here, it is read once during type initialization, so a later change in localization
            /// is not reflected in the definitions.
            /// </summary>
            internal static string MonthExampleText = Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_MonthExample");
            #endregion

            #region Fields

            /// <summary>
            /// First definition; it depends on ExampleText already being set. Field initializers
            /// run in textual order, and string.Format with a null format throws
            /// ArgumentNullException, which would appear as TypeInitializationException on first
            /// use of the class if a definition were placed above the example strings. Author is in
            /// eleven lists; the Art, SoundRecording, Performance, Film, Interview and Patent lists
            /// leave it out.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition AuthorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Author", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Author"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// The example wraps TitleExampleText in the pattern. Title is in all seventeen lists.
            /// It is second in most of them, first in the Performance and Film lists, and fifth in
            /// the SoundRecording list, after four role fields.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition TitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Title", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Title"), string.Format(ExampleText, TitleExampleText));

            /// <summary>
            /// With prefix P the example reads "P: 2006". Year is in all seventeen lists, and
            /// wherever Month and Day are present they follow it directly.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition YearPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Year", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Year"), string.Format(ExampleText, "2006"));

            /// <summary>
            /// Included in thirteen lists; the web site, document-from-web-site, Film and Patent
            /// lists leave it out.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CityPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "City", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_City"), string.Format(ExampleText, "Chicago"));

            /// <summary>
            /// Appears in eight lists. In each of them it sits directly after City and directly
            /// before CountryRegion.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition StateProvincePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "StateProvince", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_StateProvince"), string.Format(ExampleText, "Washington"));

            /// <summary>
            /// Appears in ten lists. Film and Patent include it without City or StateProvince, so
            /// it can stand alone.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CountryRegionPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "CountryRegion", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_CountryRegion"), string.Format(ExampleText, "United States of America"));

            /// <summary>
            /// Appears in ten lists; the web site, document-from-web-site, SoundRecording,
            /// Performance, Film, Patent and Case lists leave it out.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition PublisherPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Publisher", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Publisher"), string.Format(ExampleText, "Adventure Works Press"));

            /// <summary>
            /// Its sample is the two-name example also passed to every person field here (Author,
            /// Translator, BookAuthor, ProducerName, Artist and the other role fields). It appears
            /// in eleven lists.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition EditorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Editor", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Editor"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// The sample is a Roman numeral string, so the example shows text and not a number.
            /// Volume is in seven lists.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition VolumePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Volume", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Volume"), string.Format(ExampleText, "III"));

            /// <summary>
            /// The sample is another Roman numeral string. Only the Book and BookSection lists
            /// include it, in both cases next to Volume.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition NumberOfVolumesPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "NumberOfVolumes", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_NumberOfVolumes"), string.Format(ExampleText, "IV"));

            /// <summary>
            /// Appears in six lists: Book, BookSection, ElectronicSource, Interview, Patent and
            /// Miscellaneous.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition TranslatorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Translator", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Translator"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Included in all seventeen lists, usually near the end before StandardNumber or
            /// Comments.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ShortTitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "ShortTitle", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ShortTitle"), string.Format(ExampleText, "Bibliographies"));

            /// <summary>
            /// In every list except Art, Patent and Case, where ShortTitle is followed directly by
            /// Comments.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition StandardNumberPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "StandardNumber", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_StandardNumber"), string.Format(ExampleText, "ISBN/ISSN"));

            /// <summary>
            /// The sample is a page range kept as a string with a hyphen. Pages appears in nine
            /// lists.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition PagesPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Pages", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Pages"), string.Format(ExampleText, "50-62"));

            /// <summary>
            /// Appears in five lists: Book, BookSection, ArticleInPeriodical, ElectronicSource and
            /// Miscellaneous.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition EditionPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Edition", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Edition"), string.Format(ExampleText, "2nd"));

            /// <summary>
            /// The only definition whose example skips string.Format, so its example carries no ":
            /// " prefix. It is in all seventeen lists.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CommentsPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Comments", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Comments"), CommentsExampleText);

            /// <summary>
            /// Included in all seventeen lists. Its position varies: in the Film and SoundRecording
            /// lists it comes early, in most others just before the accessed-date fields.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition MediumPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Medium", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Medium"), string.Format(ExampleText, "Document"));

            /// <summary>
            /// Uses the same "2006" sample as Year. YearAccessed, MonthAccessed and DayAccessed
            /// appear together and in that order in every list.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition YearAccessedPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "YearAccessed", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_YearAccessed"), string.Format(ExampleText, "2006"));

            /// <summary>
            /// Shares MonthExampleText with Month, so both examples render the same text.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition MonthAccessedPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "MonthAccessed", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_MonthAccessed"), string.Format(ExampleText, MonthExampleText));

            /// <summary>
            /// The sample "1" matches Day. This is always the last of the accessed-date trio.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition DayAccessedPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "DayAccessed", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_DayAccessed"), string.Format(ExampleText, "1"));

            /// <summary>
            /// In every list. In fifteen lists it sits directly before DOI; the two web site lists
            /// place it after DayAccessed and before Version.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition URLPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "URL", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_URL"), string.Format(ExampleText, "http://www.adatum.com"));

            /// <summary>
            /// The last entry of every list returned by the builders below.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition DOIPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "DOI", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_DOI"), string.Format(ExampleText, "10.1000/182"));


            /// <summary>
            /// Only the BookSection list uses it, right after Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition BookAuthorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "BookAuthor", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_BookAuthor"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Reuses TitleExampleText, like Title and AlbumTitle. Only the BookSection list
            /// includes it, directly after BookAuthor.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition BookTitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "BookTitle", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_BookTitle"), string.Format(ExampleText, TitleExampleText));

            /// <summary>
            /// The sample "2" is a string. Only the BookSection list uses it, after
            /// NumberOfVolumes.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ChapterNumberPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "ChapterNumber", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ChapterNumber"), string.Format(ExampleText, "2"));

            /// <summary>
            /// Only the JournalArticle list uses it, third after Author and Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition JournalNamePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "JournalName", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_JournalName"), string.Format(ExampleText, "Adventure Works Monthly"));

            /// <summary>
            /// Shares MonthExampleText with MonthAccessed. It appears in ten lists, always directly
            /// between Year and Day.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition MonthPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Month", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Month"), string.Format(ExampleText, MonthExampleText));

            /// <summary>
            /// The sample "1" is the same as for DayAccessed. This field appears in exactly the
            /// same ten lists as Month.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition DayPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Day", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Day"), string.Format(ExampleText, "1"));

            /// <summary>
            /// The sample "12" is a string. Issue appears in the JournalArticle,
            /// ArticleInPeriodical and Miscellaneous lists.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition IssuePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Issue", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Issue"), string.Format(ExampleText, "12"));

            /// <summary>
            /// Only the ArticleInPeriodical list uses it, third after Author and Title, in the
            /// position JournalName holds in the journal list.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition PeriodicalTitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "PeriodicalTitle", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_PeriodicalTitle"), string.Format(ExampleText, "Adventure Works Daily"));

            /// <summary>
            /// Only the ConferenceProceedings list uses it, right after Year.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ConferencePublicationNamePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "ConferencePublicationName", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ConferencePublicationName"), string.Format(ExampleText, "Adventure Works Conference"));

            /// <summary>
            /// Only the Report list uses it, directly before Institution.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition DepartmentPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Department", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Department"), string.Format(ExampleText, "Department of Mathematics"));

            /// <summary>
            /// Used by two lists: Report, after Department, and Art, after Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition InstitutionPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Institution", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Institution"), string.Format(ExampleText, "Maple University"));

            /// <summary>
            /// Only the Report list uses it, after Pages.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ReportTypePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "ReportType", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ReportType"), string.Format(ExampleText, "PhD Thesis"));


            /// <summary>
            /// Used only by the web site and document-from-web-site lists, third after Author and
            /// Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition NameOfWebSitePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "NameOfWebSite", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_NameOfWebsite"), string.Format(ExampleText, "A. Datum Corporation Web site"));

            /// <summary>
            /// Appears in six lists, and in each of them it is followed directly by
            /// ProductionCompany.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ProducerNamePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "ProducerName", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ProducerName"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Present in exactly the same six lists as ProducerName, always directly after it.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ProductionCompanyPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "ProductionCompany", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_ProductionCompany"), string.Format(ExampleText, "Adventure Works Productions"));

            /// <summary>
            /// The sample "1.5" is kept as text. Only the web site and document-from-web-site lists
            /// include it, after URL.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition VersionPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Version", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Version"), string.Format(ExampleText, "1.5"));


            /// <summary>
            /// Used by three lists: ElectronicSource, Art and Miscellaneous, each time in the first
            /// few entries.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition PublicationTitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "PublicationTitle", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_PublicationTitle"), string.Format(ExampleText, "The Bibliography Publication"));


            /// <summary>
            /// Opens the Art list and is fourth in the SoundRecording list, after Composer,
            /// Conductor and Performer.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ArtistPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Artist", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Artist"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Only the SoundRecording list uses it, as that list's first entry.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ComposerPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Composer", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Composer"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Only the SoundRecording list uses it, second after Composer.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ConductorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Conductor", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Conductor"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Used by the SoundRecording, Performance and Film lists.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition PerformerPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Performer", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Performer"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Reuses TitleExampleText. Only the SoundRecording list includes it, right after
            /// Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition AlbumTitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "AlbumTitle", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_AlbumTitle"), string.Format(ExampleText, TitleExampleText));

            /// <summary>
            /// The sample is a digit string. Only the SoundRecording list uses it, after
            /// CountryRegion.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition RecordingNumberPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "RecordingNumber", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_RecordingNumber"), string.Format(ExampleText, "123456"));


            /// <summary>
            /// Used by the Performance list, second after Title, and the Film list, eighth after
            /// Distributor.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition WriterPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Writer", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Writer"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Used by the Performance and Film lists, each time right after ProductionCompany.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition DirectorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Director", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Director"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Only the Performance list uses it, between Director and City.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition TheaterPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Theater", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Theater"), string.Format(ExampleText, "Adventure Works Theater"));

            /// <summary>
            /// Only the Film list uses it, between CountryRegion and Writer.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition DistributorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Distributor", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Distributor"), string.Format(ExampleText, "Adventure Works"));


            /// <summary>
            /// Only the Interview list uses it, as that list's first entry in place of Author.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition IntervieweePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Interviewee", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Interviewee"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Only the Interview list uses it, third after Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition BroadcastTitlePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "BroadcastTitle", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_BroadcastTitle"), string.Format(ExampleText, "The Bibliography Program"));

            /// <summary>
            /// Only the Interview list uses it, after BroadcastTitle.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition InterviewerPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Interviewer", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Interviewer"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Only the Interview list uses it, directly before Station.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition BroadcasterPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Broadcaster", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Broadcaster"), string.Format(ExampleText, "NBC"));

            /// <summary>
            /// Only the Interview list uses it, directly after Broadcaster.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition StationPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Station", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Station"), string.Format(ExampleText, "WABC"));

            
            /// <summary>
            /// Only the Patent list uses it, as its first entry in place of Author.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition InventorPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Inventor", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Inventor"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Used by the Interview and Miscellaneous lists, each time after Translator.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CompilerPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Compiler", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Compiler"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// The sample is a plain word. Only the Patent list uses it, before PatentNumber.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition TypePropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Type", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Type"), string.Format(ExampleText, "Software"));

            /// <summary>
            /// The comma in the sample is harmless: only the format string is parsed for
            /// placeholders, and arguments are inserted verbatim. Only the Patent list uses it.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition PatentNumberPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "PatentNumber", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_PatentNumber"), string.Format(ExampleText, "123,456"));

            /// <summary>
            /// The sample mixes digits, a comma and a letter, and stays a string. Only the Case
            /// list uses it, right after Title.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CaseNumberPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "CaseNumber", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_CaseNumber"), string.Format(ExampleText, "1,234a"));


            /// <summary>
            /// Only the Case list uses it, after CaseNumber.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition ReporterPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Reporter", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Report"), string.Format(ExampleText, "Supreme Court Reporter"));

            /// <summary>
            /// Only the Case list uses it, between City and Year.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CourtPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Court", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Court"), string.Format(ExampleText, "The Supreme Court"));

            /// <summary>
            /// Shares the two-name sample with the other person fields. Only the Case list uses it,
            /// after Day.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition CounselPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "Counsel", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_Counsel"), string.Format(ExampleText, "Kramer, James D; Chen, Jacky"));

            /// <summary>
            /// Only the Case list uses it, after Counsel and before ShortTitle.
            /// </summary>
            internal static BibliographicReferencePropertyDefinition AbbreviatedCaseNumberPropertyDefinition = new BibliographicReferencePropertyDefinition(
                "AbbreviatedCaseNumber", Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_BibliographicProperty_AbbreviatedCaseNumber"), string.Format(ExampleText, "Bibliographies"));
            #endregion

            #region Source Fields

            /// <summary>
            /// Single entry point from a source type to its field list. It only dispatches: the
            /// chosen builder creates the list, so each call returns a new list and nothing is
            /// cached here.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetFieldsForSourceType(BibliographicSourceType sourceType)
            {
                // Every case returns directly, so no case falls through. The order of cases has no
                // effect on the result.
                switch (sourceType)
                {
                    // Book maps to the 22-entry list built by GetBookFields.
                    case BibliographicSourceType.Book:
                        return GetBookFields();

                    // BookSection maps to the 25-entry list that adds BookAuthor, BookTitle and
                    // ChapterNumber.
                    case BibliographicSourceType.BookSection:
                        return GetBookSectionFields();

                    // JournalArticle maps to the 21-entry list with JournalName and Issue.
                    case BibliographicSourceType.JournalArticle:
                        return GetJournalArticleFields();

                    // ArticleInAPeriodical maps to a builder whose name drops the "A"; it returns
                    // 22 entries including PeriodicalTitle.
                    case BibliographicSourceType.ArticleInAPeriodical:
                        return GetArticleInPeriodicalFields();

                    // ConferenceProceedings maps to the 18-entry list with
                    // ConferencePublicationName.
                    case BibliographicSourceType.ConferenceProceedings:
                        return GetConferenceProceedingsFields();

                    // Report maps to the 18-entry list with Department, Institution and
                    // ReportType.
                    case BibliographicSourceType.Report:
                        return GetReportFields();

                    // InternetSite is served by GetWebSiteFields.
                    case BibliographicSourceType.InternetSite:
                        return GetWebSiteFields();

                    // DocumentFromInternetSite has its own builder, but that builder adds the same
                    // nineteen definitions in the same order as GetWebSiteFields, so both types
                    // yield equal lists.
                    case BibliographicSourceType.DocumentFromInternetSite:
                        return GetDocumentFromWebSiteFields();

                    // ElectronicSource maps to a 25-entry list.
                    case BibliographicSourceType.ElectronicSource:
                        return GetElectronicSourceFields();

                    // Art maps to the 18-entry list that starts with Artist.
                    case BibliographicSourceType.Art:
                        return GetArtFields();

                    // SoundRecording maps to the 22-entry list that starts with four role fields.
                    case BibliographicSourceType.SoundRecording:
                        return GetSoundRecordingFields();

                    // Performance maps to the 22-entry list that starts with Title.
                    case BibliographicSourceType.Performance:
                        return GetPerformanceFields();

                    // Film maps to an 18-entry list.
                    case BibliographicSourceType.Film:
                        return GetFilmFields();

                    // Interview maps to the 26-entry list, tied for longest.
                    case BibliographicSourceType.Interview:
                        return GetInterviewFields();

                    // Patent maps to the 18-entry list that starts with Inventor.
                    case BibliographicSourceType.Patent:
                        return GetPatentFields();

                    // Case maps to a 19-entry list.
                    case BibliographicSourceType.Case:
                        return GetCaseFields();

                    // Misc maps to GetMiscellaneousFields, the other 26-entry list.
                    case BibliographicSourceType.Misc:
                        return GetMiscellaneousFields();

                    // Reached for any value not named above, such as an integer cast to
                    // BibliographicSourceType. Because nothing is cached, every such call throws
                    // again.
                    default:
                        // The exception carries only a message and no parameter name, so callers
                        // see which call failed but not which argument.
                        throw new ArgumentException("there is no such type of source");
                }
            }

            /// <summary>
            /// Builds the 22-entry list for books, in the order of the Add calls below.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetBookFields()
            {
                // A new list per call, so a caller can add, remove or reorder entries without
                // affecting other callers or the static fields.
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                // Book starts with Author, Title and Year, then the City, StateProvince and
                // CountryRegion group.
                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                propertyDefinitions.Add(NumberOfVolumesPropertyDefinition);
                propertyDefinitions.Add(TranslatorPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                // Pages and Edition come after StandardNumber here, later than in the BookSection
                // list.
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(EditionPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                // The shared tail of YearAccessed, MonthAccessed, DayAccessed, URL and DOI closes
                // this list, as it closes fifteen of the seventeen lists.
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);
                

                // The caller receives the list itself; no copy or read-only wrapper is made.
                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 25-entry list for book sections: the Book fields, less nothing, plus
            /// BookAuthor, BookTitle and ChapterNumber.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetBookSectionFields()
            {
                // Created fresh on each call, like every builder's list.
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // BookAuthor and BookTitle come right after the section's own Author and Title,
                // and Pages is moved up next to Year.
                propertyDefinitions.Add(BookAuthorPropertyDefinition);
                propertyDefinitions.Add(BookTitlePropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(TranslatorPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                propertyDefinitions.Add(NumberOfVolumesPropertyDefinition);
                // ChapterNumber sits between NumberOfVolumes and ShortTitle.
                propertyDefinitions.Add(ChapterNumberPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(EditionPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 21-entry list for journal articles, placing JournalName third and using
            /// Month and Day.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetJournalArticleFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // JournalName comes before City, and the Year, Month, Day trio follows.
                propertyDefinitions.Add(JournalNamePropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                // Issue follows Volume here and in the other two lists that include it.
                propertyDefinitions.Add(IssuePropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 22-entry list for periodical articles. It matches the JournalArticle list
            /// except that PeriodicalTitle stands where JournalName does and Edition is added
            /// before Volume.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetArticleInPeriodicalFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(PeriodicalTitlePropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                // Edition is the one entry this list has beyond the JournalArticle shape.
                propertyDefinitions.Add(EditionPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                propertyDefinitions.Add(IssuePropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 18-entry list for conference proceedings, with Editor and Pages ahead of
            /// Year.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetConferenceProceedingsFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                // ConferencePublicationName sits between Year and City.
                propertyDefinitions.Add(ConferencePublicationNamePropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 18-entry list for reports.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetReportFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                // Department and Institution follow Year, ahead of Publisher.
                propertyDefinitions.Add(DepartmentPropertyDefinition);
                propertyDefinitions.Add(InstitutionPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                // ReportType sits after Pages.
                propertyDefinitions.Add(ReportTypePropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 19-entry web site list. Unlike most lists it has no City or Publisher,
            /// and it places URL before Version.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetWebSiteFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // NameOfWebSite is third, followed by Editor and the producer pair.
                propertyDefinitions.Add(NameOfWebSitePropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(ProducerNamePropertyDefinition);
                propertyDefinitions.Add(ProductionCompanyPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                // The accessed-date trio comes right after the publication date here, not near the
                // end.
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                // Version follows URL, so URL is not second to last in this list.
                propertyDefinitions.Add(VersionPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                // Medium precedes DOI here, so DOI stays last.
                propertyDefinitions.Add(DOIPropertyDefinition);
                
                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the document-from-web-site list. Its nineteen Add calls match
            /// GetWebSiteFields entry for entry, so a change to one list has to be repeated in the
            /// other to keep the two types equal.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetDocumentFromWebSiteFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                // Same opening as the web site list: Author, Title, NameOfWebSite.
                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(NameOfWebSitePropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(ProducerNamePropertyDefinition);
                propertyDefinitions.Add(ProductionCompanyPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                // Version follows URL here too, matching the web site list.
                propertyDefinitions.Add(VersionPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 25-entry list for electronic sources. It contains both the location group
            /// and the producer pair.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetElectronicSourceFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // PublicationTitle is third, before the location group.
                propertyDefinitions.Add(PublicationTitlePropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(ProducerNamePropertyDefinition);
                propertyDefinitions.Add(ProductionCompanyPropertyDefinition);
                propertyDefinitions.Add(TranslatorPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(EditionPropertyDefinition);
                // Medium sits in the middle of this list, between Edition and Volume, not near the
                // end.
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                // Year, Month and Day come after Volume here, later than in most lists.
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 18-entry list for art. It starts with Artist and has no Author or
            /// StandardNumber.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetArtFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(ArtistPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // Institution and PublicationTitle come after Title.
                propertyDefinitions.Add(InstitutionPropertyDefinition);
                propertyDefinitions.Add(PublicationTitlePropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 22-entry list for sound recordings. It opens with four role fields before
            /// Title and has no Author.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetSoundRecordingFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(ComposerPropertyDefinition);
                propertyDefinitions.Add(ConductorPropertyDefinition);
                propertyDefinitions.Add(PerformerPropertyDefinition);
                propertyDefinitions.Add(ArtistPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // AlbumTitle follows Title, then the producer pair and Year.
                propertyDefinitions.Add(AlbumTitlePropertyDefinition);
                propertyDefinitions.Add(ProducerNamePropertyDefinition);
                propertyDefinitions.Add(ProductionCompanyPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                // RecordingNumber comes after the location group.
                propertyDefinitions.Add(RecordingNumberPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 22-entry list for performances. It opens with Title and has no Author.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetPerformanceFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(TitlePropertyDefinition);
                // Writer, Performer, the producer pair, Director and Theater follow Title in this
                // order.
                propertyDefinitions.Add(WriterPropertyDefinition);
                propertyDefinitions.Add(PerformerPropertyDefinition);
                propertyDefinitions.Add(ProducerNamePropertyDefinition);
                propertyDefinitions.Add(ProductionCompanyPropertyDefinition);
                propertyDefinitions.Add(DirectorPropertyDefinition);
                propertyDefinitions.Add(TheaterPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                // Year, Month, Day come after the location group here.
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 18-entry list for films. It opens with Title and has no Author and no
            /// City.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetFilmFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(PerformerPropertyDefinition);
                propertyDefinitions.Add(ProducerNamePropertyDefinition);
                propertyDefinitions.Add(ProductionCompanyPropertyDefinition);
                propertyDefinitions.Add(DirectorPropertyDefinition);
                // CountryRegion appears without City or StateProvince, followed by Distributor and
                // Writer.
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(DistributorPropertyDefinition);
                propertyDefinitions.Add(WriterPropertyDefinition);
                // Medium precedes Year in this list.
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 26-entry list for interviews, tied with the Miscellaneous list for the
            /// largest count.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetInterviewFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                // Interviewee takes the first slot; BroadcastTitle and Interviewer follow Title.
                propertyDefinitions.Add(IntervieweePropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(BroadcastTitlePropertyDefinition);
                propertyDefinitions.Add(InterviewerPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                // Broadcaster and Station come between Publisher and the location group.
                propertyDefinitions.Add(BroadcasterPropertyDefinition);
                propertyDefinitions.Add(StationPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(TranslatorPropertyDefinition);
                // Compiler follows Translator, as in the Miscellaneous list.
                propertyDefinitions.Add(CompilerPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 18-entry list for patents. It starts with Inventor and has no
            /// StandardNumber.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetPatentFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(InventorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                // CountryRegion stands alone here, followed by Type and PatentNumber.
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(TypePropertyDefinition);
                propertyDefinitions.Add(PatentNumberPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(TranslatorPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 19-entry list for legal cases. It has no StandardNumber.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetCaseFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // CaseNumber and Reporter follow Title, then City and Court.
                propertyDefinitions.Add(CaseNumberPropertyDefinition);
                propertyDefinitions.Add(ReporterPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(CourtPropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                // Counsel and AbbreviatedCaseNumber come after the Year, Month, Day trio.
                propertyDefinitions.Add(CounselPropertyDefinition);
                propertyDefinitions.Add(AbbreviatedCaseNumberPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                return propertyDefinitions;
            }

            /// <summary>
            /// Builds the 26-entry list for the Misc source type. It combines PublicationTitle, the
            /// location group, Issue and Compiler.
            /// </summary>
            internal static List<BibliographicReferencePropertyDefinition> GetMiscellaneousFields()
            {
                List<BibliographicReferencePropertyDefinition> propertyDefinitions = new List<BibliographicReferencePropertyDefinition>();

                propertyDefinitions.Add(AuthorPropertyDefinition);
                propertyDefinitions.Add(TitlePropertyDefinition);
                // PublicationTitle is third, ahead of the Year, Month, Day trio.
                propertyDefinitions.Add(PublicationTitlePropertyDefinition);
                propertyDefinitions.Add(YearPropertyDefinition);
                propertyDefinitions.Add(MonthPropertyDefinition);
                propertyDefinitions.Add(DayPropertyDefinition);
                propertyDefinitions.Add(CityPropertyDefinition);
                propertyDefinitions.Add(StateProvincePropertyDefinition);
                propertyDefinitions.Add(CountryRegionPropertyDefinition);
                propertyDefinitions.Add(PublisherPropertyDefinition);
                propertyDefinitions.Add(EditorPropertyDefinition);
                propertyDefinitions.Add(PagesPropertyDefinition);
                propertyDefinitions.Add(VolumePropertyDefinition);
                propertyDefinitions.Add(EditionPropertyDefinition);
                // Issue follows Edition here, not Volume as in the article lists.
                propertyDefinitions.Add(IssuePropertyDefinition);
                propertyDefinitions.Add(TranslatorPropertyDefinition);
                propertyDefinitions.Add(CompilerPropertyDefinition);
                propertyDefinitions.Add(ShortTitlePropertyDefinition);
                propertyDefinitions.Add(StandardNumberPropertyDefinition);
                propertyDefinitions.Add(CommentsPropertyDefinition);
                propertyDefinitions.Add(MediumPropertyDefinition);
                propertyDefinitions.Add(YearAccessedPropertyDefinition);
                propertyDefinitions.Add(MonthAccessedPropertyDefinition);
                propertyDefinitions.Add(DayAccessedPropertyDefinition);
                propertyDefinitions.Add(URLPropertyDefinition);
                propertyDefinitions.Add(DOIPropertyDefinition);

                // Like every builder, it returns the new list directly, with DOI as the final
                // entry.
                return propertyDefinitions;
            }

            #endregion
        }
}
