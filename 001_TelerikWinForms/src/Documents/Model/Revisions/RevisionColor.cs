namespace Telerik.WinForms.Documents.Model.Revisions
{
    using Telerik.WinControls.RichTextEditor.UI;

    /// <summary>
    /// Defines a color to be used for displaying revisions.
    /// </summary>
    public struct RevisionColor
    {
        /// <summary>
        /// The display color.
        /// </summary>
        public Color Color;

        /// <summary>
        /// Specifies whether the Color member means display color.
        /// When this is true, the editor will look for an author-specific color and use that color for text decoration
        /// of elements with the author in their RevisionInfo.
        /// </summary>
        public bool IsColorByAuthor;

        /// <summary>
        /// Specifies whether the Color member is ignored and the editor uses an automatic color.
        /// When the flags IsColorByAuthor and IsColorAutomatic are both false, the Color member is ignored and
        /// the editor uses black for title bar and text colors, and a gray color for other elements.
        /// When IsColorByAuthor is false, and IsColorAutomatics is true, the editor uses different but constant colors
        /// for text decoration of elements based on whether these elements were deleted.
        /// </summary>
        public bool IsColorAutomatic;

        /// <summary>
        /// Initializes a new instance of the <see cref="RevisionColor"/> struct.
        /// </summary>
        public RevisionColor(Color color)
        {
            // An explicit colour is used as given. Both flags are off, so the colour is neither
            // per author nor automatic.
            this.Color = color;
            this.IsColorAutomatic = false;
            this.IsColorByAuthor = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RevisionColor"/> struct.
        /// </summary>
        public RevisionColor(bool isColorByAuthor)
        {
            // Black is stored, but it is not used when either flag is set. Exactly one of
            // IsColorByAuthor and IsColorAutomatic ends up true.
            this.Color = Colors.Black;
            this.IsColorAutomatic = false;
            this.IsColorByAuthor = isColorByAuthor;

            // When author colouring is off, automatic colouring is used. For example, false gives
            // IsColorAutomatic true.
            if (!this.IsColorByAuthor)
            {
                this.IsColorAutomatic = true;
            }
        }
    }
}
