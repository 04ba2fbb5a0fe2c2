/*
 * Typed bibliographic property that stores a value of T, which can only be set through SetValue
 * and is read back either typed or boxed.
 */
namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
    public class BibliographicReferenceProperty<T> : BibliographicReferenceProperty
    {
        private T value;

        public BibliographicReferenceProperty(BibliographicSource owner, BibliographicReferencePropertyDefinition propertyDefinition)
            : base(owner, propertyDefinition)
        {
        }

        public T Value
        {
            get
            {
                return this.value;
            }
        }

        public override void SetValue(object newValue)
        {
            // Throws InvalidCastException for a value of another type, and NullReferenceException
            // for null when T is a non-nullable value type.
            this.value = (T)newValue;
        }

        public override object GetValueAsObject()
        {
            return this.value;
        }
    }
}
