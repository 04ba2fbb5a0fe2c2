namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.ComponentModel;
    using Telerik.WinForms.Documents.Layout;

    /// <summary>
    /// Represents a hyperlink that could be attached to a document element. 
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use HyperlinkRangeStart/HyperlinkRangeEnd inlines instead.")]
    public class Hyperlink : Span
    {
        /// <summary>
        /// Gets or sets the URL from which the element associated with this hyperlink will be obtained. 
        /// </summary>
        [XamlSerializable]
        public string URL
        {
            get
            {
                // Only forwards to the inherited URLInternal.
                return this.URLInternal;
            }

            set
            {
                this.URLInternal = value;
            }
        }

        /// <summary>
        /// Gets or sets the hyperlink target, i.e. it defines the source/target relations for the hyperlink.
        /// </summary>
        /// <value>The target.</value>
        [XamlSerializable]
        public HyperlinkTargets Target
        {
            get
            {
                // Reads and writes the same TargetInternal that the constructor sets.
                return this.TargetInternal;
            }

            set
            {
                this.TargetInternal = value;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Hyperlink"/> class.
        /// </summary>
        public Hyperlink()
        {
            // Every constructor assigns the default hyperlink style name, so a new link looks like
            // a hyperlink unless StyleName is changed later.
            this.InitHyperlinkStyle();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Hyperlink"/> class.
        /// </summary>
        /// <param name="text">The text inside the hyperlink.</param>
        /// <param name="url">The URL.</param>
        /// <param name="target">The target.</param>
        public Hyperlink(string text, string url, HyperlinkTargets target)
            : base(text)
        {;
            this.InitHyperlinkStyle();
            // Goes through the property, which stores into URLInternal just as the target goes
            // into TargetInternal.
            this.URL = url;
            this.TargetInternal = target;
        }

        /// <summary>
        /// Sets the style name for Hyperlink instance.
        /// </summary>
        private void InitHyperlinkStyle()
        {
            // Set the style name for every new instance of Hyperlink.
            this.StyleName = RadDocumentDefaultStyles.HyperlinkStyleName;
        }
    }
}
