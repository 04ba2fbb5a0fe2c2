/*
 * Generic delegate that maps an object to one selected value.
 */
namespace Telerik.WinForms.Documents.Model.Styles
{
    public delegate TValue Selector<TObject, TValue>(TObject obj);
}
