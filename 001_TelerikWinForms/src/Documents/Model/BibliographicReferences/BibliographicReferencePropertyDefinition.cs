/*
 * Immutable description of a bibliographic property made of a name, a display name and example
 * text. Definitions are compared by value, so equal definitions built separately match both in
 * Equals and in hash-based lookups.
 */
namespace Telerik.WinForms.Documents.Model.BibliographicReferences
{
    public class BibliographicReferencePropertyDefinition
    {
        public BibliographicReferencePropertyDefinition(string name, string exampleText)
        {
            // The two-argument form also uses the name as the display name.
            this.Name = name;
            this.DisplayName = name;
            this.ExampleText = exampleText;
        }

        public BibliographicReferencePropertyDefinition(string name, string displayName, string exampleText)
        {
            this.Name = name;
            this.DisplayName = displayName;
            this.ExampleText = exampleText;
        }

        public string Name { get; private set; }

        public string DisplayName { get; private set; }

        public string ExampleText { get; private set; }

        public override bool Equals(object obj)
        {
            // Anything that is not a definition, including null, becomes null here and leads to
            // false.
            BibliographicReferencePropertyDefinition bibliographicReferencePropertyDefinition = obj as BibliographicReferencePropertyDefinition;
            if (this == null ^ bibliographicReferencePropertyDefinition == null)
            {
                return false;
            }
            if (this == null && bibliographicReferencePropertyDefinition == null)
            {
                return true;
            }
            bool result;
            // Uses a case-sensitive ordinal comparison of all three strings, and all three must
            // match.
            if (this.Name.Equals(bibliographicReferencePropertyDefinition.Name) && this.DisplayName.Equals(bibliographicReferencePropertyDefinition.DisplayName))
            {
                result = this.ExampleText.Equals(bibliographicReferencePropertyDefinition.ExampleText);
            }
            else
            {
                result = false;
            }
            return result;
        }

        public override int GetHashCode()
        {
            // Built from the same three strings that Equals compares.
            return TelerikHelper.GetCombinedHashCode(new object[]
            {
                this.Name,
                this.DisplayName,
                this.ExampleText
            });
        }
    }
}
