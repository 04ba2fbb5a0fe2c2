/*
 * Reads a w:tcPr table-cell properties element into a Style, one child at a time, from the shared
 * DOCX reader. ReadStyle maps each known child to a style property key and hands margins and
 * borders to private helpers, each of which consumes its own subtree up to its end element.
 * Lengths in twips go through the reader's twip-to-DIP attribute helper. A w:tcPrChange child
 * holds the earlier formatting of a tracked change and is read recursively into the style's
 * OriginalStyle by a second importer on the same reader.
 */
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class TableCellStyleImporter : StyleImporterBase
    {
        public TableCellStyleImporter(DocxImporter reader)
            : base(reader)
        {
        }

        public override void ReadStyle(Style style)
        {
            // The reader must sit on w:tcPr; a self-closing element returns without adding any
            // properties.
            this.Reader.EnsureStartElementWithName("w:tcPr");

            if (Reader.IsEmptyElement())
            {
                return;
            }
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tcPr"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:tcStyle"))
                {
                    // w:tcStyle overwrites the StyleID of the style passed in.
                    style.StyleID = Reader.GetStringValue();
                }
                else if (Reader.IsElementWithName("w:tcMar"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellPadding, ReadTableCellPadding());
                }
                else if (this.Reader.IsElementWithName("w:tcW"))
                {
                    // A missing w:type is treated as dxa. dxa gives a fixed width converted from
                    // twips, and pct divides w:w by 50, so w:w="2500" becomes 50 percent. Any
                    // other type adds no width.
                    string widthType = this.Reader.GetStringAttribute("w:type");
                    if (widthType == null)
                    {
                        widthType = "dxa";
                    }
                    switch (widthType)
                    {
                        case "dxa":
                            style.AddProperty(StylePropertyKeys.TableCellWidth, new TableWidthUnit(TableWidthUnitType.Fixed, this.Reader.GetTwipToDipFAttribute("w:w")));
                            break;
                        case "pct":
                            style.AddProperty(StylePropertyKeys.TableCellWidth, new TableWidthUnit(TableWidthUnitType.Percent, this.Reader.GetFloatAttribute("w:w") / 50f));
                            break;
                        default:
                            break;
                    }
                }
                else if (this.Reader.IsElementWithName("w:shd"))
                {
                    OpenXmlHelper.ImportShd(this.Reader, style, StylePropertyKeys.TableCellBackground, StylePropertyKeys.ThemeTableCellBackground, StylePropertyKeys.ThemeTableCellBackgroundFillShade, StylePropertyKeys.ThemeTableCellBackgroundFillTint);
                }
                else if (this.Reader.IsElementWithName("w:gridSpan"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellGridSpan, this.Reader.GetIntAttribute("w:val"));
                }
                else if (this.Reader.IsElementWithName("w:vMerge"))
                {
                    // A merge element without w:val is stored as "continue", so only an explicit
                    // value differs. w:hMerge below follows the same rule.
                    style.AddProperty(StylePropertyKeys.TableCellVMerge, Reader.GetStringAttribute("w:val") ?? "continue");
                }
                else if (this.Reader.IsElementWithName("w:hMerge"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellHMerge, Reader.GetStringAttribute("w:val") ?? "continue");
                }
                else if (this.Reader.IsElementWithName("w:tcBorders"))
                {
                    this.ReadTableCellBorders(style);
                }
                else if (this.Reader.IsElementWithName("w:vAlign"))
                {
                    // Strings the helper does not recognise give null, and then no alignment
                    // property is added.
                    RadVerticalAlignment? verticalAlignment = OpenXmlHelper.ConvertStringToVerticalAlignment(this.Reader.GetStringAttribute("w:val"));
                    if (verticalAlignment != null)
                    {
                        style.AddProperty(StylePropertyKeys.TableCellVerticalAlignment, verticalAlignment.Value);
                    }
                }
                else if (this.Reader.IsStartElementWithName("w:tcPrChange"))
                {
                    this.ReadOriginalProperties(style);
                }
            }
        }

        /// <summary>
        /// Each of the six border children (left, top, right, bottom, insideH, insideV) is read by
        /// OpenXmlHelper.ReadBorder into its own property key. Other children are passed over until
        /// the w:tcBorders end tag.
        /// </summary>
        private void ReadTableCellBorders(Style style)
        {
            Reader.EnsureStartElementWithName("w:tcBorders");

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tcBorders"))
                {
                    return;
                }

                if (Reader.IsElementWithName("w:left"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellBorderLeft, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (Reader.IsElementWithName("w:top"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellBorderTop, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (Reader.IsElementWithName("w:right"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellBorderRight, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (Reader.IsElementWithName("w:bottom"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellBorderBottom, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (Reader.IsElementWithName("w:insideH"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellBorderInsideHorizontal, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (Reader.IsElementWithName("w:insideV"))
                {
                    style.AddProperty(StylePropertyKeys.TableCellBorderInsideVertical, OpenXmlHelper.ReadBorder(this.Reader));
                }
            }
        }

        private Padding ReadTableCellPadding()
        {
            // Padding starts at zero, so any side missing from w:tcMar stays 0. An empty w:tcMar
            // still produces an all-zero padding that the caller adds to the style.
            Padding result = new Padding(0);
            Reader.EnsureStartElementWithName("w:tcMar");

            if (Reader.IsEmptyElement())
            {
                return result;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tcMar"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:left"))
                {
                    // The converted float is cast to int, which truncates toward zero; for
                    // example, a converted value of 7.5 becomes 7. The other three sides do the
                    // same.
                    result.Left = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
                else if (this.Reader.IsElementWithName("w:top"))
                {
                    result.Top = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
                else if (this.Reader.IsElementWithName("w:right"))
                {
                    result.Right = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
                else if (this.Reader.IsElementWithName("w:bottom"))
                {
                    result.Bottom = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
            }
            return result;
        }

        /// <summary>
        /// Revision info is read from the attributes of the w:tcPrChange start element. One Read
        /// then moves to its first child, which the nested ReadStyle requires to be w:tcPr.
        /// OriginalStyle is created only if missing, so an existing one is filled further rather
        /// than replaced. After the nested call stops at the inner end tag, the outer loop reads on
        /// past the w:tcPrChange end tag.
        /// </summary>
        private void ReadOriginalProperties(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:tcPrChange");
            style.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);
            TableCellStyleImporter tableCellStyleImporter = new TableCellStyleImporter(this.Reader);
            if (style.OriginalStyle == null)
            {
                style.OriginalStyle = new Style();
            }
            this.Reader.Read();
            tableCellStyleImporter.ReadStyle(style.OriginalStyle);
        }
    }
}
