/*
 * Rebuilds each style's ConditionalTableStylesList from its ConditionalTableStylesCollection,
 * adding one ConditionalTableStyleInfo per key with that key's value.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.Styles
{
    internal class DocumentListSerializationManager
    {
        #region Properties

        public List<StyleDefinition> Styles
        {
            get;
            set;
        }

        #endregion

        #region Constructors

        public DocumentListSerializationManager(List<StyleDefinition> styles)
        {
            this.Styles = styles;
        }

        #endregion

        public void PopulateConditionalTableStylesData()
        {
            foreach (var style in this.Styles)
            {
                // Clearing first keeps repeated calls from duplicating entries.
                style.ConditionalTableStylesList.Clear();

                foreach (ConditionalTableStyleTypes styleType in style.ConditionalTableStylesCollection.Keys)
                {
                    style.ConditionalTableStylesList.Add(new ConditionalTableStyleInfo(styleType, style.ConditionalTableStylesCollection[styleType]));
                }
            }
        }
    }
}
