/*
 * Holds one header or footer. It is either linked to the previous section and has no body, or it
 * owns its own RadDocument body. Linking and the body stay in step: assigning a non-null body
 * unlinks, and linking drops the body. Content changes in the body are raised again as this
 * object's Changed event, which HeadersFootersBase relays further up. Measure sizes the body to a
 * page width.
 */
using System;
using System.Drawing;
using System.Resources;

using System.Windows;

namespace Telerik.WinForms.Documents.Model
{
    public abstract class HeaderFooterBase : ISupportShouldSerialize
    {
        private RadDocument body;
        /// <summary>
        /// Starts linked, so a new header or footer has no body until one is assigned or it is
        /// unlinked.
        /// </summary>
        private bool isLinkedToPrevious = true;
        #region Constructors

        protected HeaderFooterBase()
        {
        }

        /// <summary>
        /// A linked source leaves this instance linked with no body. An unlinked source has its
        /// body deep-copied, and assigning that body unlinks this instance.
        /// </summary>
        protected HeaderFooterBase(HeaderFooterBase headerFooterBase)
        {
            if (headerFooterBase == null)
            {
                throw new ArgumentNullException("headerFooterBase");
            }
            if (headerFooterBase.IsLinkedToPrevious)
            {
                this.IsLinkedToPrevious = true;
            }
            else
            {
                this.Body = headerFooterBase.Body.CreateDeepCopy(false);
            }
        }

        #endregion

        public abstract HeaderFooterBase CreateInstance();

        /// <summary>
        /// The header/footer of a merged copy of the document shows the current record: the
        /// fields of its body are worked out again.
        /// </summary>
        internal void ResetFirstHeaderFooterSectionType()
        {
            if (this.Body != null)
            {
                this.Body.UpdateAllFieldsInternal(null);
            }
        }

        #region Properties

        /// <summary>The document the header or footer shows: its body.</summary>
        internal RadDocument Document
        {
            get { return this.Body; }
        }

        [XamlCompositePropertySerializable]
        public RadDocument Body
        {
            get
            {
                // An unlinked header or footer always has a body: the first read creates an empty
                // RadDocument without raising Changed.
                if (this.body == null && !this.IsLinkedToPrevious)
                {
                    this.SetBody(new RadDocument(), false);
                }
                return this.body;
            }
            set
            {
                this.SetBody(value, true);
            }
        }
        /// <summary>
        /// The body's desired width, with its height capped at the height passed to Measure.
        /// </summary>
        public SizeF Size { get; private set;}

        internal SizeF ContentSize { get; private set; }

        [XamlSerializable(true)]
        public bool IsLinkedToPrevious
        {
            get
            {
                return this.isLinkedToPrevious;
            }
            set
            {
                if (value != this.isLinkedToPrevious)
                {
                    // The flag is stored before Body = null so that SetBody's null check, which
                    // allows null only when linked, passes.
                    this.isLinkedToPrevious = value;
                    if (this.isLinkedToPrevious)
                    {
                        this.Body = null;
                    }
                }
            }
        }

        /// <summary>
        /// A linked header or footer counts as empty; otherwise the body's own emptiness decides.
        /// </summary>
        public virtual bool IsEmpty
        {
            get
            {
                if (!this.IsLinkedToPrevious && this.Body != null)
                {
                    return this.Body.IsEmpty;
                }
                else
                {
                    return true;
                }
            }
        }

        #endregion

        /// <summary>
        /// Unhooks the old document's content event, hooks the new one, and sets the link flag to
        /// whether the body is null, so assigning any document unlinks. Null is refused unless the
        /// instance is already linked. Changed is raised only when the instance really changes and
        /// the caller asks for it.
        /// </summary>
        private void SetBody(RadDocument body, bool raiseChangedEvent)
        {
            if (body == null && !this.IsLinkedToPrevious)
            {
                throw new ArgumentNullException("body");
            }
            if (this.body != body)
            {
                this.DetachFromBodyDocumentEvents();
                this.body = body;
                this.AttachToBodyDocumentEvents();
                this.isLinkedToPrevious = this.body == null;

                if (raiseChangedEvent)
                {
                    this.OnChanged(EventArgs.Empty);
                }
            }
            // Runs even when the body is unchanged, so any body passed through here uses the main
            // document's style properties.
            if (this.body != null)
            {
                this.body.ShouldUseMainDocumentStyleProperties = true;
            }
        }

        private void DetachFromBodyDocumentEvents()
        {
            if (this.body != null)
            {
                this.body.DocumentContentChanged -= this.BodyDocument_DocumentContentChanged;
            }
        }

        private void AttachToBodyDocumentEvents()
        {
            if (this.body != null)
            {
                this.body.DocumentContentChanged += this.BodyDocument_DocumentContentChanged;
            }
        }

        private void BodyDocument_DocumentContentChanged(object sender, EventArgs e)
        {
            this.OnChanged(EventArgs.Empty);
        }

        /// <summary>
        /// The body is measured with unlimited height (RadDocument.MAX_DOCUMENT_SIZE.Height) and
        /// then clipped. For measureSize 600 x 100 and a desired size of 580 x 150, Size becomes
        /// 580 x 100, and ContentSize is that size minus the body's FlowModePadding. Reading Body
        /// here creates an empty body for an unlinked instance that had none. A linked instance
        /// keeps its old sizes.
        /// </summary>
        internal void Measure(SizeF measureSize)
        {
            if (this.Body != null)
            {
                this.Body.Measure(new SizeF(measureSize.Width, RadDocument.MAX_DOCUMENT_SIZE.Height));
                this.Size = new SizeF(this.body.DesiredSize.Width, System.Math.Min(this.body.DesiredSize.Height, measureSize.Height));
                this.ContentSize = new SizeF(
                    this.Size.Width - this.body.FlowModePadding.Horizontal,
                    this.Size.Height - this.body.FlowModePadding.Vertical);
            }
        }

        protected virtual void CopyPropertiesFromOverride(HeaderFooterBase fromHeaderFooter)
        {
        }
        
        /// <summary>
        /// The link flag is copied first, which drops this body when the instance becomes linked. A
        /// deep copy of the source body, if any, is then assigned, which unlinks this instance.
        /// Reading the source's Body can create an empty body on an unlinked source.
        /// </summary>
        public void CopyPropertiesFrom(HeaderFooterBase fromElement)
        {
            this.IsLinkedToPrevious = fromElement.IsLinkedToPrevious;
            
            if (fromElement.Body != null)
            {
                this.Body = fromElement.Body.CreateDeepCopy(false);
            }

            this.CopyPropertiesFromOverride(fromElement);            
        }
        
        public HeaderFooterBase CreateDeepCopy()
        {
            HeaderFooterBase result = CreateInstance();

            result.CopyPropertiesFrom(this);

            return result;
        }

        #region ISupportShouldSerialize Members

        /// <summary>
        /// A linked instance is always empty, so this returns false for it and true for every
        /// unlinked one.
        /// </summary>
        bool ISupportShouldSerialize.ShouldSerialize()
        {
            if (this.IsLinkedToPrevious)
            {
                return !this.IsEmpty;
            }
            return true;
        }

        #endregion
        #region Events

        private EventHandler onChanged;
        /// <summary>
        /// Lock-free add and remove. Each retries the combine until CompareExchange finds the
        /// delegate unchanged since it was read, so subscriptions made at the same time are not
        /// lost.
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
