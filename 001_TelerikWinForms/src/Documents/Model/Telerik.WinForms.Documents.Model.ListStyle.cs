/*
 * Describes list formatting as an ordered collection of level styles plus two optional style-name
 * links; an ID of -1 means that ListManager has not assigned an ID yet. The copy constructors
 * deep-copy each level and both links, but they keep neither IsDefault nor, unless an ID is given,
 * the source's ID. Equality compares the levels in order and both links while ignoring ID and
 * IsDefault, which lets ListManager tell an ID clash between different styles apart from a
 * harmless repeat. Setting StyleLink or IsDefault to a different value raises the matching event.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows.Markup;
    using Telerik.WinForms.Documents.Utils;

    /// <summary>
    /// Levels is the XAML content property, so level elements written directly inside a ListStyle
    /// element fill the Levels collection.
    /// </summary>
    [ContentProperty("Levels")]
    public class ListStyle
    {
        /// <summary>
        /// There are 9 list levels, from 0 to 8. 
        /// </summary>
        public static readonly int ListLevels = 9;

        private bool isDefault;
        string styleLink;

        /// <summary>
        /// Stays -1 until ListManager assigns an ID, and is hidden from designers and IntelliSense.
        /// </summary>
        [Browsable(false), XamlSerializable]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int ID
        {
            get;
            set;
        }

        /// <summary>
        /// Can be replaced as a whole; this class does not fix the number of levels at ListLevels.
        /// </summary>
        [XamlSerializable]
        public NotifiableCollection<ListLevelStyle> Levels
        {
            get;
            set;
        }

        [XamlSerializable]
        public string StyleLink
        {
            get
            {
                return styleLink;
            }
            set
            {
                // Only a real change raises StyleLinkChanged; assigning the same string again
                // raises nothing.
                if (this.styleLink != value)
                {
                    this.styleLink = value;
                    this.OnStyleLinkChanged();
                }
            }
        }

        /// <summary>
        /// When set, ListManager.GetProperListStyle follows this link instead of using this style.
        /// Unlike StyleLink, changing it raises no event.
        /// </summary>
        [XamlSerializable]
        public string NumStyleLink
        {
            get;
            set;
        }

        [XamlSerializable]
        public bool IsDefault
        {
            get
            {
                return isDefault;
            }
            set
            {
                if (isDefault != value)
                {
                    isDefault = value;
                    OnIsDefaultChanged();
                }
            }
        }

        public ListStyle()
            : this((int?)null)
        {
        }

        /// <summary>
        /// A null id leaves ID at -1, which RegisterListStyleIfNecessary replaces with a fresh ID.
        /// </summary>
        public ListStyle(int? id)
        {
            this.ID = -1;
            if (id.HasValue)
            {
                this.ID = id.Value;
            }
            this.Levels = new NotifiableCollection<ListLevelStyle>();
        }

        /// <summary>
        /// Copies each level through ListLevelStyle's copy constructor, plus both links. ID resets
        /// to -1 and IsDefault stays false, so registering the copy gives it a new ID.
        /// </summary>
        public ListStyle(ListStyle source)
        {
            this.ID = -1;
            this.Levels = new NotifiableCollection<ListLevelStyle>(source.Levels.Select(l => new ListLevelStyle(l)));
            this.NumStyleLink = source.NumStyleLink;
            this.StyleLink = source.StyleLink;
        }

        /// <summary>
        /// The same deep copy, but it takes the given ID instead of -1.
        /// </summary>
        public ListStyle(int id, ListStyle source)
        {
            this.ID = id;
            this.Levels = new NotifiableCollection<ListLevelStyle>(source.Levels.Select(l => new ListLevelStyle(l)));
            this.NumStyleLink = source.NumStyleLink;
            this.StyleLink = source.StyleLink;
        }

        /// <summary>
        /// Value equality over the levels, position by position, and both links. For example,
        /// styles with IDs 2 and 5 but the same levels and links are equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            ListStyle other = obj as ListStyle;
            if (other == null)
            {
                return false;
            }

            if (this.Levels.Count != other.Levels.Count)
            {
                return false;
            }

            for (int i = 0; i < this.Levels.Count; i++)
            {
                if (!this.Levels[i].Equals(other.Levels[i]))
                {
                    return false;
                }
            }

            if (this.StyleLink != other.StyleLink)
            {
                return false;
            }

            if (this.NumStyleLink != other.NumStyleLink)
            {
                return false;
            }

            return true;
        }

        public override int GetHashCode()
        {
            // Hashes only the levels, so styles that differ only in their links can share a hash
            // code; Equals still tells them apart.
            return TelerikHelper.GetCombinedHashCode(this.Levels.ToArray());
        }

        internal event EventHandler StyleLinkChanged;

        internal virtual void OnStyleLinkChanged()
        {
            if (this.StyleLinkChanged != null)
            {
                this.StyleLinkChanged(this, EventArgs.Empty);
            }
        }

        internal event EventHandler IsDefaultChanged;

        internal virtual void OnIsDefaultChanged()
        {
            if (this.IsDefaultChanged != null)
            {
                this.IsDefaultChanged(this, EventArgs.Empty);
            }
        }
    }
}
