namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Creates a built-in <see cref="StyleDefinition"/> of the specified <see cref="StyleType"/>.
    /// </summary>
    internal delegate StyleDefinition CreateBuiltInStyle(StyleType type);
}
