/*
 * Untyped base for a property of a bibliographic source, which stores the owning source and the
 * property's definition and exposes the value as object so a source can handle all its properties
 * alike.
 */
namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
    public abstract class BibliographicReferenceProperty
    {        
        private BibliographicSource owner;

        internal readonly BibliographicReferencePropertyDefinition PropertyDefinition;

        public BibliographicReferenceProperty(BibliographicSource owner, BibliographicReferencePropertyDefinition propertyDefinition)
        {
            this.owner = owner;
            this.PropertyDefinition = propertyDefinition;

            // Runs last so the owner sees the definition already set; a null owner throws here.
            this.owner.RegisterProperty(this);
        }

        public abstract void SetValue(object newValue);

        public abstract object GetValueAsObject();
    }
}
