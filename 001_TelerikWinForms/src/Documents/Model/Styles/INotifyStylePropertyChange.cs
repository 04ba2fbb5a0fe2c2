/*
 * Raises style property change events before and after a value changes.
 */
namespace Telerik.WinForms.Documents.Model.Styles
{
    public interface INotifyStylePropertyChange
    {
        event StylePropertyChangeEventHandler StylePropertyChanging;
        event StylePropertyChangeEventHandler StylePropertyChanged;
    }
}
