using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// Represents a bullet and the way it is displayed in the UI.
    /// </summary>
    public class PseudoBulletVisualPair
    {
        /// <summary>
        /// Gets or sets the bullet.
        /// </summary>
        /// <value>The bullet.</value>
        public ListNumberingFormat FormatType { get; set; }
        /// <summary>
        /// Gets or sets the bullet presentation.
        /// </summary>
        /// <value>The bullet presentation.</value>
        public string BulletPresentation { get; set; }
        /// <summary>
        /// Initializes a new instance of the <see cref="PseudoBulletVisualPair"/> class.
        /// </summary>
        public PseudoBulletVisualPair()
        {
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="PseudoBulletVisualPair"/> class.
        /// </summary>
        /// <param name="formatType">The type.</param>
        /// <param name="bulletPresentation">The presentation.</param>
        public PseudoBulletVisualPair(ListNumberingFormat formatType, string bulletPresentation)
        {
            // Both values are stored as given, with no check for null or for a presentation that
            // does not match the format.
            this.FormatType = formatType;
            this.BulletPresentation = bulletPresentation;
        }
    }
}
