/*
 * Lets an object report whether it should be written out during serialization.
 */
namespace Telerik.WinForms.Documents.Model
{
    internal interface ISupportShouldSerialize
    {
        bool ShouldSerialize();
    }
}
