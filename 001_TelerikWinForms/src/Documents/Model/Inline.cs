using System;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model
{
    public abstract class Inline : DocumentElement
    {
        /// <summary>The paragraph the inline is in, or null.</summary>
        public Paragraph Paragraph
        {
            get { return this.Parent as Paragraph; }
        }

        /// <summary>Where the inline stands in its document, comparable with other inlines (document order).</summary>
        internal InlinePosition Position
        {
            get { return new InlinePosition(this); }
        }

        /// <summary>The inline's place in its document as a path of child indexes (document order).</summary>
        internal HierarchicalIndex Index
        {
            get { return InlinePosition.GetPath(this); }
        }

        /// <summary>Whether the inline stands in a table of contents (inclusive: its own markers count too).</summary>
        internal bool IsInsideToc(bool inclusive)
        {
            return TableOfContentsField.IsInsideToc(this, inclusive);
        }

        private HyperlinkTargets? targetInternal;
        private string urlInternal;

        public Inline()
        {
        }

        internal HyperlinkTargets TargetInternal
        {
            get
            {
                // An unset target reads as Blank, so copying an inline that never had a target
                // stores an explicit Blank.
                return this.targetInternal ?? HyperlinkTargets.Blank;
            }

            set
            {
                this.targetInternal = value;
            }
        }

        internal string URLInternal
        {
            get
            {
                return this.urlInternal;
            }

            set
            {
                this.urlInternal = value;
            }
        }

        /// <summary>
        /// Gets the field range start of the field currently this instance is nested in.
        /// </summary>
        public FieldRangeStartBase FieldStart
        {
            get
            {
                RadDocument rootDocument = this.GetRootDocument();
                if (rootDocument == null)
                {
                    return null;
                }
                return rootDocument.GetFieldStart(this);
            }
            // The setter ignores its value; it exists only so the property appears writable while
            // hidden from editors and designers.
            [EditorBrowsable(EditorBrowsableState.Never)]
            [Browsable(false)]
            set
            {
            }
        }

        /// <summary> Gets whether or not this document element is copyable. </summary>
        public virtual bool IsCopyable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Indicates if the Inline is nested in a hyperlink field.
        /// </summary>
        internal bool IsInHyperlink
        {
            get
            {
                // A URL stored directly on the inline takes precedence over any enclosing
                // hyperlink field.
                if (this.IsHyperlinkInternal)
                {
                    return true;
                }

                var rootDocument = this.GetRootDocument();
                if (rootDocument == null)
                {
                    return false;
                }

                return rootDocument.IsInHyperlink(this);
            }
        }

        /// <summary>
        /// Gets the target of the hyperlink.  If the Inline is not part
        /// of a hyperlink, it will return Blank.
        /// </summary>
        internal HyperlinkTargets HyperlinkTarget
        {
            get
            {
                if (this.IsHyperlinkInternal)
                {
                    return this.TargetInternal;
                }
                // Inside a hyperlink whose nearest field start is not a HyperlinkRangeStart, this
                // falls through to Blank.
                if (this.IsInHyperlink)
                {
                    var fieldStart = this.FieldStart as HyperlinkRangeStart;
                    if (fieldStart != null)
                    {
                        return fieldStart.HyperlinkInfo.Target;
                    }
                }

                return HyperlinkTargets.Blank;
            }
        }

        /// <summary>
        /// Gets the URL of the hyperlink.  If the inline is not part of
        /// a hyperlink, String.Empty is returned.
        /// </summary>
        internal string HyperlinkURL
        {
            get
            {
                if (this.IsHyperlinkInternal)
                {
                    // Never null or empty here, because IsHyperlinkInternal requires a non-empty
                    // URL.
                    return this.URLInternal;
                }
                // As with the target, a non-hyperlink field start yields String.Empty rather than
                // null.
                if (this.IsInHyperlink)
                {
                    var fieldStart = this.FieldStart as HyperlinkRangeStart;
                    if (fieldStart != null)
                    {
                        return fieldStart.HyperlinkInfo.NavigateUri;
                    }
                }

                return string.Empty;
            }
        }

        internal bool IsHyperlinkInternal
        {
            get
            {
                // Both null and an empty string mean the inline carries no hyperlink of its own.
                return !string.IsNullOrEmpty(this.URLInternal);
            }
        }

        protected abstract void CopyContentFromOverride(DocumentElement fromElement);

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            Inline inline = (Inline)fromElement;
            // Copies the raw URL and the resolved target, so the copy behaves the same even if the
            // source target was unset.
            this.URLInternal = inline.URLInternal;
            this.TargetInternal = inline.TargetInternal;
        }

        /// <summary>
        /// Copy element from start position to end position.
        /// </summary>
        public virtual Inline CopyFromPositionToEndOfInline(DocumentPosition startPosition, DocumentPosition endPosition)
        {          
            return (Inline)this.CreateElementCopy();
        }

        /// <summary>
        /// Copy element from start position to end position.
        /// </summary>
        public virtual Inline CopyFromStartOfInlineToEndPosition(DocumentPosition endPosition)
        {
            // The base returns null; only derived inlines that can be split produce a partial
            // copy.
            return null;
        }

        /// <summary>
        /// Copies the content from a given element.
        /// </summary>
        /// <param name="fromElement">The document element to copy from.</param>
        public void CopyContentFrom(DocumentElement fromElement)
        {
            if (fromElement == null)
            {
                // A NullReferenceException is thrown deliberately rather than
                // ArgumentNullException, so callers catching by type must expect it.
                throw new NullReferenceException("FromElement must not be null.");
            }

            // Copying onto itself would read content while overwriting it, so it is rejected.
            if (object.ReferenceEquals(fromElement, this))
            {
                throw new InvalidOperationException("Cannot copy content to element itself.");
            }

            this.CopyContentFromOverride(fromElement);
        }
    }
}
