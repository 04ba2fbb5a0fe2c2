using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The records a document's merge fields take their values from, with a current record that
    /// the preview moves through.
    /// </summary>
    public class MailMergeDataSource
    {
        private IEnumerable itemsSource;
        private List<object> items = new List<object>();
        private int currentItemIndex = -1;

        public event EventHandler ItemsSourceChanged;

        public event EventHandler CurrentItemChanged;

        public IEnumerable ItemsSource
        {
            get
            {
                return this.itemsSource;
            }
            set
            {
                if (this.itemsSource == value)
                {
                    return;
                }

                this.itemsSource = value;
                this.items = value == null ? new List<object>() : value.Cast<object>().ToList();
                this.OnItemsSourceChanged();
                this.SetCurrentItemIndex(this.items.Count > 0 ? 0 : -1);
            }
        }

        public int CurrentItemIndex
        {
            get { return this.currentItemIndex; }
        }

        public object CurrentItem
        {
            get { return this.currentItemIndex >= 0 && this.currentItemIndex < this.items.Count ? this.items[this.currentItemIndex] : null; }
        }

        public bool MoveToFirst()
        {
            return this.MoveToIndex(0);
        }

        public bool MoveToLast()
        {
            return this.MoveToIndex(this.items.Count - 1);
        }

        public bool MoveToNext()
        {
            return this.MoveToIndex(this.currentItemIndex + 1);
        }

        public bool MoveToPrevious()
        {
            return this.MoveToIndex(this.currentItemIndex - 1);
        }

        /// <summary>Makes the record at the index the current one; false (nothing changes) when there is none there.</summary>
        public bool MoveToIndex(int index)
        {
            if (index < 0 || index >= this.items.Count)
            {
                return false;
            }

            this.SetCurrentItemIndex(index);
            return true;
        }

        private void SetCurrentItemIndex(int index)
        {
            if (this.currentItemIndex == index)
            {
                return;
            }

            this.currentItemIndex = index;
            EventHandler handler = this.CurrentItemChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        private void OnItemsSourceChanged()
        {
            EventHandler handler = this.ItemsSourceChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>A document element added to a document or removed from it.</summary>
    public class DocumentElementAddedEventArgs : EventArgs
    {
        public DocumentElementAddedEventArgs(DocumentElement documentElement)
        {
            this.DocumentElement = documentElement;
        }

        public DocumentElement DocumentElement { get; private set; }
    }

    public class DocumentElementRemovedEventArgs : EventArgs
    {
        public DocumentElementRemovedEventArgs(DocumentElement documentElement)
        {
            this.DocumentElement = documentElement;
        }

        public DocumentElement DocumentElement { get; private set; }
    }

    /// <summary>The kind of a field as the document's range checks see it.</summary>
    public enum FieldTypes
    {
        /// <summary>A field whose code was not understood.</summary>
        InvalidField,
        MergeField,
        Other
    }

    /// <summary>What a field that holds another field in a property is read back from: the property's name and the nested field.</summary>
    public class FieldPropertySetter
    {
        public FieldPropertySetter()
        {
        }

        public FieldPropertySetter(string propertyName, Field nestedFieldValue)
        {
            this.PropertyName = propertyName;
            this.NestedFieldValue = nestedFieldValue;
        }

        [XamlSerializable]
        public string PropertyName { get; set; }

        [XamlSerializable]
        public Field NestedFieldValue { get; set; }
    }

    /// <summary>Where footnotes and endnotes are put in: at the caret, numbered with the rest of the document.</summary>
    internal enum FootnoteType
    {
        DocumentMeasurement
    }

    /// <summary>
    /// Who may edit what: a permission for everyone, a group or a person (by the name the
    /// permission range carries).
    /// </summary>
    public class PermissionInfo
    {
        public const string EveryoneName = "Everyone";

        public PermissionInfo(string name, PermissionType type, string displayName)
        {
            this.Name = name;
            this.Type = type;
            this.DisplayName = displayName;
        }

        public string Name { get; private set; }
        public PermissionType Type { get; private set; }
        public string DisplayName { get; private set; }

        public static PermissionInfo CreateEveryonePermissionInfo()
        {
            return new PermissionInfo(EveryoneName, PermissionType.Everyone, EveryoneName);
        }

        /// <summary>Whether the user may edit a range of the permission: everyone's ranges, the user's group's and the user's own.</summary>
        public static bool CurrentUserHasAccess(PermissionRangeInfo info, UserInfo currentUser)
        {
            switch (info.Type)
            {
                case PermissionType.Everyone:
                    return true;
                case PermissionType.Group:
                    return currentUser != null && string.Equals(currentUser.Group, info.Name, StringComparison.OrdinalIgnoreCase);
                default:
                    return currentUser != null && string.Equals(currentUser.Username, info.Name, StringComparison.OrdinalIgnoreCase);
            }
        }
    }

    public class PermissionInfoCollection : System.Collections.ObjectModel.ObservableCollection<PermissionInfo>
    {
    }
}
