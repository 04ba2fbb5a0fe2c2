namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// One named document variable, as the document's XAML form stores it.
    /// </summary>
    public class DocumentVariableInfo
    {
        public DocumentVariableInfo()
        {
        }

        public DocumentVariableInfo(string name, object value)
        {
            this.Name = name;
            this.Value = value;
        }

        [XamlSerializable]
        public string Name { get; set; }

        [XamlSerializable]
        public object Value { get; set; }
    }
}
