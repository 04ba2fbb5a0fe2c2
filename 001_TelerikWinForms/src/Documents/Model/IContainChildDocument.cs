namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// An element that holds documents of its own (a section's headers and footers, a note's body), which
    /// follow the document the element is in.
    /// </summary>
    public interface IContainChildDocument
    {
        /// <summary>
        /// Links the child documents to the main document the element was added to; null when it was removed.
        /// </summary>
        void SetMainDocument(RadDocument document);

        void OnChildDocumentContainerChanging();

        void OnChildDocumentContainerChanged();
    }
}
