/*
 * Holds one parsed style definition: descriptive settings such as its identifier, type, parent and
 * linked names, plus an open-ended bag of formatting values keyed by the sentinel objects of
 * StylePropertyKeys. Parsing code stores values with AddProperty. Later the Apply methods copy
 * whichever entries are present onto span, paragraph, table, row or cell property objects, and
 * leave every absent property of the target untouched. Values are stored as object and cast back
 * on read, so each key must hold the exact type its Apply method expects, or the cast throws
 * InvalidCastException. Nested conditional table styles live in their own list of Style instances.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing
{
    class Style
    {
        /// <summary>
        /// Formatting values by key. The keys are plain object instances from StylePropertyKeys, so
        /// lookups match by reference identity; a different object with the same meaning would not
        /// find the entry.
        /// </summary>
        private Dictionary<object, object> properties;

        public string Name
        {
            get;
            set;
        }

        public string StyleID
        {
            get;
            set;
        }

        public StyleType StyleType
        {
            get;
            set;
        }

        public bool IsDefault
        {
            get;
            set;
        }

        public bool IsCustom
        {
            get;
            set;
        }

        public bool IsPrimary
        {
            get;
            set;
        }

        public int UIPriority
        {
            get;
            set;
        }

        public string BasedOn
        {
            get;
            set;
        }

        public string Linked
        {
            get;
            set;
        }

        public string Next
        {
            get;
            set;
        }        

        public string IsConditionalTableStyle
        {
            get;
            set;
        }

        public ConditionalTableStyleTypes ConditionalTableStyleType
        {
            get;
            set;
        }

        /// <summary>
        /// Callers fill this through the returned list. The setter is private and the constructor
        /// assigns it, so it is never null for a constructed Style.
        /// </summary>
        public List<Style> ConditionalTableStyleCollection
        {
            get;
            private set;
        }

        public bool HasParent
        {
            // True for any non-empty BasedOn; null and "" both count as having no parent.
            get
            {
                return !String.IsNullOrEmpty(this.BasedOn);
            }
        }

        public DocumentElementRevisionInfo ElementRevisionInfo
        {
            get;
            set;
        }

        /// <summary>
        /// Starts with an empty property bag, an empty conditional list and UIPriority 10000, which
        /// stays in effect unless a parsed value replaces it.
        /// </summary>
        public Style()
        {
            this.properties = new Dictionary<object, object>();
            this.ConditionalTableStyleCollection = new List<Style>();
            this.UIPriority = 10000;
        }

        public Style OriginalStyle
        {
            get;
            set;
        }

        public RevisionInfo RevisionInfo
        {
            get;
            set;
        }

        /// <summary>
        /// Overwrites silently on a duplicate key, so the last value stored for a key wins; a null
        /// key throws ArgumentNullException from the dictionary.
        /// </summary>
        public void AddProperty(object key, object value)
        {
            this.properties[key] = value;
        }

        public bool ContainsKey(object key)
        {
            return this.properties.ContainsKey(key);
        }

        /// <summary>
        /// Returns false and default(T) when the key is absent, e.g. 0 for double or null for a
        /// reference type. When the key is present, the cast is an exact unboxing for value types:
        /// a boxed int read as double throws InvalidCastException rather than converting.
        /// </summary>
        public bool TryGetPropertyValue<T>(object key, out T value)
        {
            object returnValue = null;
            bool valueFound = this.properties.TryGetValue(key, out returnValue);
            if (valueFound)
            {
                value = (T)returnValue;
            }
            else
            {
                value = default(T);
            }

            return valueFound;
        }
        /// <summary>
        /// Invokes assignAction only when the key exists, which is what lets each Apply method
        /// overwrite just the properties the style defines. A stored null reaches the action as
        /// null for reference types and throws on the cast for non-nullable value types.
        /// </summary>
        public void AssignValueIfPresent<T>(object key, Action<T> assignAction)
        {
            object value = null;
            bool valueFound = this.properties.TryGetValue(key, out value);
            if (valueFound)
            {
                assignAction.Invoke((T)value);
            }
        }

        /// <summary>
        /// Copies span-level values in a fixed order. Direct and theme variants, such as ForeColor
        /// and ThemeSpanForeColor, are separate keys, and both are assigned when both are stored.
        /// </summary>
        public void ApplySpanProperties(SpanProperties spanProperties)
        {
            this.AssignValueIfPresent<FontFamily>(StylePropertyKeys.FontFamily, p =>
            {
                // A font family not registered with FontManager is dropped, so the span keeps
                // whatever family it already had.
                if (FontManager.HasRegisteredFontFamily(p))
                {
                    spanProperties.FontFamily = p;
                }
            });

            this.AssignValueIfPresent<ThemeFontsEnum>(StylePropertyKeys.ThemeSpanFontFamily, p =>
            {
                spanProperties.ThemeFontFamily = p;
            });

            this.AssignValueIfPresent<double>(StylePropertyKeys.FontSize, p =>
            {
                spanProperties.FontSize = p;
            });

            this.AssignValueIfPresent<FontWeight>(StylePropertyKeys.FontWeight, p =>
            {
                spanProperties.FontWeight = p;
            });

            this.AssignValueIfPresent<FontStyle>(StylePropertyKeys.FontStyle, p =>
            {
                spanProperties.FontStyle = p;
            });

            this.AssignValueIfPresent<Color>(StylePropertyKeys.ForeColor, p =>
            {
                spanProperties.ForeColor = p;
            });
            this.AssignValueIfPresent<ThemeColorsEnum>(StylePropertyKeys.ThemeSpanForeColor, p =>
            {
                spanProperties.ThemeForeColor = p;
            });
            // Shade and tint are stored and assigned as strings, not parsed here.
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeSpanForeColorShade, p =>
            {
                spanProperties.ThemeForeColorShade = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeSpanForeColorTint, p =>
            {
                spanProperties.ThemeForeColorTint = p;
            });

            this.AssignValueIfPresent<Color>(StylePropertyKeys.HighlightColor, p =>
            {
                spanProperties.HighlightColor = p;
            });

            this.AssignValueIfPresent<BaselineAlignment>(StylePropertyKeys.BaselineAlignment, p =>
            {
                spanProperties.BaselineAlignment = p;
            });

            // The stored value is the decoration provider object itself, assigned as is to
            // UnderlineDecoration.
            this.AssignValueIfPresent<IUnderlineUIDecorationProvider>(StylePropertyKeys.Underline, p =>
            {
                spanProperties.UnderlineDecoration = p;
            });

            // Underline color has a direct form, a theme form, and shade and tint strings,
            // mirroring the fore color group above.
            this.AssignValueIfPresent<Color>(StylePropertyKeys.SpanUnderlineColor, p =>
            {
                spanProperties.UnderlineColor = p;
            });

            this.AssignValueIfPresent<ThemeColorsEnum>(StylePropertyKeys.ThemeSpanUnderlineColor, p =>
            {
                spanProperties.ThemeUnderlineColor = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeSpanUnderlineColorShade, p =>
            {
                spanProperties.ThemeUnderlineColorShade = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeSpanUnderlineColorTint, p =>
            {
                spanProperties.ThemeUnderlineColorTint = p;
            });

            // Strikethrough must be stored as a boxed bool; it is assigned as is, so a stored
            // false explicitly clears strikethrough on the target.
            this.AssignValueIfPresent<bool>(StylePropertyKeys.Strikethrough, p =>
            {
                spanProperties.Strikethrough = p;
            });

            // Uses SpanFlowDirection, a key separate from the ParagraphFlowDirection read by
            // ApplyParagraphProperties.
            this.AssignValueIfPresent<FlowDirection>(StylePropertyKeys.SpanFlowDirection, p =>
            {
                spanProperties.FlowDirection = p;
            });
        }

        /// <summary>
        /// Copies paragraph-level values. Each key is optional and independent, so a style that
        /// only sets SpacingAfter changes nothing else on the paragraph.
        /// </summary>
        public void ApplyParagraphProperties(ParagraphProperties paragraphProperties)
        {
            // LineSpacing and LineSpacingType are separate keys; a style may supply either one
            // without the other.
            this.AssignValueIfPresent<double>(StylePropertyKeys.LineSpacing, p =>
            {
                paragraphProperties.LineSpacing = p;
            });
            this.AssignValueIfPresent<LineSpacingType>(StylePropertyKeys.LineSpacingType, p =>
            {
                paragraphProperties.LineSpacingType = p;
            });
            this.AssignValueIfPresent<double>(StylePropertyKeys.SpacingBefore, p =>
            {
                paragraphProperties.SpacingBefore = p;
            });
            this.AssignValueIfPresent<bool>(StylePropertyKeys.AutomaticSpacingBefore, p =>
            {
                paragraphProperties.AutomaticSpacingBefore = p;
            });
            this.AssignValueIfPresent<double>(StylePropertyKeys.SpacingAfter, p =>
            {
                paragraphProperties.SpacingAfter = p;
            });
            this.AssignValueIfPresent<bool>(StylePropertyKeys.AutomaticSpacingAfter, p =>
            {
                paragraphProperties.AutomaticSpacingAfter = p;
            });

            this.AssignValueIfPresent<double>(StylePropertyKeys.LeftIndent, p =>
            {
                paragraphProperties.LeftIndent = p;
            });
            this.AssignValueIfPresent<double>(StylePropertyKeys.RightIndent, p =>
            {
                paragraphProperties.RightIndent = p;
            });
            this.AssignValueIfPresent<double>(StylePropertyKeys.FirstLineIndent, p =>
            {
                paragraphProperties.FirstLineIndent = p;
            });
            this.AssignValueIfPresent<RadTextAlignment>(StylePropertyKeys.TextAlignment, p =>
            {
                paragraphProperties.TextAlignment = p;
            });

            // Paragraph background follows the same pattern as cells and tables: a direct Color, a
            // theme color, and shade and tint strings.
            this.AssignValueIfPresent<Color>(StylePropertyKeys.ParagraphBackground, p =>
            {
                paragraphProperties.Background = p;
            });
            this.AssignValueIfPresent<ThemeColorsEnum>(StylePropertyKeys.ThemeParagraphBackground, p =>
            {
                paragraphProperties.ThemeBackground = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeParagraphBackgroundFillShade, p =>
            {
                paragraphProperties.ThemeFillShade = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeParagraphBackgroundFillTint, p =>
            {
                paragraphProperties.ThemeFillTint = p;
            });

            this.AssignValueIfPresent<FlowDirection>(StylePropertyKeys.ParagraphFlowDirection, p =>
            {
                paragraphProperties.FlowDirection = p;
            });

            // List id, list level and outline level must be stored as boxed int values, not long
            // or short, for the unboxing cast to succeed.
            this.AssignValueIfPresent<int>(StylePropertyKeys.ListId, p =>
            {
                paragraphProperties.ListId = p;
            });

            this.AssignValueIfPresent<int>(StylePropertyKeys.ListLevel, p =>
            {
                paragraphProperties.ListLevel = p;
            });

            this.AssignValueIfPresent<int>(StylePropertyKeys.OutlineLevel, p =>
            {
                paragraphProperties.OutlineLevel = p;
            });

            this.AssignValueIfPresent<bool>(StylePropertyKeys.KeepLines, p =>
            {
                paragraphProperties.KeepLines = p;
            });

            this.AssignValueIfPresent<TabStopCollection>(StylePropertyKeys.ParagraphTabStops, p =>
            {
                // Assigns a new TabStopCollection built from the stored one, so the paragraph does
                // not receive the stored collection instance itself.
                paragraphProperties.TabStops = new TabStopCollection(p);
            });

            // Writes into the paragraph's existing ParagraphSymbolProperties object rather than
            // replacing it, so that object must already be present on paragraphProperties.
            this.AssignValueIfPresent<string>(StylePropertyKeys.ParagraphSymbolStyleName, p => paragraphProperties.ParagraphSymbolProperties.StyleName = p);
            this.AssignValueIfPresent<bool>(StylePropertyKeys.IsLineBreakingRuleEnabled, p =>
            {
                paragraphProperties.IsLineBreakingRuleEnabled = p;
            });
        }

        /// <summary>
        /// Copies cell-level values; the border keys are applied one side after another.
        /// </summary>
        public void ApplyTableCellProperties(TableCellProperties cellProperties)
        {
            this.AssignValueIfPresent<Color>(StylePropertyKeys.TableCellBackground, p =>
            {
                cellProperties.Background = p;
            });

            this.AssignValueIfPresent<ThemeColorsEnum>(StylePropertyKeys.ThemeTableCellBackground, p =>
            {
                cellProperties.ThemeBackground = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeTableCellBackgroundFillShade, p =>
            {
                cellProperties.ThemeFillShade = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeTableCellBackgroundFillTint, p =>
            {
                cellProperties.ThemeFillTint = p;
            });

            // Cell padding arrives as a single Padding value and is assigned whole, not per side.
            this.AssignValueIfPresent<Padding>(StylePropertyKeys.TableCellPadding, p =>
            {
                cellProperties.Padding = p;
            });

            this.AssignValueIfPresent<RadVerticalAlignment>(StylePropertyKeys.TableCellVerticalAlignment, p =>
            {
                cellProperties.VerticalAlignment = p;
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableCellBorderLeft, b =>
            {
                // SetLeft's return value is assigned back to Borders, and each following border
                // step calls its setter on the collection produced by the previous step.
                cellProperties.Borders = cellProperties.Borders.SetLeft(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableCellBorderTop, b =>
            {
                cellProperties.Borders = cellProperties.Borders.SetTop(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableCellBorderRight, b =>
            {
                cellProperties.Borders = cellProperties.Borders.SetRight(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableCellBorderBottom, b =>
            {
                cellProperties.Borders = cellProperties.Borders.SetBottom(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableCellBorderInsideHorizontal, b =>
            {
                cellProperties.Borders = cellProperties.Borders.SetInsideHorizontal(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableCellBorderInsideVertical, b =>
            {
                cellProperties.Borders = cellProperties.Borders.SetInsideVertical(b);
            });
        }

        /// <summary>
        /// Only the row height is carried over from a row-level style.
        /// </summary>
        public void ApplyTableRowProperties(TableRowProperties rowProperties)
        {
            this.AssignValueIfPresent<double>(StylePropertyKeys.TableRowHeight, p =>
            {
                rowProperties.Height = p;
            });
        }

        /// <summary>
        /// Copies table-level values. TableTableCellPadding feeds CellPadding here, and is distinct
        /// from the TableCellPadding key used by ApplyTableCellProperties.
        /// </summary>
        public void ApplyTableProperties(TableProperties tableProperties)
        {
            this.AssignValueIfPresent<Color>(StylePropertyKeys.TableBackground, p =>
            {
                tableProperties.Background = p;
            });
            this.AssignValueIfPresent<ThemeColorsEnum>(StylePropertyKeys.ThemeTableBackground, p =>
            {
                tableProperties.ThemeBackground = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeTableBackgroundFillShade, p =>
            {
                tableProperties.ThemeFillShade = p;
            });
            this.AssignValueIfPresent<string>(StylePropertyKeys.ThemeTableBackgroundFillTint, p =>
            {
                tableProperties.ThemeFillTint = p;
            });

            this.AssignValueIfPresent<double>(StylePropertyKeys.TableCellSpacing, p =>
            {
                // The stored spacing is doubled on assignment, e.g. a stored 5.0 becomes
                // CellSpacing 10.0.
                tableProperties.CellSpacing = p * 2;
            });

            this.AssignValueIfPresent<Padding>(StylePropertyKeys.TableTableCellPadding, p =>
            {
                tableProperties.CellPadding = p;
            });

            this.AssignValueIfPresent<double>(StylePropertyKeys.TableIndent, b =>
            {
                tableProperties.TableIndent = b;
            });

            this.AssignValueIfPresent<RadHorizontalAlignment>(StylePropertyKeys.TableHorizontalAlignment, b =>
            {
                tableProperties.HorizontalAlignment = b;
            });

            // Band sizes are read as int and assigned unchanged.
            this.AssignValueIfPresent<int>(StylePropertyKeys.TableStyleRowBandSize, p =>
            {
                tableProperties.RowBandSize = p;
            });

            this.AssignValueIfPresent<int>(StylePropertyKeys.TableStyleColumnBandSize, p =>
            {
                tableProperties.ColumnBandSize = p;
            });

            // Table borders use their own keys, so a style can set table edges and cell edges
            // independently.
            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableBorderLeft, b =>
            {
                tableProperties.Borders = tableProperties.Borders.SetLeft(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableBorderTop, b =>
            {
                tableProperties.Borders = tableProperties.Borders.SetTop(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableBorderRight, b =>
            {
                tableProperties.Borders = tableProperties.Borders.SetRight(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableBorderBottom, b =>
            {
                tableProperties.Borders = tableProperties.Borders.SetBottom(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableBorderInsideHorizontal, b =>
            {
                tableProperties.Borders = tableProperties.Borders.SetInsideHorizontal(b);
            });

            this.AssignValueIfPresent<Border>(StylePropertyKeys.TableBorderInsideVertical, b =>
            {
                tableProperties.Borders = tableProperties.Borders.SetInsideVertical(b);
            });
        }
    }
}
