namespace Telerik.WinForms.Documents.Model.Styles
{
    public interface IElementWithStyle
    {
        /// <summary>
        /// StyleName and Style refer to the same applied style.
        /// </summary>
        string StyleName { get; set; }

        /// <summary>
        /// Gets the <see cref="StyleDefinition"/> which is currently applied to this element.
        /// </summary>
        StyleDefinition Style { get; set; }

        /// <summary>
        /// Called when the applied style is removed, so the element must stop using it.
        /// </summary>
        void OnStyleRemovedFromDocument();
        /// <summary>
        /// Called before and after a property of the applied style changes.
        /// </summary>
        void StylePropertyChanging(object sender, StylePropertyChangeEventArgs args);

        void StylePropertyChanged(object sender, StylePropertyChangeEventArgs args);
        /// <summary>
        /// Called after the style is renamed, so the stored name must follow.
        /// </summary>
        void StyleNameChanged();
    }
}
