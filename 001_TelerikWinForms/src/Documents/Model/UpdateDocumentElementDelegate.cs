/*
 * Takes a document element and returns an element of the same type.
 */
namespace Telerik.WinForms.Documents.Model {
    public delegate T UpdateDocumentElementDelegate<T>(T documentElement) where T: DocumentElement;
}
