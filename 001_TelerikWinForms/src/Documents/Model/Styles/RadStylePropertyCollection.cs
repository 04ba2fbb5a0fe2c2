/*
 * Stores style properties in a fixed array indexed by each definition's GlobalPropertyIndex, which
 * gives direct lookup without hashing. The definitions are kept separately in the order they were
 * added.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.Styles
{
    internal class RadStylePropertyCollection
    {
        private readonly List<IStylePropertyDefinition> propertyDefinitions;
        private readonly StylePropertyBase[] properties;

        public IEnumerable<IStylePropertyDefinition> PropertyDefinitions
        {
            get
            {
                return this.propertyDefinitions;
            }
        }

        public IEnumerable<StylePropertyBase> Properties
        {
            get
            {
                // Walks the slots in index order, not in add order, and skips empty ones.
                for (int i = 0; i < this.properties.Length; i++)
                {
                    if (this.properties[i] != null)
                    {
                        yield return this.properties[i];
                    }
                }
            }
        }

        public RadStylePropertyCollection()
        {
            propertyDefinitions = new List<IStylePropertyDefinition>();
            properties = new StylePropertyBase[GlobalPropertyIndexGenerator.MaxPropertyCount];
        }

        public void Add(IStylePropertyDefinition propertyDefinition, StylePropertyBase styleProperty)
        {
            // Adding the same definition twice lists it twice but overwrites its single array slot
            // with the later property.
            this.propertyDefinitions.Add(propertyDefinition);
            this.properties[propertyDefinition.GlobalPropertyIndex] = styleProperty;
        }

        public bool TryGetValue(IStylePropertyDefinition propertyDefinition, out StylePropertyBase styleProperty)
        {
            // An index at or beyond MaxPropertyCount throws IndexOutOfRangeException.
            styleProperty = this.properties[propertyDefinition.GlobalPropertyIndex];
            return styleProperty != null;
        }
    }
}
