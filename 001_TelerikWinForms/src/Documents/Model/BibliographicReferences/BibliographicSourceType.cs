/*
 * Kinds of bibliographic source a reference can describe, ranging from books and journal articles
 * to recordings, patents, legal cases and Misc.
 */
namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
    public enum BibliographicSourceType
    {
        Book,
        BookSection,
        JournalArticle,
        ArticleInAPeriodical,
        ConferenceProceedings,
        Report,
        InternetSite,
        DocumentFromInternetSite,
        ElectronicSource,
        Art,
        SoundRecording,
        Performance,
        Film,
        Interview,
        Patent,
        Case,
        Misc,
    }
}
