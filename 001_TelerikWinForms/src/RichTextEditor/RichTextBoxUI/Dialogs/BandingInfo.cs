using System.ComponentModel;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// This class defines the info associated with the banding size
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class BandingInfo
    {
        /// <summary>
        /// Gets or sets the banding size description
        /// </summary>
        public string Description
        {
            // The drop-down lists show this text through DisplayMember, which names this property
            // as a string.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the banding size
        /// </summary>     
        public int Size
        {
            // Read back through ValueMember and DataBoundItem. 0 means no banding, and 1 to 3
            // means that many rows or columns per band.
            get;
            set;
        }

        /// <summary>
        /// Initializes a new instance of the BandingInfo class
        /// </summary>
        /// <param name="description">The text that describes the banding size.</param>
        /// <param name="size">The banding size.</param>
        public BandingInfo(string description, int size)
        {
            this.Description = description;
            this.Size = size;
        }
    }
}
