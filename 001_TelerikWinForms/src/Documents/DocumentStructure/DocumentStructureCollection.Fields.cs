using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;

namespace Telerik.WinForms.Documents.DocumentStructure
{
    /// <summary>
    /// Fields as the layout collection takes them: a field's containers are what stands between its
    /// markers, removed and inserted again when the field is updated or shown in another mode. The
    /// document of the collection's root box carries out the change.
    /// </summary>
    public partial class DocumentStructureCollection
    {
        private RadDocument Document
        {
            get { return this.GetRootBox().AssociatedDocument; }
        }

        internal bool InsertField(Field field)
        {
            return this.Document.InsertFieldRange(field);
        }

        internal void RemoveContainers(IEnumerable<FieldRangeStart> containers)
        {
            foreach (FieldRangeStart fieldStart in containers)
            {
                fieldStart.GetRootDocument().RemoveFieldContent(fieldStart);
            }
        }

        internal void Remove(IEnumerable<FieldRangeStart> containers)
        {
            this.RemoveContainers(containers);
        }

        internal void Insert(IEnumerable<FieldRangeStart> containers)
        {
            foreach (FieldRangeStart fieldStart in containers)
            {
                fieldStart.GetRootDocument().InsertFieldContent(fieldStart);
            }
        }

        internal bool UpdateAllFields()
        {
            return this.Document.UpdateAllFieldsInternal(null);
        }

        internal bool UpdateAllFields(FieldDisplayMode displayMode)
        {
            return this.Document.UpdateAllFieldsInternal(displayMode);
        }

        internal bool UpdateAllFieldsOnHeaderFooterShowing()
        {
            return this.Document.UpdateAllFieldsInternal(null);
        }

        internal void UpdateAllFieldsDisplayMode(FieldDisplayMode displayMode)
        {
            this.Document.ChangeAllFieldsDisplayModeInternal(displayMode);
        }
    }
}
