namespace Telerik.WinForms.Documents.UI
{

    /// <summary>
    /// Decides which click opens a hyperlink's target.
    /// </summary>
    public enum HyperlinkNavigationMode
    {
        /// <summary>
        /// Ctrl + Click will navigate to hyperlink target.
        /// </summary>
        CtrlClick,

        /// <summary>
        /// A single click on hyperlink will navigate to its target.
        /// </summary>
        Click
    }
}
