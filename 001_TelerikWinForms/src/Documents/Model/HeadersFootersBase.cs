/*
 * Groups the three variants of a section's header or footer: first, default and even. Each is a T
 * created on construction and never null afterwards. Each slot's Changed event is relayed as this
 * group's Changed, so one subscription sees edits to any variant's body. Measure, deep copying and
 * serialization act on all three slots.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Resources;

using System.Windows;

namespace Telerik.WinForms.Documents.Model
{
    public abstract class HeadersFootersBase<T> : ISupportShouldSerialize 
        where T : HeaderFooterBase, new()
    {
        private T first;
        private T _default;
        private T even;

        #region Constructors

        /// <summary>
        /// Each slot is filled through its setter, which hooks its Changed event. The group's own
        /// Changed fires then, while it has no subscribers yet.
        /// </summary>
        protected HeadersFootersBase()
        {
            this.First = new T();
            this.Default = new T();
            this.Even = new T();
        }

        #endregion

        public abstract HeadersFootersBase<T> CreateInstance();

        #region Properties

        [XamlCompositePropertySerializable]
        public T First
        {
            get
            {
                return this.first;
            }
            set
            {
                // Null is refused, so every slot always holds an instance.
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                this.SetHeaderFooterValue(ref this.first, value);
            }
        }

        [XamlCompositePropertySerializable]
        public T Default
        {
            get
            {
                return this._default;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                this.SetHeaderFooterValue(ref this._default, value);
            }
        }

        [XamlCompositePropertySerializable]
        public T Even
        {
            get
            {
                return this.even;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                this.SetHeaderFooterValue(ref this.even, value);
            }
        }

        /// <summary>
        /// True only when all three variants are linked to the previous section.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                return this.First.IsLinkedToPrevious && this.Default.IsLinkedToPrevious && this.Even.IsLinkedToPrevious;
            }
        }
        #endregion

        /// <summary>
        /// Compares by reference. It unhooks the old instance, hooks the new one and raises
        /// Changed; assigning the same instance again does nothing.
        /// </summary>
        private void SetHeaderFooterValue(ref T field, T value)
        {
            if (field != value)
            {
                this.DetachFromEvents(field);
                field = value;
                this.AttachToEvents(field);

                this.OnChanged(EventArgs.Empty);
            }
        }

        private void AttachToEvents(T headerFooter)
        {
            if (headerFooter != null)
            {
                headerFooter.Changed += this.HeaderFooter_Changed;
            }
        }

        private void DetachFromEvents(T headerFooter)
        {
            if (headerFooter != null)
            {
                headerFooter.Changed -= this.HeaderFooter_Changed;
            }
        }

        /// <summary>
        /// A change in any variant is reported with this group as sender, not the variant.
        /// </summary>
        private void HeaderFooter_Changed(object sender, EventArgs e)
        {
            this.OnChanged(EventArgs.Empty);
        }

        /// <summary>
        /// All three variants are measured against the same page face size.
        /// </summary>
        internal void Measure(SizeF pageFaceSize)
        {
            this.First.Measure(pageFaceSize);
            this.Default.Measure(pageFaceSize);
            this.Even.Measure(pageFaceSize);
        }

        /// <summary>
        /// The copy's fresh slots from CreateInstance are overwritten only for source variants that
        /// are not empty.
        /// </summary>
        public HeadersFootersBase<T> CreateDeepCopy()
        {
            HeadersFootersBase<T> result = this.CreateInstance();
            result.CopyPropertiesFrom(this);

            return result;
        }
        
        /// <summary>
        /// Only non-empty variants are copied, each as a deep copy; an empty source slot leaves
        /// this group's current instance in place. An unlinked variant whose body is empty also
        /// counts as empty and is skipped.
        /// </summary>
        public void CopyPropertiesFrom(HeadersFootersBase<T> fromHeadersFootersBase)
        {
            if (!fromHeadersFootersBase.First.IsEmpty)
            {
                this.First = (T)fromHeadersFootersBase.First.CreateDeepCopy();
            }
            if (!fromHeadersFootersBase.Default.IsEmpty)
            {
                this.Default = (T)fromHeadersFootersBase.Default.CreateDeepCopy();
            }
            if (!fromHeadersFootersBase.Even.IsEmpty)
            {
                this.Even = (T)fromHeadersFootersBase.Even.CreateDeepCopy();
            }
        }

        /// <summary>
        /// Yields first, then even, then default, skipping nulls.
        /// </summary>
        internal IEnumerable<HeaderFooterBase> GetAllNotNullHeadersFooters()
        {
            if (this.first != null)
            {
                yield return this.first;
            }

            if (this.even != null)
            {
                yield return this.even;
            }

            if (this._default != null)
            {
                yield return this._default;
            }
        }

        #region ISupportShouldSerialize Members

        /// <summary>
        /// Serialized only when at least one variant is unlinked.
        /// </summary>
        bool ISupportShouldSerialize.ShouldSerialize()
        {
            return !this.IsEmpty;
        }

        #endregion
        
        #region Events

        private EventHandler onChanged;
        /// <summary>
        /// Uses the same lock-free add and remove loop as HeaderFooterBase.
        /// </summary>
        public event EventHandler Changed
        {
            add
            {
                EventHandler current = this.onChanged;
                EventHandler h;
                do
                {
                    h = current;
                    EventHandler value2 = (EventHandler)Delegate.Combine(h, value);
                    current = System.Threading.Interlocked.CompareExchange(ref this.onChanged, value2, h);
                } while (current != h);
            }
            remove
            {
                EventHandler current = this.onChanged;
                EventHandler h;
                do
                {
                    h = current;
                    EventHandler value2 = (EventHandler)Delegate.Remove(h, value);
                    current = System.Threading.Interlocked.CompareExchange(ref this.onChanged, value2, h);
                } while (current != h);
            }
        }

        protected virtual void OnChanged(EventArgs e)
        {
            if (this.onChanged != null)
            {
                this.onChanged(this, e);
            }
        }
        #endregion
    }
}
