/*
 * Collects the styles read from a DOCX styles part, keyed by style ID, and remembers for each
 * style type the style the document flagged as its default, plus a separate document-default style
 * per type. RegisterStyle stores a style and, if it is flagged default, records it as that type's
 * default before resetting its IsDefault flag from BuiltInStyles. GetDefaultStyleName later
 * returns the ID of that recorded default. Enumeration yields every registered style.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx
{
    internal class StyleRepository : IEnumerable<Style>
    {
        /// <summary>
        /// Holds one style per type; registering another style of the same type replaces it.
        /// </summary>
        readonly Dictionary<StyleType, Style> documentDefaultsStyle;
    readonly Dictionary<StyleType, Style> defaultStyles;
    readonly Dictionary<string, Style> styles;
    readonly Dictionary<string, StyleType> styleTypeToDefaultStyleNames;

    public StyleRepository()
      {
        this.documentDefaultsStyle = new Dictionary<StyleType, Style>();
        this.defaultStyles = new Dictionary<StyleType, Style>();
        this.styles = new Dictionary<string, Style>();
        this.styleTypeToDefaultStyleNames = new Dictionary<string, StyleType>();
        this.InitializeStyleTypesToDefaultStyleNames();
      }

    void InitializeStyleTypesToDefaultStyleNames()
      {
        // Dictionary.Add throws on a duplicate key, so this must run only once, from the
        // constructor.
        this.styleTypeToDefaultStyleNames.Add(RadDocumentDefaultStyles.NormalStyleName, StyleType.Paragraph);
        this.styleTypeToDefaultStyleNames.Add(RadDocumentDefaultStyles.DefaultNormalTableStyleName, StyleType.Table);
      }

    public Dictionary<StyleType, Style> DocumentDefaultStyles
      {
        get { return this.documentDefaultsStyle; }
      }

    public void RegisterDocumentDefaultStyle(Style style)
      {
        this.documentDefaultsStyle[style.StyleType] = style;
      }

    public void RegisterStyle(Style style)
      {
        // A later style with the same ID overwrites the earlier one.
        this.styles[style.StyleID] = style;
        if (style.IsDefault)
          {
            // This is recorded before IsDefault is overwritten, so the type keeps its document
            // default even when BuiltInStyles does not treat that ID as a default.
            this.defaultStyles[style.StyleType] = style;
            style.IsDefault = BuiltInStyles.IsDefaultStyle(style.StyleID);
          }
      }

    public string GetDefaultStyleName(StyleType styleType)
      {
        if (this.defaultStyles.ContainsKey(styleType))
          {
            return this.defaultStyles[styleType].StyleID;
          }

        // An empty string, not null, means no default was registered for this type.
        return string.Empty;
      }
      #region IEnumerable<Style> Members
      IEnumerator<Style> IEnumerable<Style>.GetEnumerator() 
      {
          foreach (KeyValuePair<string, Style> item in this.styles) 
          { 
              yield return item.Value; 
          }
      }
      #endregion
      #region IEnumerable Members
      System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() 
      { 
          // Non-generic enumeration reuses the generic enumerator over the registered styles.
          return (this as IEnumerable<Style>).GetEnumerator(); 
      }
      #endregion
  }
}
