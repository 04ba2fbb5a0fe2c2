/*
 * Registers every property that RadRichTextBox exposes through the RadProperty system, with each
 * one's name, value type, default value, metadata options and change callback. The static
 * constructor assigns the static property fields and scale-factor bounds that the rest of the
 * partial class reads. The change handlers named here run when a property value changes. Most
 * properties use RadElementPropertyMetadata with AffectsDisplay. The keyboard flags use
 * AffectsParentArrange instead, and a few use plain RadPropertyMetadata with no element options.
 */
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Size = Telerik.WinControls.RichTextEditor.UI.Size;
using Color = Telerik.WinControls.RichTextEditor.UI.Color;
using Colors = Telerik.WinControls.RichTextEditor.UI.Colors;
using RichTextBoxCommands = Telerik.WinForms.Documents.RichTextBoxCommands.RichTextBoxCommands;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// A rich text box UI element that provides viewing and editing functionality.
    /// </summary>
    public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, IPrintable
    {
        #region Dependency Properties

        /// <summary>
        /// Runs once per application domain, before the first instance is created or any static
        /// member is used. Every property field must be assigned here before instances read or set
        /// these properties through the RadProperty fields.
        /// </summary>
        static RadRichTextBox()
        {
            // The scale limits are set before any registration, as 0.25 and 8, a quarter and eight
            // times the unscaled value of 1.
            MinScaleFactor = 0.25;
            MaxScaleFactor = 8;

            // Spell checking starts off. Turning it on or off goes through
            // OnIsSpellCheckingEnabledChanged.
            IsSpellCheckingEnabledProperty = RadProperty.Register(
                "IsSpellCheckingEnabled", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    false, ElementPropertyOptions.AffectsDisplay,
                    OnIsSpellCheckingEnabledChanged));

            // The default selection fill uses the same RGB as the stroke below, but with alpha 128
            // of 255, so it is about half transparent. The Telerik Color value is cast to
            // System.Drawing.Color because SolidBrush takes the GDI+ type. The brush is built once
            // here, not once per control.
            SelectionFillProperty = RadProperty.Register(
                "SelectionFill", typeof(System.Drawing.Brush), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    new System.Drawing.SolidBrush((System.Drawing.Color)Color.FromArgb(128, 0, 115, 255)), ElementPropertyOptions.AffectsDisplay,
                    SelectionFillChangedCallback));

            // The stroke default uses alpha 255, so it is the opaque form of the fill color above.
            SelectionStrokeProperty = RadProperty.Register(
                "SelectionStroke", typeof(System.Drawing.Brush), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    new System.Drawing.SolidBrush((System.Drawing.Color)Color.FromArgb(255, 0, 115, 255)), ElementPropertyOptions.AffectsDisplay,
                    SelectionStrokeChangedCallback));

            // CaretColor is typed as the Telerik Color alias, unlike BorderColor and the two
            // *Color properties at the end, which use System.Drawing.Color.
            CaretColorProperty = RadProperty.Register(
                "CaretColor", typeof(Color), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    Colors.Black, ElementPropertyOptions.AffectsDisplay,
                    CaretColorChangedCallback));

            ShowCommentsProperty = RadProperty.Register(
                "ShowComments", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    false, ElementPropertyOptions.AffectsDisplay,
                    OnShowCommentsChanged));

            ShowFormattingSymbolsProperty = RadProperty.Register(
                "ShowFormattingSymbols", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    false, ElementPropertyOptions.AffectsDisplay,
                    OnShowFormattingSymbolsChanged));

            // ScaleFactor is a Size so that each axis has its own factor. The default of (1, 1)
            // means unscaled.
            ScaleFactorProperty = RadProperty.Register(
                "ScaleFactor", typeof(Size), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    new Size(1, 1), ElementPropertyOptions.AffectsDisplay,
                    ScaleFactorPropertyChanged));

            IsReadOnlyProperty = RadProperty.Register(
                "IsReadOnly", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    false, ElementPropertyOptions.AffectsDisplay,
                    OnIsReadOnlyChanged));

            // Commands, together with the two scroll bar visibility properties, is registered as
            // attached. It also uses plain RadPropertyMetadata, so it carries no display or
            // arrange option. It starts null and has no change callback.
            CommandsProperty = RadProperty.RegisterAttached(
                "Commands", typeof(RichTextBoxCommands), typeof(RadRichTextBox), new RadPropertyMetadata(
                    null));

            // The two keyboard flags and AllowScaling use AffectsParentArrange rather than
            // AffectsDisplay. All three default to true.
            AcceptsReturnProperty = RadProperty.Register(
                "AcceptsReturn", typeof(bool), typeof(RadRichTextBox),
                new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsParentArrange, AcceptsReturnPropertyChanged));

            // AllowScaling has no change callback, so a change only goes through the arrange
            // option.
            AllowScalingProperty = RadProperty.Register(
                 "AllowScaling", typeof(bool), typeof(RadRichTextBox),
                 new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsParentArrange));

            AcceptsTabProperty = RadProperty.Register(
                 "AcceptsTab", typeof(bool), typeof(RadRichTextBox),
                 new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsParentArrange, AcceptsTabPropertyChanged));

            // The default margin comes from the shared DocumentDefaultSettings constant, not from
            // a value written here.
            CommentTemplateContentMarginProperty =
                RadProperty.Register(
                    "CommentTemplateContentMargin", typeof(Thickness), typeof(RadRichTextBox),
                    new RadElementPropertyMetadata(
                        DocumentDefaultSettings.COMMENT_TEMPLATE_DEFAULT_CONTENT_MARGIN, ElementPropertyOptions.AffectsDisplay,
                        OnCommentTemplateContentMarginPropertyChanged));

            // This property uses RadPropertyMetadata with no element options. Its default brush is
            // built from the enforced-permission color constant, cast to System.Drawing.Color the
            // same way as the selection brushes.
            EnforcedPermissionRangeBrushProperty = RadProperty.Register(
                "EnforcedPermissionRangeBrush", typeof(System.Drawing.Brush), typeof(RadRichTextBox),
                new RadPropertyMetadata(
                     new System.Drawing.SolidBrush((System.Drawing.Color)DocumentDefaultSettings.PERMISSION_RANGE_ENFORCED_COLOR),
                     OnEnforcedPermissionRangeBrushChanged));

            // Both scroll bar visibility properties default to Auto and share
            // OnScrollBarVisibilityChanged, so that handler is reached for a change to either
            // axis.
            HorizontalScrollBarVisibilityProperty =
               RadProperty.RegisterAttached(
                    "HorizontalScrollBarVisibility", typeof(ScrollBarVisibility),
                    typeof(RadRichTextBox), new RadPropertyMetadata(
                        ScrollBarVisibility.Auto, OnScrollBarVisibilityChanged));

            VerticalScrollBarVisibilityProperty =
                RadProperty.RegisterAttached(
                    "VerticalScrollBarVisibility", typeof(ScrollBarVisibility), typeof(
                        RadRichTextBox), new RadPropertyMetadata(
                        ScrollBarVisibility.Auto, OnScrollBarVisibilityChanged));

            IsSelectionEnabledProperty = RadProperty.Register(
                "IsSelectionEnabled", typeof(bool), typeof(RadRichTextBox),
                new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay, OnIsSelectionEnabledChanged));

            // CurrentUser starts null, which means no user is set until one is assigned.
            CurrentUserProperty = RadProperty.Register(
               "CurrentUser", typeof(UserInfo), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                   null, ElementPropertyOptions.AffectsDisplay, CurrentUserChangedCallback));

            // Default style inheritance starts off. Changes go through
            // DocumentInheritsDefaultStyleSettingsProperty_Changed.
            DocumentInheritsDefaultStyleSettingsProperty =
                RadProperty.Register(
                    "DocumentInheritsDefaultStyleSettings", typeof(bool), typeof(RadRichTextBox),
                    new RadElementPropertyMetadata(
                        false, ElementPropertyOptions.AffectsDisplay, DocumentInheritsDefaultStyleSettingsProperty_Changed));

            ShowMergeFieldsHighlightProperty = RadProperty.Register(
                "ShowMergeFieldsHighlight", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    false, ElementPropertyOptions.AffectsDisplay,
                    OnShowMergeFieldsHighlightChanged));

            IsTrackChangesEnabledProperty = RadProperty.Register(
                "IsTrackChangesEnabled", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    false, ElementPropertyOptions.AffectsDisplay,
                    OnIsTrackChangesEnabledChanged));

            HyperlinkNavigationModeProperty =
                RadProperty.Register(
                    "HyperlinkNavigationMode", typeof(HyperlinkNavigationMode), typeof(RadRichTextBox),
                    new RadElementPropertyMetadata(
                        HyperlinkNavigationMode.CtrlClick, ElementPropertyOptions.AffectsDisplay, HyperlinkNavigationModeChanged));

            // The tooltip format default is read from LocalizationManager only once, when the
            // static constructor runs. A later change of localization provider does not alter this
            // registered default.
            HyperlinkToolTipFormatStringProperty = RadProperty.
                Register(
                    "HyperlinkToolTipFormatString", typeof(string), typeof(RadRichTextBox),
                    new RadPropertyMetadata(
                        LocalizationManager.GetString(
                            "Documents_RadRichTextBox_HyperlinkToolTipFormatString"),
                        OnHyperlinkToolTipFormatStringChanged));

            // Line breaking rules default to LineBreakingRuleLanguage.None.
            LineBreakingRuleLanguageProperty = RadProperty.Register(
                    "LineBreakingRuleLanguage", typeof(LineBreakingRuleLanguage), typeof(
                        RadRichTextBox), new RadElementPropertyMetadata(
                        LineBreakingRuleLanguage.None, ElementPropertyOptions.AffectsDisplay, OnLineBreakingRuleLanguageChanged));

            // The context menu and the two mini toolbar flags all default to true and have no
            // change callback. A change to any of them goes only through the AffectsDisplay
            // option.
            IsContextMenuEnabledProperty = RadProperty.Register(
                "IsContextMenuEnabled", typeof(bool), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    true, ElementPropertyOptions.AffectsDisplay));

            IsSelectionMiniToolBarEnabledProperty = RadProperty.
                Register(
                    "IsSelectionMiniToolBarEnabled", typeof(bool), typeof(RadRichTextBox),
                    new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay));

            IsImageMiniToolBarEnabledProperty = RadProperty.Register(
                "IsImageMiniToolBarEnabled", typeof(bool), typeof(RadRichTextBox),
                new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay));

            // LayoutMode is a nullable DocumentLayoutMode with a default of null. This lets "not
            // set" be told apart from any explicit mode.
            LayoutModeProperty = RadProperty.Register(
                "LayoutMode", typeof(DocumentLayoutMode?), typeof(RadRichTextBox),
                new RadElementPropertyMetadata(
                    null, ElementPropertyOptions.AffectsDisplay, LayoutModePropertyChanged));

            // The protection authentication provider uses plain RadPropertyMetadata and starts
            // null.
            ProtectionAuthenticationProviderProperty = RadProperty.
                Register(
                    "ProtectionAuthenticationProvider", typeof(IProtectionAuthenticationProvider),
                    typeof(RadRichTextBox), new RadPropertyMetadata(
                        null, ProtectionAuthenticationProviderChangedCallback));

            // BorderColor has no change callback and defaults to LightBlue.
            BorderColorProperty = RadProperty.Register(
                "BorderColor", typeof(System.Drawing.Color), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    System.Drawing.Color.LightBlue, ElementPropertyOptions.AffectsDisplay));

            // SelectionFillColor and SelectionStrokeColor repeat the ARGB values of the
            // SelectionFill and SelectionStroke brush defaults (128 and 255 alpha over 0, 115,
            // 255). They are separate properties without callbacks, so setting one does not change
            // the matching brush property here.
            SelectionFillColorProperty = RadProperty.Register(
                "SelectionFillColor", typeof(System.Drawing.Color), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    System.Drawing.Color.FromArgb(128, 0, 115, 255), ElementPropertyOptions.AffectsDisplay));

            SelectionStrokeColorProperty = RadProperty.Register(
                "SelectionStrokeColor", typeof(System.Drawing.Color), typeof(RadRichTextBox), new RadElementPropertyMetadata(
                    System.Drawing.Color.FromArgb(255, 0, 115, 255), ElementPropertyOptions.AffectsDisplay));
        }

        #endregion
    }
}
