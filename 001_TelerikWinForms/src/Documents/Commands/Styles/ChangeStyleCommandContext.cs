/*
 * Contexts for style-changing commands. The base keeps, keyed by hierarchical index, the old
 * values in ValueBox wrappers and the old revision information, both dictionaries being filled by
 * the commands that use them. The property context adds the new value, whose setter is internal so
 * code within the assembly can replace it.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.Commands.Styles
{
    internal class ChangeStyleCommandBaseContext<T> : DocumentCommandContextBase
    {
        public Dictionary<HierarchicalIndex, ValueBox<T>> IndexToOldValues
        {
            get;
            set;
        }

        public Dictionary<HierarchicalIndex, RevisionInfo> IndexToOldRevisionInfos
        {
            get;
            set;
        }

        public ChangeStyleCommandBaseContext(RadDocument document)
            : base(document)
        {
        }
    }

    internal abstract class ChangeStylePropertyCommandContext<TProperty> : ChangeStyleCommandBaseContext<TProperty>
    {
        public ValueBox<TProperty> NewValue
        {
            get;
            internal set;
        }

        public ChangeStylePropertyCommandContext(RadDocument document, ValueBox<TProperty> newValue)
            : base(document)
        {
            this.NewValue = newValue;
        }
    }
}
