/*
 * Metadata naming the culture a word dictionary belongs to.
 */
namespace Telerik.WinForms.Documents.Proofing
{
    public interface IWordDictionaryMetadata
    {
        string CultureName { get; }
    }
}
