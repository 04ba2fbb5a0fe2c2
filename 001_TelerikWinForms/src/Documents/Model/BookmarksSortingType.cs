namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The order of the bookmarks dialog's list: by name or by location in the document. The dialog and the
    /// editor name the same two orders differently (Name/ByName/SortByName, Location/SortByLocation).
    /// </summary>
    public enum BookmarksSortingType
    {
        Name,
        Location,
        ByName = Name,
        SortByName = Name,
        SortByLocation = Location,
    }
}
