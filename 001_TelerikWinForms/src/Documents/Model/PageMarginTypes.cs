namespace Telerik.WinForms.Documents.Model
{
    public enum PageMarginTypes
    {
        /// <summary>
        /// Each name picks a preset set of page margins.
        /// </summary>
        Normal,
        Narrow, // top and bottom 0.5in, left and right 0.5in
        Moderate, // top and bottom 1in, left and right 0.75in
        Wide, // top and bottom 1in, left and right 2in
        Office2003 // top and bottom 1in, left and right 1.25in
    }
}
