/*
 * Holds the track-changes display settings and turns them into concrete formatting: decorations
 * and fore colors for inserted and deleted text, background colors for inserted and deleted table
 * cells, and the changed-lines marker color. Every by-author color comes from GetColorByAuthor. It
 * gives each new user name the next entry of a fixed palette and remembers the pairing, so an
 * author keeps one color for the lifetime of this instance. OnUserChanged reads the same map to
 * set CurrentAuthorColor.
 */
namespace Telerik.WinForms.Documents.Model.Revisions
{
    #region Usings

    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
    using Telerik.WinControls.RichTextEditor.UI;
using System.Collections.Generic;

    #endregion

    public class TrackChangesOptions
    {
        #region Fields

        /// <summary>
        /// Eight-entry palette, handed out in the order in which authors are first seen; the first
        /// two entries are red and blue.
        /// </summary>
        static readonly Color[] RevisionColors =
        {
            Colors.Red, Colors.Blue, Color.FromArgb(255, 128, 0, 173), Color.FromArgb(255, 200, 81, 0), Color.FromArgb(255, 0, 131, 128),
            Color.FromArgb(255, 128, 0, 0), Color.FromArgb(255, 164, 160, 0), Color.FromArgb(255, 128, 128, 128)
        };

        /// <summary>
        /// Maps author name to assigned color. It is created lazily on the first lookup and entries
        /// are never removed, so its key count equals the number of distinct authors seen so far.
        /// </summary>
        private Dictionary<string, Color> userToColorMap;

        #endregion

        #region Constructors

        /// <summary>
        /// Defaults: insertions are underlined, deletions struck through, and formatting changes
        /// tracked but not decorated. Inserted and deleted cells each get a fixed color, and the
        /// changed-lines marker starts black.
        /// </summary>
        public TrackChangesOptions()
        {
            this.CurrentAuthorColor = Colors.Red;
            this.Insert = new StructureRevisionOptions(RevisionDecoration.Underline);
            this.Delete = new StructureRevisionOptions(RevisionDecoration.Strikethrough);
            this.TrackFormatting = true;
            this.Formatting = new StructureRevisionOptions(RevisionDecoration.None);
            this.ChangedLinesDecorationColorOptions = new ChangedLinesOptions(Colors.Black);
            this.InsertedCells = new TableRevisionOptions(Color.FromArgb(255, 191, 223, 255));
            this.DeletedCells = new TableRevisionOptions(Color.FromArgb(255, 255, 191, 223));
            this.Comments = new CommentsOptions();
        }

        #endregion

        #region Properties

        public Color CurrentAuthorColor { get; set; }

        public StructureRevisionOptions Insert { get; internal set; }

        public StructureRevisionOptions Delete { get; internal set; }

        public bool TrackFormatting { get; set; }

        public StructureRevisionOptions Formatting { get; internal set; }

        public ChangedLinesOptions ChangedLinesDecorationColorOptions { get; internal set; }

        public TableRevisionOptions InsertedCells { get; internal set; }

        public TableRevisionOptions DeletedCells { get; internal set; }

        public CommentsOptions Comments { get; internal set; }

        #endregion

        #region Methods

        internal void OnUserChanged(UserInfo userInfo)
        {
            // Goes through the shared map rather than setting a color directly, so the current
            // user gets the same palette entry their earlier revisions were drawn with.
            this.CurrentAuthorColor = this.GetColorByAuthor(userInfo.Username);
        }

        public Color GetColorByAuthor(string authorUserName)
        {
            if (this.userToColorMap == null)
            {
                this.userToColorMap = new Dictionary<string, Color>();
            }

            Color color;

            // An unknown author gets the palette entry at index (authors already seen) mod 8. The
            // first name gets Red, the second Blue, and the ninth wraps back to Red. A null name
            // throws, because Dictionary rejects null keys.
            if (!this.userToColorMap.TryGetValue(authorUserName, out color))
            {
                color = RevisionColors[this.userToColorMap.Keys.Count % RevisionColors.Length];
                this.userToColorMap[authorUserName] = color;
            }

            return color;
        }

        /// <summary>
        /// Text color is tied to the decoration: with RevisionDecoration.None the fore color of the
        /// span is left untouched.
        /// </summary>
        private bool IsColorOptionEnabled(StructureRevisionOptions options)
        {
            if (options.Decoration != RevisionDecoration.None)
            {
                return true;
            }
            return false;
        }

        private bool IsColorOptionEnabled(TableRevisionOptions options)
        {
            return options.IsEnabled;
        }

        /// <summary>
        /// Uses the author's palette color when coloring by author, otherwise the fixed color
        /// stored in the options.
        /// </summary>
        private Color GetTextColor(StructureRevisionOptions options, string authorUserName)
        {
            if (options.ColorOptions.IsColorByAuthor)
            {
                return this.GetColorByAuthor(authorUserName);
            }

            return options.ColorOptions.Color;
        }

        /// <summary>
        /// Writes into the passed properties in place. Depending on the decoration it sets only
        /// Strikethrough or only the underline, and it never clears either.
        /// </summary>
        private void SetTextProperties(StructureRevisionOptions options, SpanProperties properties, string userName)
        {
            if (this.IsColorOptionEnabled(options))
            {
                properties.ForeColor = this.GetTextColor(options, userName);
            }

            if (options.Decoration == RevisionDecoration.Strikethrough)
            {
                properties.Strikethrough = true;
            }
            else if (options.Decoration == RevisionDecoration.Underline)
            {
                properties.UnderlineDecoration = UnderlineTypes.Line;
            }
        }

        public void SetInsertedTextProperties(string userName, SpanProperties properties)
        {
            this.SetTextProperties(this.Insert, properties, userName);
        }

        public void SetDeletedTextProperties(string userName, SpanProperties properties)
        {
            this.SetTextProperties(this.Delete, properties, userName);
        }

        public Color? GetTableInsertColor(string authorUserName)
        {
            return this.GetTableColor(this.InsertedCells, authorUserName);
        }

        public Color? GetTableDeleteColor(string authorUserName)
        {
            return this.GetTableColor(this.DeletedCells, authorUserName);
        }

        /// <summary>
        /// Returns null when cell shading is disabled. By-author shading passes the author's
        /// palette color through LighterUsingHsl rather than using it as is.
        /// </summary>
        private Color? GetTableColor(TableRevisionOptions options, string authorUserName)
        {
            if (!this.IsColorOptionEnabled(options))
            {
                return null;
            }

            if (options.ColorOptions.IsColorByAuthor)
            {
                return this.GetColorByAuthor(authorUserName).LighterUsingHsl();
            }
            return options.ColorOptions.Color;
        }

        /// <summary>
        /// By-author and automatic settings both resolve to black, so the marker never takes an
        /// author's color. Only an explicit color setting changes it.
        /// </summary>
        public Color? GetChangedLinesColor()
        {
            if (!this.ChangedLinesDecorationColorOptions.IsEnabled)
            {
                return null;
            }

            if (this.ChangedLinesDecorationColorOptions.ColorOptions.IsColorByAuthor
                || this.ChangedLinesDecorationColorOptions.ColorOptions.IsColorAutomatic)
            {
                return Colors.Black;
            }

            return this.ChangedLinesDecorationColorOptions.ColorOptions.Color;
        }

        #endregion
    }
}
