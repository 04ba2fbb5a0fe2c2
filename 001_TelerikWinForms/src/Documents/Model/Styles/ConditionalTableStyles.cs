using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// The conditional parts of a table style (first row, banded rows ...), each a style of its
    /// own whose owner is the table style. Changes raise CollectionChanged.
    /// </summary>
    public class ConditionalTableStylesCollection : IEnumerable<StyleDefinition>, INotifyCollectionChanged
    {
        private readonly Dictionary<ConditionalTableStyleTypes, StyleDefinition> styles = new Dictionary<ConditionalTableStyleTypes, StyleDefinition>();
        private readonly StyleDefinition owner;

        public ConditionalTableStylesCollection(StyleDefinition owner)
        {
            this.owner = owner;
        }

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        public int Count
        {
            get { return this.styles.Count; }
        }

        public ICollection<ConditionalTableStyleTypes> Keys
        {
            get { return this.styles.Keys; }
        }

        public StyleDefinition this[ConditionalTableStyleTypes type]
        {
            get { return this.styles[type]; }
        }

        public bool ContainsKey(ConditionalTableStyleTypes type)
        {
            return this.styles.ContainsKey(type);
        }

        /// <summary>Sets the style of a conditional part (replacing one there).</summary>
        public void Add(ConditionalTableStyleTypes type, StyleDefinition style)
        {
            style.OwnerStyle = this.owner;
            this.styles[type] = style;
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, new KeyValuePair<ConditionalTableStyleTypes, StyleDefinition>(type, style)));
        }

        public bool Remove(ConditionalTableStyleTypes type)
        {
            StyleDefinition style;
            if (!this.styles.TryGetValue(type, out style))
            {
                return false;
            }

            this.styles.Remove(type);
            style.OwnerStyle = null;
            this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, new KeyValuePair<ConditionalTableStyleTypes, StyleDefinition>(type, style)));
            return true;
        }

        /// <summary>The styles of the parts.</summary>
        public IEnumerator<StyleDefinition> GetEnumerator()
        {
            return this.styles.Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        private void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            NotifyCollectionChangedEventHandler handler = this.CollectionChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }
    }

    /// <summary>A conditional part of a table style as a pair, the form styles are stored in.</summary>
    public class ConditionalTableStyleInfo
    {
        public ConditionalTableStyleInfo()
        {
        }

        public ConditionalTableStyleInfo(ConditionalTableStyleTypes type, StyleDefinition style)
        {
            this.Type = type;
            this.Style = style;
        }

        [XamlSerializable]
        public ConditionalTableStyleTypes Type { get; set; }

        [XamlSerializable]
        public StyleDefinition Style { get; set; }
    }

    /// <summary>
    /// Which band a table cell falls in. Bands of bandSize columns (rows) count from the first
    /// column (row) after the header column (row) when the table style has one; the first band is
    /// odd. The last column (row) of a style that has one is in no band.
    /// </summary>
    internal static class ConditionalFormatingHelper
    {
        /// <summary>1 when the column is in an odd band, 0 when in an even one.</summary>
        public static int IsOddColumnBandingIndex(int index, int count, int bandSize, TableLook tableLook, bool hasFirst, bool hasLast)
        {
            return IsOddBand(index, bandSize, tableLook.ApplyFirstColumn && hasFirst) ? 1 : 0;
        }

        /// <summary>1 when the row is in an odd band, 0 when in an even one.</summary>
        public static int IsOddRowBandingIndex(int index, int count, int bandSize, TableLook tableLook, bool hasFirst, bool hasLast)
        {
            return IsOddBand(index, bandSize, tableLook.ApplyFirstRow && hasFirst) ? 1 : 0;
        }

        public static bool IsOddLeftTopOuterIndex(int index, int count, int bandSize, bool hasFirst, bool hasLast)
        {
            return IsBandStart(index, bandSize, hasFirst);
        }

        public static bool IsOddRightBottomOuterIndex(int index, int count, int bandSize, bool hasFirst, bool hasLast)
        {
            return IsBandEnd(index, count, bandSize, hasFirst, hasLast);
        }

        public static bool IsEvenLeftTopOuterIndex(int index, int count, int bandSize, bool hasFirst, bool hasLast)
        {
            return IsBandStart(index, bandSize, hasFirst);
        }

        public static bool IsEvenRightBottomOuterIndex(int index, int count, int bandSize, bool hasFirst, bool hasLast)
        {
            return IsBandEnd(index, count, bandSize, hasFirst, hasLast);
        }

        /// <summary>
        /// Whether a change of a conditional part touches a cell: a change of the whole style does;
        /// a part's change does where the cell's mask marks that part (a mask with no mark is not
        /// worked out yet, so the cell is updated).
        /// </summary>
        public static bool ShouldUpdateStyleProperty(byte[] mask, ConditionalTableStyleTypes? type)
        {
            if (type == null || mask == null || mask.All(b => b == 0))
            {
                return true;
            }

            int index = (int)type.Value;
            return index < mask.Length && mask[index] != 0;
        }

        private static int Offset(int index, bool hasFirst)
        {
            return hasFirst ? index - 1 : index;
        }

        private static bool IsOddBand(int index, int bandSize, bool excludeFirst)
        {
            int offset = Offset(index, excludeFirst);
            return bandSize <= 0 || offset < 0 || (offset / bandSize) % 2 == 0;
        }

        private static bool IsBandStart(int index, int bandSize, bool hasFirst)
        {
            int offset = Offset(index, hasFirst);
            return bandSize <= 0 || offset <= 0 || offset % bandSize == 0;
        }

        private static bool IsBandEnd(int index, int count, int bandSize, bool hasFirst, bool hasLast)
        {
            int offset = Offset(index, hasFirst);
            int lastBanded = hasLast ? count - 2 : count - 1;
            return bandSize <= 0 || index >= lastBanded || offset % bandSize == bandSize - 1;
        }
    }
}
