/*
 * Wraps a table StyleDefinition together with the style group it belongs to. Replacing the
 * definition raises PropertyChanged. Items sort by UIPriority and then by DisplayName.
 */
using System;
using System.ComponentModel;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    public class TableStyleItemData : INotifyPropertyChanged, IComparable<TableStyleItemData>
    {
        private StyleDefinition styleDefinition;

        /// <summary>
        /// Public callers can only create items in the CustomTable group.
        /// </summary>
        public TableStyleItemData(StyleDefinition styleDefinition)
            : this(styleDefinition, TableStyleGroups.CustomTable)
        { }

        internal TableStyleItemData(StyleDefinition styleDefinition, TableStyleGroup tableStyleGroup)
        {
            this.StyleDefinition = styleDefinition;
            this.TableStyleGroup = tableStyleGroup;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        public StyleDefinition StyleDefinition
        {
            get
            {
                return this.styleDefinition;
            }
            set
            {
                // Reference comparison, so assigning the same instance raises no notification.
                if (this.styleDefinition != value)
                {
                    this.styleDefinition = value;
                    OnPropertyChanged("StyleDefinition");
                }
            }
        }

        internal TableStyleGroup TableStyleGroup { get; private set; }

        public string TableStyleGroupName
        {
            get
            {
                return this.TableStyleGroup.GroupName;
            }
        }

        /// <summary>
        /// A null argument returns -1, which orders this item before null. Otherwise the lower
        /// UIPriority comes first (3 versus 5 gives -2), and equal priorities are ordered by
        /// DisplayName.
        /// </summary>
        public int CompareTo(TableStyleItemData other)
        {
            if (other == null)
            {
                return -1;
            }
            int delta = this.StyleDefinition.UIPriority - other.StyleDefinition.UIPriority;
            if (delta != 0)
            {
                return delta;
            }
            return this.StyleDefinition.DisplayName.CompareTo(other.StyleDefinition.DisplayName);
        }

        private void OnPropertyChanged(string propertyName)
        {
            // Skipped when there are no subscribers.
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
