namespace Telerik.WinForms.Documents.Model.Fields
{
    /// <summary>
    /// Names one argument or switch value of a field (e.g. a merge field's property path).
    /// </summary>
    public class FieldPropertyDefinition
    {
        public FieldPropertyDefinition(string propertyName)
        {
            this.PropertyName = propertyName;
        }

        public string PropertyName { get; private set; }

        public override string ToString()
        {
            return this.PropertyName;
        }
    }
}
