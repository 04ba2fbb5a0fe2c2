namespace WeldaVan.BusinessObjects.Data
{
    /// <summary>
    /// Represents the ancestors in the hierarchy
    /// </summary>
    public class Ancestors
    {
        /// <summary>
        /// Lower-case name matches the "value" array of an OData response.
        /// </summary>
        public Ancestor[] value { get; private set; }

        public Ancestors(Ancestor[] items)
        {
            this.value = items;
        }
    }
}
