/*
 * Lays out one page's header and footer presenters over a section box and decides which of them
 * gets focus. UpdateUI sizes the container to the section box, places the header at the top and
 * the footer above the bottom margin, and picks focus from the owner editor's
 * HeaderFooterUIContext. It then forwards all of this to each presenter's Update and shows or
 * hides the fade overlays. An overlay color becomes a brush through the property callbacks, and
 * that brush is pushed to both presenters' overlay rectangles. SetOwner must run before UpdateUI,
 * which reads the owner editor without a null check.
 */
using System.ComponentModel;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.Themes;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI;
using Telerik.WinControls.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class HeaderFooterContainer : ContentControl
    {
        #region Static Fields

        /// <summary>
        /// Changing the color replaces OverlayBrush with a new solid brush of that color, so
        /// setting either property ends up updating both overlays. The default is white with alpha
        /// 128, which is semi-transparent.
        /// </summary>
        public static readonly RadProperty OverlayColorProperty = RadProperty.Register(
            "OverlayColor", 
            typeof(System.Drawing.Color), 
            typeof(HeaderFooterContainer),
            new RadPropertyMetadata(System.Drawing.Color.FromArgb(128, 255, 255, 255), OverlayColorChanged));

        public static readonly RadProperty OverlayBrushProperty = RadProperty.Register(
            "OverlayBrush",
            typeof(System.Drawing.Brush),
            typeof(HeaderFooterContainer),
            new RadPropertyMetadata(OverlayBrushChanged));

        #endregion

        #region Fields

        /// <summary>
        /// The layer that hosts this container; its Owner is the editor whose header/footer state
        /// UpdateUI reads.
        /// </summary>
        IUILayerContainer owner;
        readonly StackLayoutElement container;
        readonly HeaderPresenter headerPresenter;
        readonly FooterPresenter footerPresenter;

        #endregion

        #region Properties

        [VsbBrowsable(false)]
        public System.Drawing.Brush OverlayBrush
        {
            get
            {
                return (System.Drawing.Brush)this.GetValue(OverlayBrushProperty);
            }
            set
            {
                this.SetValue(OverlayBrushProperty, value);
            }
        }

        [VsbBrowsable(true)]
        public System.Drawing.Color OverlayColor
        {
            get
            {
                return (System.Drawing.Color)this.GetValue(OverlayColorProperty);
            }
            set
            {
                this.SetValue(OverlayColorProperty, value);
            }
        }

        public HeaderPresenter HeaderPresenter
        {
            get
            {
                return this.headerPresenter;
            }
        }

        public FooterPresenter FooterPresenter
        {
            get
            {
                return this.footerPresenter;
            }
        }

        /// <summary>
        /// When true, the overlays fade the header and footer while the editor is not in
        /// header/footer edit mode. The constructor turns it on.
        /// </summary>
        public bool HasFadeInReadOnlyMode
        {
            get;
            set;
        }

        #endregion

        #region State

        IDocumentEditorPresenterContainer OwnerDocumentEditor
        {
            get
            {
                if (this.owner == null)
                {
                    return null;
                }

                return this.owner.Owner;
            }
        }

        #endregion

        #region Construction

        protected override void InitializeFields()
        {
            base.InitializeFields();

            this.ShouldApplyTheme = true;
            this.Class = "HeaderFooterContainer";
            // Builds the initial brush from the current color, so brush and color agree before any
            // color change.
            this.OverlayBrush = new System.Drawing.SolidBrush(this.OverlayColor);
        }

        /// <summary>The theme version last applied to this container (-1: none yet).</summary>
        private int styleVersion = -1;

        protected override void OnLoaded()
        {
            // Reapplies the theme only when the tree's StyleVersion differs from the version last
            // applied, so repeated loads under the same theme do nothing.
            if (this.ShouldApplyTheme && this.ElementTree != null && this.styleVersion != this.ElementTree.StyleVersion)
            {
                this.ElementTree.ApplyThemeToElement(this);
                this.styleVersion = this.ElementTree.StyleVersion;
            }
        }

        public HeaderFooterContainer()
        {
            this.HorizontalContentAlignment = HorizontalAlignment.Stretch;
            this.VerticalContentAlignment = VerticalAlignment.Stretch;

            this.headerPresenter = new HeaderPresenter();
            this.footerPresenter = new FooterPresenter();

            // The overlays draw over the presenters but let mouse input pass through to the
            // content below.
            this.headerPresenter.OveralyRectangle.Fill = this.OverlayBrush;
            this.headerPresenter.OveralyRectangle.IsHitTestVisible = false;
            this.footerPresenter.OveralyRectangle.Fill = this.OverlayBrush;
            this.footerPresenter.OveralyRectangle.IsHitTestVisible = false;

            this.Children.Add(this.headerPresenter);
            this.Children.Add(this.footerPresenter);

            this.HasFadeInReadOnlyMode = true;
        }

        public HeaderFooterContainer(IUILayerContainer owner)
            : this()
        {
            this.SetOwner(owner);
        }

        #endregion

        #region Methods

        public void SetOwner(IUILayerContainer owner)
        {
            this.owner = owner;
            // Both presenters get the same owner, so they resolve the same editor and UI context.
            this.headerPresenter.SetOwner(owner);
            this.footerPresenter.SetOwner(owner);
        }

        public void UpdateUI(SectionLayoutBox sectionBox)
        {
            this.UpdateUI(sectionBox, false);
        }

        public void UpdateUI(SectionLayoutBox sectionBox, bool delayed)
        {
            // Sizes the container to the whole section box; the presenters are then placed inside
            // it in section coordinates.
            this.Width = sectionBox.DesiredSize.Width;
            this.Height = sectionBox.DesiredSize.Height;

            float topMargin = sectionBox.CalculateFinalTopPageMargin();
            float bottomMargin = sectionBox.CalculateFinalBottomPageMargin();
            sectionBox.GetPageMarginForLayoutMode();
            float width = sectionBox.Size.Width;

            this.headerPresenter.SetMaxHeight(topMargin);
            this.headerPresenter.Width = width;
            this.headerPresenter.Location = System.Drawing.Point.Empty;
            this.footerPresenter.SetMaxHeight(bottomMargin);
            this.footerPresenter.Width = width;
            // The footer's top sits one bottom margin above the section's bottom edge. For a
            // height of 1056 and a margin of 96 it lands at y = 960. Both values are truncated to
            // int before subtracting.
            this.footerPresenter.Location = new System.Drawing.Point(0, (int)sectionBox.Size.Height - (int)bottomMargin);

            bool isHeaderFocused = false;
            bool isFooterFocused = false;

            bool isInHeaderFooterEditMode = this.OwnerDocumentEditor.IsInHeaderFooterEditMode;
            // A double click in this container's own layer decides focus directly: the header if
            // the header was clicked, otherwise the footer.
            if (this.OwnerDocumentEditor.HeaderFooterUIContext.LastDoubleClickSource == this.owner)
            {
                isHeaderFocused = this.OwnerDocumentEditor.HeaderFooterUIContext.IsHeaderClicked; 
                isFooterFocused = !isHeaderFocused;
            }
            else
            {
                SectionLayoutBox currentSection = this.OwnerDocumentEditor.Document.CaretPosition.GetCurrentSectionBox();
                // Otherwise only the section box holding the caret may take a forced focus; every
                // other container leaves both flags false.
                if (sectionBox == currentSection)
                {
                    if (this.OwnerDocumentEditor.HeaderFooterUIContext.ForceHeaderFocus)
                    {
                        isHeaderFocused = true;
                        isFooterFocused = false;
                        // The force flags are reset after use so each applies to one update only.
                        // When both are set the header wins, and ForceFooterFocus stays set for a
                        // later update.
                        this.OwnerDocumentEditor.HeaderFooterUIContext.ForceHeaderFocus = false;
                    }
                    else if (this.OwnerDocumentEditor.HeaderFooterUIContext.ForceFooterFocus)
                    {
                        isHeaderFocused = false;
                        isFooterFocused = true;
                        this.OwnerDocumentEditor.HeaderFooterUIContext.ForceFooterFocus = false;
                    }
                }
            }

            this.headerPresenter.Update(sectionBox, isInHeaderFooterEditMode, isHeaderFocused, delayed);
            this.footerPresenter.Update(sectionBox, isInHeaderFooterEditMode, isFooterFocused, delayed);

            // The fade overlays show only outside edit mode and only with HasFadeInReadOnlyMode
            // on; in edit mode the content is shown unfaded.
            if (!isInHeaderFooterEditMode && this.HasFadeInReadOnlyMode)
            {
                this.headerPresenter.OveralyRectangle.Visibility = ElementVisibility.Visible;
                this.footerPresenter.OveralyRectangle.Visibility = ElementVisibility.Visible;
            }
            else
            {
                this.headerPresenter.OveralyRectangle.Visibility = ElementVisibility.Collapsed;
                this.footerPresenter.OveralyRectangle.Visibility = ElementVisibility.Collapsed;
            }
        }

        public void CleanUp()
        {
            this.headerPresenter.CleanUp();
            this.footerPresenter.CleanUp();
        }

        #endregion

#region Callbacks

        private static void OverlayBrushChanged(RadObject sender, RadPropertyChangedEventArgs e)
        {
            HeaderFooterContainer hfContainer = (HeaderFooterContainer)sender;
            // The null checks cover a change that arrives while the presenters are not yet
            // assigned. A new value that is not a Brush sets the fill to null.
            if (hfContainer.HeaderPresenter != null)
            {
                System.Drawing.Brush newBrush = e.NewValue as System.Drawing.Brush;                
                hfContainer.HeaderPresenter.OveralyRectangle.Fill = newBrush;
            }

            if (hfContainer.FooterPresenter != null)
            {
                System.Drawing.Brush newBrush = e.NewValue as System.Drawing.Brush;
                hfContainer.FooterPresenter.OveralyRectangle.Fill = newBrush;
            }
        }

        private static void OverlayColorChanged(RadObject sender, RadPropertyChangedEventArgs e)
        {
            HeaderFooterContainer hfContainer = (HeaderFooterContainer)sender;
            // Values that are not a Color are ignored. A color produces a new brush, which reaches
            // both overlays through OverlayBrushChanged.
            if (e.NewValue is System.Drawing.Color)
            {
                hfContainer.OverlayBrush = new System.Drawing.SolidBrush((System.Drawing.Color)e.NewValue);
            }
        }

#endregion
    }
}
