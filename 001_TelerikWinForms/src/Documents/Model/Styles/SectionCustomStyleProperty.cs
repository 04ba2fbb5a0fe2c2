/*
 * Takes a section property's parent value from the section's document through a selector function.
 * It rechecks that value when the matching document property changes.
 */
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// A custom section style property that retrieves its inherited value from the parent document.
    /// </summary>
    /// <typeparam name="TValue">The type of the property value.</typeparam>
    internal class SectionCustomStyleProperty<TValue> : SectionCustomStylePropertyBase<TValue>
    {
        private readonly IStylePropertyDefinition parentPropertyDefinition;
        private readonly Selector<RadDocument, TValue> parentPropertySlector;

        public SectionCustomStyleProperty(SectionProperties propertyContainer, StylePropertyDefinition<TValue, SectionProperties> propertyDefinition, IStylePropertyDefinition parentPropertyDef, Selector<RadDocument, TValue> parentPropertySlector)
            : base(propertyContainer, propertyDefinition)
        {
            this.parentPropertyDefinition = parentPropertyDef;
            this.parentPropertySlector = parentPropertySlector;
        }

        protected override void OnPropertyChanged(StylePropertyChangeEventArgs args)
        {
            // Changes to other document properties are ignored; only the definition passed to the
            // constructor triggers a recheck with a Parent source.
            if (args.PropertyDefinition == parentPropertyDefinition)
            {
                CheckForValueChange(RadValueSource.Parent);
            }
        }

        protected override TValue GetLocalParentValueOverride()
        {
            if (this.ParentDocument != null)
            {
                return parentPropertySlector(this.ParentDocument);
            }

            // Outside a document the override is default(TValue), for example null when TValue is
            // a nullable type.
            return default(TValue);
        }
    }
}
