/*
 * Describes one style property: its global index, name, value and container types, layout options,
 * and a way to clear its value on an element.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public interface IStylePropertyDefinition
    {
        int GlobalPropertyIndex { get; }
        string PropertyName { get; }
        Type PropertyValueType { get; }
        Type PropertyContainerType { get; }
        StylePropertyOptions PropertyOptions { get; }
        void ClearValue(DocumentElement element);
    }
}
