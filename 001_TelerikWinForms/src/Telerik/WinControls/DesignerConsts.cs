/*
 * Holds assembly-qualified type names for design-time classes such as designers, collection and
 * type editors, type converters and CodeDOM serializers, each as a compile-time string constant.
 * Most entries are built by appending the shared KeyToken suffix to a type name, an assembly name
 * and a version. That keeps the culture and public key token parts in one place, and the compiler
 * folds each concatenation into a single literal. The entries that name System.Design types write
 * out their whole identity inline instead. The class has no mutable state and no methods. A string
 * in this form can be passed to the string overloads of attributes such as DesignerAttribute,
 * EditorAttribute or TypeConverterAttribute, which let a type name a class in an assembly it has
 * no compile-time reference to.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;

namespace Telerik.WinControls
{
    /// <summary>
    /// EditorBrowsableState.Never asks code editors that honour the attribute to leave the class
    /// out of completion lists; it stays public and compiles normally when named directly. The
    /// class is neither static nor sealed and declares no constructor, so the compiler gives it a
    /// public parameterless one. An instance still carries nothing, since const members belong to
    /// the type.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DesignerConsts
    {
        #region Definitions
        /// <summary>
        /// Begins with a comma and a space so it can follow a Version part directly. Traced for
        /// RadItemDesignerString, the sum reads the type name, then Telerik.WinControls.UI.Design,
        /// then the Version part, then Culture=neutral and the PublicKeyToken from here: the five
        /// comma-separated parts of a fully qualified name. Editing this value changes every
        /// Telerik entry below at once. As a const it is copied into any other assembly that reads
        /// these constants at compile time, so such assemblies see a new value only after they are
        /// rebuilt.
        /// </summary>
        public const string KeyToken = ", Culture=neutral, PublicKeyToken=5bb2a467cbec794e";
        /// <summary>
        /// The text before the first comma is the full type name, and after it comes the simple
        /// assembly name; the runtime treats the version, culture and token as parts of the
        /// identity it looks for. Type name lookups of this kind are case-sensitive by default, so
        /// the namespace and class must be spelled exactly as the type is declared.
        /// </summary>
        public const string RadItemDesignerString = "Telerik.WinControls.UI.Design.RadItemDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadControlDesignerString = "Telerik.WinControls.UI.Design.RadControlDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Shares the namespace and assembly of RadControlDesignerString but names a different
        /// class, so choosing between the two strings picks which designer type gets loaded;
        /// nothing else in the name differs.
        /// </summary>
        public const string RadControlDesignerLiteString = "Telerik.WinControls.UI.Design.RadControlDesignerLite, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadControlAutoSizeDesignerString = "Telerik.WinControls.UI.Design.RadControlAutoSizeDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadScreenTipDocumentDesignerString = "Telerik.WinControls.UI.Design.RadScreenTipDocumentDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Whatever the constant name says, the type named is OldShapeEditor, in the
        /// Telerik.WinControls namespace rather than Telerik.WinControls.UI.Design, while the
        /// assembly part still names Telerik.WinControls.UI.Design. Namespace and assembly are
        /// separate parts of the name and need not agree.
        /// </summary>
        public const string CustomShapeDesignerString = "Telerik.WinControls.OldShapeEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string InputBindingEditorString = "Telerik.WinControls.UI.Design.InputBindingEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// A type converter rather than a designer, named in the same assembly as
        /// ShadowSettingsEditorString further down. Every constant here is a plain string, so the
        /// kind of class is decided only by the type the string names.
        /// </summary>
        public const string ShadowSettingsConverterString = "Telerik.WinControls.UI.Design.ShadowSettingsConverter, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadItemCollectionEditorString = "Telerik.WinControls.UI.Design.RadItemCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string ShortcutsDesignerString = "Telerik.WinControls.UI.Design.ShortcutsDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The three Telerik serializer entries all carry the KeyToken suffix, whereas
        /// CodeDomSerializerString between them names the framework's own CodeDomSerializer.
        /// </summary>
        public const string RadControlCodeDomSerializerString = "Telerik.WinControls.UI.Design.RadControlCodeDomSerializer, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string DataPointCodeDomSerializerString = "Telerik.WinControls.UI.Design.DataPointCodeDomSerializer, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Names the framework CodeDomSerializer in System.Design. Its version, culture and token
        /// are written out in full instead of using KeyToken, because KeyToken carries a different
        /// token and no version part; appending it here would name an identity other than the one
        /// written out.
        /// </summary>
        public const string CodeDomSerializerString = "System.ComponentModel.Design.Serialization.CodeDomSerializer, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";
        public const string RadItemCodeDomSerializerString = "Telerik.WinControls.UI.Design.RadItemCodeDomSerializer, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadBreadCrumbDesignerString = "Telerik.WinControls.UI.Design.RadBreadCrumbDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// Theme-related designers are spread over RadThemeComponentBaseDesignerString,
        /// RadThemeManagerDesignerString and, in the later region, RadThemesDesignerString. Each
        /// names a distinct class, so the constant used decides which one is loaded.
        /// </summary>
        public const string RadThemeComponentBaseDesignerString = "Telerik.WinControls.UI.Design.RadThemeComponentBaseDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadThemeManagerDesignerString = "Telerik.WinControls.UI.Design.RadThemeManagerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadDesktopAlertDesignerString = "Telerik.WinControls.UI.Design.RadDesktopAlertDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        //Converters
        public const string ImageTypeConverterString = "Telerik.WinControls.UI.Design.ImageTypeConverter, Telerik.WinControls, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// ThemeNameEditorString, PivotFieldListThemeNameEditorString and DockThemeNameEditorString
        /// below name three separate editor classes; swapping one constant for another changes the
        /// editor type requested, not just a label.
        /// </summary>
        public const string ThemeNameEditorString = "Telerik.WinControls.UI.Design.ThemeNameEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string PivotFieldListThemeNameEditorString = "Telerik.WinControls.UI.Design.PivotFieldListThemeNameEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// ImageIndexEditor and ImageKeyEditor are editors, while NoneExcludedImageIndexConverter
        /// and RadImageKeyConverter are converters. An editor string belongs with EditorAttribute
        /// and a converter string with TypeConverterAttribute, since each attribute is read for a
        /// different kind of class.
        /// </summary>
        public const string ImageIndexEditorString = "Telerik.WinControls.UI.Design.ImageIndexEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string ImageKeyEditorString = "Telerik.WinControls.UI.Design.ImageKeyEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string NoneExcludedImageIndexConverterString = "Telerik.WinControls.UI.Design.NoneExcludedImageIndexConverter, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadImageKeyConverterString = "Telerik.WinControls.UI.Design.RadImageKeyConverter, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// FileNameEditor lives in System.Design, so this entry writes out that assembly's version,
        /// culture and token literally, as CodeDomSerializerString does.
        /// </summary>
        public const string FileNameEditorString = "System.Windows.Forms.Design.FileNameEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";
        public const string ShadowSettingsEditorString = "Telerik.WinControls.UI.Design.ShadowSettingsEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;


        public const string RadSplitButtonElementDesignerString = "Telerik.WinControls.UI.Design.RadSplitButtonElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadPanelBarGroupDesignerString = "Telerik.WinControls.UI.Design.RadPanelBarGroupDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadPanelBarDesignerString = "Telerik.WinControls.UI.Design.RadPanelBarDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadTabItemDesignerString = "Telerik.WinControls.UI.Design.RadTabItemDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadButtonItemDesignerString = "Telerik.WinControls.UI.Design.RadButtonItemDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadGalleryElementDesignerString = "Telerik.WinControls.UI.Design.RadGalleryElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRotatorDesignerString = "Telerik.WinControls.UI.Design.RadRotatorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRibbonBarButtonGroupDesignerString = "Telerik.WinControls.UI.Design.RadRibbonBarButtonGroupDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The contextual tab group has two entries, this designer and
        /// ContextualTabGroupTabsEditorString further down, which names a separate collection
        /// editor class.
        /// </summary>
        public const string ContextualTabGroupDesignerString = "Telerik.WinControls.UI.Design.ContextualTabGroupDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadTabStripDesignerString = "Telerik.WinControls.UI.Design.RadTabStripDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadGroupBoxDesignerString = "Telerik.WinControls.UI.Design.RadGroupBoxDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadScrollablePanelDesignerString = "Telerik.WinControls.UI.Design.RadScrollablePanelDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRibbonBarGroupDesignerString = "Telerik.WinControls.UI.Design.RadRibbonBarGroupDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadMenuItemDesignerString = "Telerik.WinControls.UI.Design.RadMenuItemDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string ContextualTabGroupTabsEditorString = "Telerik.WinControls.UI.Design.ContextualTabGroupTabsEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadDropDownButtonDesignerString = "Telerik.WinControls.UI.Design.RadDropDownButtonDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadMenuDesignerString = "Telerik.WinControls.UI.Design.RadMenuDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRibbonBarDesignerString = "Telerik.WinControls.UI.Design.RadRibbonBarDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadDropDownButtonElementDesignerString = "Telerik.WinControls.UI.Design.RadDropDownButtonElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadApplicationMenuDesignerString = "Telerik.WinControls.UI.Design.RadApplicationMenuDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadContextMenuDesignerString = "Telerik.WinControls.UI.Design.RadContextMenuDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Names an editor class, distinct from ImageTypeConverterString above, which names a
        /// converter and points at a different assembly.
        /// </summary>
        public const string RadImageTypeEditorString = "Telerik.WinControls.UI.Design.RadImageTypeEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string CommandTabsCollectionEditorString = "Telerik.WinControls.UI.Design.CommandTabsCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The RichTextEditor entries mix designers and collection editors. What marks each kind is
        /// the trailing word of the type name in the string, not the constant's place in this list.
        /// </summary>
        public const string RadRichTextEditorDesignerString = "Telerik.WinControls.UI.Design.RadRichTextEditorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RichTextEditorAssociatedEditorString = "Telerik.WinControls.UI.Design.RichTextEditorAssociatedEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RichTextEditorRibbonBarDesignerString = "Telerik.WinControls.UI.Design.RichTextEditorRibbonBarDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RichTextEditorCommandTabsCollectionEditorString = "Telerik.WinControls.UI.Design.RichTextEditorCommandTabsCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RichTextEditorQuickAccessToolBarItemsCollectionEditorString = "Telerik.WinControls.UI.Design.RichTextEditorQuickAccessToolBarItemsCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RichTextEditorRulerDesignerString = "Telerik.WinControls.UI.Design.RichTextEditorRulerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string LayoutElementDesignerString = "Telerik.WinControls.UI.Design.LayoutElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string DockingManagerDesignerString = "Telerik.WinControls.UI.Design.DockingManagerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadSchedulerNavigatorDesignerString = "Telerik.WinControls.UI.Design.RadSchedulerNavigatorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string DockSiteDesignerString = "Telerik.WinControls.UI.Design.DockSiteDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string DockThemeNameEditorString = "Telerik.WinControls.UI.Design.DockThemeNameEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadContextMenuManagerDesignerString = "Telerik.WinControls.UI.Design.RadContextMenuManagerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// Another System.Design editor; like the other framework type names it repeats the full
        /// identity inline rather than appending KeyToken.
        /// </summary>
        public const string MultilineStringEditorString = "System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";

        /// <summary>
        /// RadPageView has three entries: a collection editor for pages, a designer for the view
        /// and a designer for a single page, each resolving to its own class.
        /// </summary>
        public const string RadPageViewPageCollectionEditorString = "Telerik.WinControls.UI.Design.RadPageViewPageCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadPageViewDesignerString = "Telerik.WinControls.UI.Design.RadPageViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadPageViewPageDesignerString = "Telerik.WinControls.UI.Design.RadPageViewPageDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The constant name says designer, but the type named is RadListControlCollectionEditor, a
        /// collection editor, and that is the class code reading this string gets.
        /// </summary>
        public const string RadListControlDataItemCollectionDesignerString = "Telerik.WinControls.UI.Design.RadListControlCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadImageShapeEditorString = "Telerik.WinControls.UI.Design.RadImageShapeEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadListControlDesignerString = "Telerik.WinControls.UI.Design.RadListControlDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadCommandBarDesignerString = "Telerik.WinControls.UI.Design.RadCommandBarDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string CommandBarStripElementDesignerString = "Telerik.WinControls.UI.Design.CommandBarStripElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Names RadCommandBarToolstripsHolderDesigner. The Panel in the constant name does not
        /// appear in the type name, and resolution uses only the string.
        /// </summary>
        public const string RadCommandBarToolstripsHolderPanelDesignerString = "Telerik.WinControls.UI.Design.RadCommandBarToolstripsHolderDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Three command bar collection editors follow, one each for strip elements, row elements
        /// and base items, each a distinct type in the design assembly.
        /// </summary>
        public const string CommandBarStripElementCollectionEditorString = "Telerik.WinControls.UI.Design.CommandBarStripElementCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string CommandBarRowElementCollectionEditorString = "Telerik.WinControls.UI.Design.CommandBarRowElementCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadCommandBarBaseItemCollectionEditorString = "Telerik.WinControls.UI.Design.RadCommandBarBaseItemCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadWizardDesignerString = "Telerik.WinControls.UI.Design.RadWizardDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadCalculatorDropDownDesignerString = "Telerik.WinControls.UI.Design.RadCalculatorDropDownDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadWizardPageCollectionEditorString = "Telerik.WinControls.UI.Design.RadWizardPageCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// The type named is RadRibbonBarBackstageItemCollectionEditor, with singular Item, while
        /// the constant uses Items; only the string value matters for loading.
        /// </summary>
        public const string RadRibbonBarBackstageItemsCollectionEditorString = "Telerik.WinControls.UI.Design.RadRibbonBarBackstageItemCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRibbonBarBackstageViewDesignerString = "Telerik.WinControls.UI.Design.RadRibbonBarBackstageViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string BackstageViewPageDesignerString = "Telerik.WinControls.UI.Design.BackstageViewPageDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// These three constants end in DesignerString, but each names a ListView collection
        /// editor, for items, groups and columns respectively. The string value, not the constant
        /// name, decides which class is loaded.
        /// </summary>
        public const string ListViewItemCollectionDesignerString = "Telerik.WinControls.UI.Design.ListViewItemCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string ListViewGroupCollectionDesignerString = "Telerik.WinControls.UI.Design.ListViewGroupCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string ListViewColumnCollectionDesignerString = "Telerik.WinControls.UI.Design.ListViewColumnCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadListViewDesignerString = "Telerik.WinControls.UI.Design.RadListViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadMaskEditBoxDesignerString = "Telerik.WinControls.UI.Design.RadMaskEditBoxDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadPropertyGridDesignerString = "Telerik.WinControls.UI.Design.RadPropertyGridDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string FormattingObjectCollectionEditorString = "Telerik.WinControls.UI.Design.FormattingObjectCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadCarouselDesignerString = "Telerik.WinControls.UI.Design.RadCarouselDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadSplitterDesignerString = "Telerik.WinControls.UI.Design.RadSplitterDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadSplitContainerDesignerString = "Telerik.WinControls.UI.Design.RadSplitContainerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Names SplitPanelDesigner without the Rad prefix the constant name carries, unlike
        /// RadSplitterDesignerString and RadSplitContainerDesignerString beside it.
        /// </summary>
        public const string RadSplitPanelDesignerString = "Telerik.WinControls.UI.Design.SplitPanelDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadTreeViewDesignerString = "Telerik.WinControls.UI.Design.RadTreeViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadGridViewDesignerString = "Telerik.WinControls.UI.Design.RadGridViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadChartViewDesignerString = "Telerik.WinControls.UI.Design.RadChartViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadDockDesignerString = "Telerik.WinControls.UI.Design.RadDockDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadSchedulerDesignerString = "Telerik.WinControls.UI.Design.RadSchedulerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadMultiColumnComboDesignerString = "Telerik.WinControls.UI.Design.RadMultiColumnComboDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// Names TextOrHtmlSelector; the Editor in the constant name is not part of the type name.
        /// </summary>
        public const string TextOrHtmlSelectorEditorString = "Telerik.WinControls.UI.Design.TextOrHtmlSelector, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadStatusStripDesignerString = "Telerik.WinControls.UI.Design.RadStatusStripDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadTilePanelDesignerString = "Telerik.WinControls.UI.Design.RadTilePanelDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadTileElementDesignerString = "Telerik.WinControls.UI.Design.RadTileElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string TileGroupElementDesignerString = "Telerik.WinControls.UI.Design.TileGroupElementDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string LiveTileFrameCollectionEditorString = "Telerik.WinControls.UI.Design.LiveTileFrameCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadPrintDocumentDesignerString = "Telerik.WinControls.UI.Design.RadPrintDocumentDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// RadTextBoxControlDesignerString and RadTextBoxDesignerString further down name two
        /// distinct designer classes, and their similar constant names make them easy to confuse.
        /// </summary>
        public const string RadTextBoxControlDesignerString = "Telerik.WinControls.UI.Design.RadTextBoxControlDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadAutoCompleteBoxControlDesignerString = "Telerik.WinControls.UI.Design.RadAutoCompleteBoxControlDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadGanttViewDesignerString = "Telerik.WinControls.UI.Design.RadGanttViewDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadTextBoxDesignerString = "Telerik.WinControls.UI.Design.RadTextBoxDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadCollapsiblePanelDesignerString = "Telerik.WinControls.UI.Design.RadCollapsiblePanelDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string CollapsiblePanelScrollablePanelContainerDesignerString = "Telerik.WinControls.UI.Design.CollapsiblePanelScrollablePanelContainerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// Lacks the String suffix most constants here carry but holds the same kind of value: a
        /// full System.Design type name for StringArrayEditor, with its identity written inline.
        /// </summary>
        public const string StringArrayEditor = "System.Windows.Forms.Design.StringArrayEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";

        /// <summary>
        /// Names AutoCompleteDataMemberFieldEditor; the RadTextBoxControl prefix of the constant is
        /// not part of the type name.
        /// </summary>
        public const string RadTextBoxControlAutoCompleteDataMemberFieldEditorString = "Telerik.WinControls.UI.Design.AutoCompleteDataMemberFieldEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// Names DataMemberFieldConverter from System.Design, with the framework identity written
        /// out rather than KeyToken appended.
        /// </summary>
        public const string DataFieldTypeConverterString = "System.Windows.Forms.Design.DataMemberFieldConverter, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";
        /// <summary>
        /// Names PivotGroupsCollectionEditor; the doubled Editor in the constant name does not
        /// carry into the type name. The aggregates and filters entries after it follow the plain
        /// pattern.
        /// </summary>
        public const string PivotGroupsEditorCollectionEditorString = "Telerik.WinControls.UI.Design.PivotGroupsCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string PivotAggregatesCollectionEditorString = "Telerik.WinControls.UI.Design.PivotAggregatesCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string PivotFiltersCollectionEditorString = "Telerik.WinControls.UI.Design.PivotFiltersCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadPivotGridDesignerString = "Telerik.WinControls.UI.Design.RadPivotGridDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string PivotFieldListDesignerString = "Telerik.WinControls.UI.Design.PivotFieldListDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// Has no String suffix, and the type named is PivotPropertyNameEditor, singular, while the
        /// constant says Names.
        /// </summary>
        public const string PivotPropertyNamesEditor = "Telerik.WinControls.UI.Design.PivotPropertyNameEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Another framework type, DataMemberListEditor in System.Design, again without the String
        /// suffix and with the full identity inline.
        /// </summary>
        public const string DataMemberListEditor = "System.Windows.Forms.Design.DataMemberListEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a";

        public const string PdfViewerNavigatorDesignerString = "Telerik.WinControls.UI.Design.PdfViewerNavigatorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string PdfViewerDesignerString = "Telerik.WinControls.UI.Design.PdfViewerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The type named is RadTrackBarControlCollectionEditor; Range in the constant name does
        /// not appear in it.
        /// </summary>
        public const string RadTrackBarRangeCollectionEditorString = "Telerik.WinControls.UI.Design.RadTrackBarControlCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadTrackBarDesignerString = "Telerik.WinControls.UI.Design.RadTrackBarDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRatingDesignerString = "Telerik.WinControls.UI.Design.RadRatingDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadRangeSelectorDesignerString = "Telerik.WinControls.UI.Design.RadRangeSelectorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadBindingNavigatorDesignerString = "Telerik.WinControls.UI.Design.RadBindingNavigatorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string AssociatedControlEditorString = "Telerik.WinControls.UI.Design.AssociatedControlEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        #region Lite version designers

        /// <summary>
        /// Entries from here to the end sit in a region nested inside Definitions. Regions only
        /// fold text in the editor and change nothing about the constants. This first entry has no
        /// String suffix, but its type name is built the same way.
        /// </summary>
        public const string RadFormDesignerLite = "Telerik.WinControls.UI.Design.RadFormDesignerLite, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Unlike the rest, the type here is in the Telerik.WinControls.Design namespace, without
        /// UI, while the assembly part still names Telerik.WinControls.UI.Design. The class named
        /// is RadCheckedDropDownListCollectionEditor, a collection editor, though the constant says
        /// designer.
        /// </summary>
        public const string RadCheckedItemCollectionDesignerString = "Telerik.WinControls.Design.RadCheckedDropDownListCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// The radial gauge entries name a designer for the gauge and separate designers for its
        /// needle, ticks, arc, labels and a single label. Each string resolves on its own, so any
        /// one can change without touching the others.
        /// </summary>
        public const string RadRadialGaugeDesignerString = "Telerik.WinControls.UI.Design.RadRadialGaugeDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string NeedleDesignerString = "Telerik.WinControls.UI.Design.NeedleDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string TicksDesignerString = "Telerik.WinControls.UI.Design.TicksDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string ArcDesignerString = "Telerik.WinControls.UI.Design.ArcDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string LabelsDesignerString = "Telerik.WinControls.UI.Design.LabelsDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// The type named is SingleLabelDesigner, singular, while the constant says SingleLabels.
        /// </summary>
        public const string SingleLabelsDesignerString = "Telerik.WinControls.UI.Design.SingleLabelDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadLinearGaugeDesignerString = "Telerik.WinControls.UI.Design.RadLinearGaugeDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string LinearTicksDesignerString = "Telerik.WinControls.UI.Design.LinearTicksDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Same singular form as SingleLabelsDesignerString: the type is LinearSingleLabelDesigner.
        /// </summary>
        public const string LinearSingleLabelsDesignerString = "Telerik.WinControls.UI.Design.LinearSingleLabelDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string LinearBarDesignerString = "Telerik.WinControls.UI.Design.LinearBarDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// These three linear gauge entries name classes prefixed LinearGauge, unlike
        /// LinearTicksDesigner and LinearBarDesigner above, so each must be written exactly as
        /// declared.
        /// </summary>
        public const string LinearGaugeNeedleIndicatorDesignerString = "Telerik.WinControls.UI.Design.LinearGaugeNeedleIndicatorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string LinearGaugeLabelsDesignerString = "Telerik.WinControls.UI.Design.LinearGaugeLabelsDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string LinearGaugeLineDesignerString = "Telerik.WinControls.UI.Design.LinearGaugeLineDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string ColorDialogDesignerString = "Telerik.WinControls.UI.Design.ColorDialogDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadSpellCheckerDesignerString = "Telerik.WinControls.UI.Design.RadSpellCheckerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// RadReminderDesignerString and RadSchedulerReminderDesignerString name two different
        /// designer classes, so the choice between them selects which one is loaded.
        /// </summary>
        public const string RadReminderDesignerString = "Telerik.WinControls.UI.Design.RadReminderDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string RadSchedulerReminderDesignerString = "Telerik.WinControls.UI.Design.RadSchedulerReminderDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadMarkupDialogDesignerString = "Telerik.WinControls.UI.Design.RadMarkupDialogDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadThemesDesignerString = "Telerik.WinControls.UI.Design.RadThemesDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The type named carries a Rad prefix, RadDiagramAssociatedEditor, that the constant name
        /// leaves out. The same holds for the diagram designer and diagram ribbon designer entries
        /// after it.
        /// </summary>
        public const string DiagramAssociatedEditorString = "Telerik.WinControls.UI.Design.RadDiagramAssociatedEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string DiagramDesignerString = "Telerik.WinControls.UI.Design.RadDiagramDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        public const string DiagramRibbonDesignerString = "Telerik.WinControls.UI.Design.RadDiagramRibbonDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        public const string RadPopupEditorDesignerString = "Telerik.WinControls.UI.Design.RadPopupEditorDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;
        /// <summary>
        /// Unlike most entries, the type named ends in AssociatedControl rather than Designer or
        /// Editor; the string is resolved exactly as written.
        /// </summary>
        public const string RadPopupEditorAssociatedControlString = "Telerik.WinControls.UI.Design.RadPopupEditorAssociatedControl, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        /// <summary>
        /// The last entry follows the common pattern: full type name, design assembly name, version
        /// and the KeyToken suffix.
        /// </summary>
        public const string RadLayoutControlDesignerString = "Telerik.WinControls.UI.Design.RadLayoutControlDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40" + KeyToken;

        #endregion
        #endregion
    }
}
