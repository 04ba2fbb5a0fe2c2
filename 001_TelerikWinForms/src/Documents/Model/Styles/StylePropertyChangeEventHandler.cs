/*
 * Handler signature for events raised around style property changes.
 */
namespace Telerik.WinForms.Documents.Model.Styles
{
    public delegate void StylePropertyChangeEventHandler(object sender, StylePropertyChangeEventArgs args);
}
