/*
 * Represents one tab stop as a type, a position and a leader, and reports each change of these
 * through PropertyChanged and, when the stop belongs to a TabStopCollection, through that
 * collection's NotifyPropertyChange. A stop can be attached to one collection only: SetOwner
 * refuses a second owner until the first is cleared with null. Equality compares the three values
 * exactly, while AreClose treats positions less than TabStopPresicion apart as the same spot.
 */
using Telerik.WinForms.Documents.Utils;
using System;
using System.ComponentModel;
using System.Diagnostics;

namespace Telerik.WinForms.Documents.Model
{
    [DebuggerDisplay("TabStopType = {TabStopType}, Position = {Position}, TabStopLeader = {TabStopLeader}")]
    public class TabStop : INotifyPropertyChanged
    {
        /// <summary>
        /// Tolerance used by AreClose; two positions count as close only when they differ by
        /// strictly less than this value.
        /// </summary>
        private const double TabStopPresicion = 1.0;
        TabStopType tabStopType;
        double position;
        /// <summary>
        /// Collection the stop belongs to, set through SetOwner; OnPropertyChanged forwards every
        /// change to it.
        /// </summary>
        TabStopCollection owner;
        TabStopLeader tabStopLeader;

        [XamlSerializable()]
        public TabStopType TabStopType
        {
            get
            {
                return tabStopType;
            }
            set
            {
                if (tabStopType != value)
                {
                    this.tabStopType = value;
                    this.OnPropertyChanged(new PropertyChangedEventArgs("TabStopType"));
                }
            }
        }

        [XamlSerializable(TabStopLeader.None)]
        public TabStopLeader TabStopLeader
        {
            get
            {
                return tabStopLeader;
            }
            set
            {
                if (this.tabStopLeader != value)
                {
                    this.tabStopLeader = value;
                    this.OnPropertyChanged(new PropertyChangedEventArgs("TabStopLeader"));
                }
            }
        }

        /// <summary>How text aligns on the stop (its type).</summary>
        internal TabStopType Alignment
        {
            get { return this.TabStopType; }
        }

        /// <summary>The character that fills the space before the stop (its leader).</summary>
        internal TabStopLeader Leader
        {
            get { return this.TabStopLeader; }
        }

        /// <summary>The offset of a dashed leader's pattern; the editor draws leaders from their start, so it stays 0 unless set.</summary>
        internal double DashOffset { get; set; }

        [XamlSerializable()]
        public double Position
        {
            get
            {
                return position;
            }
            set
            {
                if (position != value)
                {
                    this.position = value;
                    this.OnPropertyChanged(new PropertyChangedEventArgs("Position"));
                }
            }
        }

        public TabStop()
        { }

        /// <summary>
        /// Assigns the fields directly, so no PropertyChanged event or owner notification is raised
        /// during construction.
        /// </summary>
        public TabStop(TabStopType tabStopType, double position, TabStopLeader tabStopLeader = TabStopLeader.None)
        {
            this.tabStopType = tabStopType;
            this.position = position;
            this.tabStopLeader = tabStopLeader;
        }

        /// <summary>
        /// Passing null always detaches the stop; passing a collection while one is already set
        /// throws, so a stop must be detached from one collection before it joins another.
        /// </summary>
        internal void SetOwner(TabStopCollection tabStopCollection)
        {
            if (this.owner != null && tabStopCollection != null)
                throw new InvalidOperationException("Cannot reuse TabStops.");

            this.owner = tabStopCollection;
        }

        /// <summary>
        /// The clone is a new object with no owner and no PropertyChanged subscribers, so it can be
        /// added to a collection where this instance could not.
        /// </summary>
        public TabStop Clone()
        {
            return new TabStop(this.tabStopType, this.position, this.tabStopLeader);
        }
        public static bool operator ==(TabStop left, TabStop right)
        {
            // Object.Equals is used rather than ==, which would call this operator again; two null
            // operands compare equal, and exactly one null operand does not.
            if (Object.Equals(left, null))
                return Object.Equals(right, null);

            return left.Equals(right);
        }
        
        public static bool operator !=(TabStop left, TabStop right)
        {
            return !(left == right);
        }
        
        public override bool Equals(object obj)
        {
            TabStop other = obj as TabStop;
            if (other == null)
                return false;

            // Position is compared exactly here; AreClose provides the tolerant comparison.
            return this.tabStopType == other.tabStopType &&
                this.position == other.position &&
                this.tabStopLeader == other.tabStopLeader;         
        }
        
        public override int GetHashCode()
        {
            return this.tabStopType.GetHashCode() ^
                this.position.GetHashCode() ^
                this.tabStopLeader.GetHashCode();
        }

        /// <summary>
        /// Occurs when a property is changed.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Called when the value of a property changes.
        /// </summary>
        /// <param name="args"></param>
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs args)
        {
            // The owning collection is notified first, then the stop's own subscribers.
            if (owner != null)
                owner.NotifyPropertyChange(args);

            if (this.PropertyChanged != null)
                this.PropertyChanged(this, args);
        }

        /// <summary>
        /// For example, positions 10.0 and 10.6 differ by 0.6 and are close, while 10.0 and 11.0
        /// differ by exactly 1.0 and are not; type and leader play no part.
        /// </summary>
        internal static bool AreClose(TabStop first, TabStop second)
        {
            return Math.Abs(first.Position - second.Position) < TabStopPresicion;
        }
    }
}
