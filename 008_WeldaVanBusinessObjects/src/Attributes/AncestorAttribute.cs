using System;

namespace WeldaVan.BusinessObjects.Attributes
{
    /// <remarks>
    /// Typically this attribute should be defined on a <code>DataTable</code>, but since that has no value to manage relationships
    /// we defer to the <code>Entity</code>.
    /// <seealso cref="WeldaVan.BusinessObjects.Data.Entity"/>
    /// </remarks>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public class AncestorAttribute : Attribute
    {
        public string AncestorName { get; private set; }
        public string PropertyName { get; private set; }
        
        /// <summary>
        /// AncestorName is matched case-insensitively by EntityConfiguration. PropertyName must
        /// name a public property on the entity.
        /// </summary>
        public AncestorAttribute(string ancestorName, string propertyName)
        {
            AncestorName = ancestorName;
            PropertyName = propertyName;
        }
    }
}
