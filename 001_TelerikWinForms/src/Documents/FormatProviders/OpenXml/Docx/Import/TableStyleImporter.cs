/*
 * Reads a w:tblPr element into a Style as keyed properties, one child element at a time, until the
 * matching end tag. Sizes are converted from twips through the Unit helpers and stored as DIPs,
 * while widths keep their unit type and percentages are rescaled. A w:tblPrChange child stores
 * revision info and reads the pre-change properties, through a second importer, into the style's
 * OriginalStyle. The table style id is taken only when IsImportingStyle is false and a table style
 * with that id exists.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>
    /// Class that imports information for a table from the styles.xml part of a Docx document.
    /// </summary>
    internal class TableStyleImporter : StyleImporterBase
    {
        /// <summary>
        /// When true, w:tblStyle is read but never assigned to the style.
        /// </summary>
        public bool IsImportingStyle { get; set; }

        public TableStyleImporter(DocxImporter reader)
            : base(reader)
        {
        }

        /// <summary>
        /// Each recognized child adds one property and other children are passed over; a
        /// self-closing w:tblPr adds nothing.
        /// </summary>
        public override void ReadStyle(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:tblPr");

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tblPr"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:tblStyle"))
                {
                    string id = this.Reader.GetStringValue();
                    if (this.IsImportingStyle)
                    {
                        continue;
                    }

                    // if we are not importing a style, the id is taken only when the style repository
                    // holds a table style with that id
                    foreach (var item in this.Reader.StyleRepository)
                    {
                        if (item.StyleID == id && item.StyleType == StyleType.Table)
                        {
                            // Without a table-type style of that id in the repository, StyleID
                            // keeps whatever value it had.
                            style.StyleID = this.Reader.GetStringValue();
                        }
                    }
                }
                else if (this.Reader.IsElementWithName("w:bidiVisual"))
                {
                    // The element's presence alone sets right-to-left; no value on it is read.
                    style.AddProperty(StylePropertyKeys.TableFlowDirection, FlowDirection.RightToLeft);
                }
                else if (this.Reader.IsElementWithName("w:tblCellSpacing"))
                {
                    // A missing w:w attribute gives a spacing of 0.
                    style.AddProperty(StylePropertyKeys.TableCellSpacing, this.Reader.GetTwipToDipAttribute("w:w", 0));
                }
                else if (this.Reader.IsElementWithName("w:tblLayout"))
                {
                    var layoutMode = OpenXmlHelper.ConvertStringToTableLayoutMode(this.Reader.GetStringAttribute("w:type"));
                    // An unrecognized layout type yields no value, and no property is added.
                    if (layoutMode.HasValue)
                    {
                        style.AddProperty(StylePropertyKeys.TableLayoutMode, layoutMode.Value);
                    }
                }
                else if (this.Reader.IsElementWithName("w:shd"))
                {
                    OpenXmlHelper.ImportShd(
                        this.Reader,
                        style,
                        StylePropertyKeys.TableBackground,
                        StylePropertyKeys.ThemeTableBackground,
                        StylePropertyKeys.ThemeTableBackgroundFillShade,
                        StylePropertyKeys.ThemeTableBackgroundFillTint);
                }
                else if (this.Reader.IsElementWithName("w:tblBorders"))
                {
                    this.ReadTableBorders(style);
                }
                else if (this.Reader.IsElementWithName("w:tblCellMar"))
                {
                    style.AddProperty(StylePropertyKeys.TableTableCellPadding, this.ReadTableCellPadding());
                }
                else if (this.Reader.IsElementWithName("w:tblW"))
                {
                    TableWidthUnit width = this.GetTableWidthUnit();
                    style.AddProperty(StylePropertyKeys.TableWidth, width);
                }
                else if (this.Reader.IsElementWithName("w:tblInd"))
                {
                    // Indents of any type other than dxa are ignored; a dxa indent is converted
                    // from twips, and a missing w:w reads as 0.
                    if (this.Reader.GetStringAttribute("w:type") == "dxa")
                    {
                        style.AddProperty(StylePropertyKeys.TableIndent, Telerik.WinForms.Documents.Model.Unit.TwipToDip(this.Reader.GetDoubleAttribute("w:w", 0)));
                    }
                }
                else if (this.Reader.IsElementWithName("w:tblLook"))
                {
                    string tableLookString = this.Reader.GetStringValue();

                    TableLook tableLook = OpenXmlHelper.ApplyTableLook(tableLookString);

                    style.AddProperty(StylePropertyKeys.TableLook, tableLook);
                }
                else if (this.Reader.IsElementWithName("w:tblStyleRowBandSize"))
                {
                    int tableCellRowBandSize = this.Reader.GetIntValue();
                    style.AddProperty(StylePropertyKeys.TableStyleRowBandSize, tableCellRowBandSize);
                }
                else if (this.Reader.IsElementWithName("w:tblStyleColBandSize"))
                {
                    int tableCellColumnBandSize = this.Reader.GetIntValue();
                    style.AddProperty(StylePropertyKeys.TableStyleColumnBandSize, tableCellColumnBandSize);
                }
                else if (this.Reader.IsStartElementWithName("w:tblPrChange"))
                {
                    // The start element itself is passed in, and ReadOriginalProperties steps
                    // inside it.
                    this.ReadOriginalProperties(style);
                }
                else if (this.Reader.IsElementWithName("w:jc"))
                {
                    RadHorizontalAlignment horizontalAlignment = OpenXmlHelper.ConvertStringToTableHorizontalAlignment(this.Reader.GetStringValue());
                    style.AddProperty(StylePropertyKeys.TableHorizontalAlignment, horizontalAlignment);
                }
            }
        }

        /// <summary>
        /// Maps w:tblW to a width unit by w:type, treating a missing or empty type as dxa. A dxa
        /// value of 0 gives Auto and any other dxa value a fixed width, pct gives a percent, auto
        /// gives Auto, and nil or any other type gives a fixed 0.
        /// </summary>
        private TableWidthUnit GetTableWidthUnit()
        {
            TableWidthUnit result = new TableWidthUnit(TableWidthUnitType.Fixed, 0);

            string type = this.Reader.GetStringAttribute("w:type");
            double width = this.Reader.GetDoubleAttribute("w:w", 0);
            if (string.IsNullOrEmpty(type))
            {
                type = "dxa"; // table widths specified in this way default to having dxa units
            }

            if (type == "dxa")
            {
                width = Telerik.WinForms.Documents.Model.Unit.TwipToDipF(width);
                if (width == 0)
                {
                    result = new TableWidthUnit(TableWidthUnitType.Auto);
                }
                else
                {
                    result = new TableWidthUnit(TableWidthUnitType.Fixed, width);
                }
            }
            else if (type == "pct")
            {
                // https://msdn.microsoft.com/en-us/library/documentformat.openxml.wordprocessing.tablewidthvalues.aspx says:
                // Represents a percentage specified in fiftieths of a percent (2% = 100 in fiftieths; 1% = 50 in fiftieths).
                width /= 50;
                // Example: w:w 5000 with type pct gives 100 percent.
                result = new TableWidthUnit(TableWidthUnitType.Percent, width);
            }
            else if (type == "auto")
            {
                result = new TableWidthUnit(TableWidthUnitType.Auto);
            }
            else if (type == "nil")
            {
                result = new TableWidthUnit(TableWidthUnitType.Fixed, 0);
            }

            return result;
        }

        /// <summary>
        /// Starts from zero padding on all sides and overwrites only the sides present. Each DIP
        /// value is truncated by the int cast, so 7.9 becomes 7.
        /// </summary>
        private Padding ReadTableCellPadding()
        {
            Padding padding = new Padding(0);

            this.Reader.EnsureStartElementWithName("w:tblCellMar");

            if (this.Reader.IsEmptyElement())
            {
                return padding;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tblCellMar"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:left"))
                {
                    padding.Left = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
                else if (this.Reader.IsElementWithName("w:top"))
                {
                    padding.Top = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
                else if (this.Reader.IsElementWithName("w:right"))
                {
                    padding.Right = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
                else if (this.Reader.IsElementWithName("w:bottom"))
                {
                    padding.Bottom = (int)this.Reader.GetTwipToDipFAttribute("w:w");
                }
            }

            return padding;
        }

        /// <summary>
        /// Each border side present adds its own property; absent sides add none, and a
        /// self-closing w:tblBorders adds nothing.
        /// </summary>
        private void ReadTableBorders(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:tblBorders");

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tblBorders"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:left"))
                {
                    style.AddProperty(StylePropertyKeys.TableBorderLeft, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:top"))
                {
                    style.AddProperty(StylePropertyKeys.TableBorderTop, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:right"))
                {
                    style.AddProperty(StylePropertyKeys.TableBorderRight, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:bottom"))
                {
                    style.AddProperty(StylePropertyKeys.TableBorderBottom, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:insideH"))
                {
                    style.AddProperty(StylePropertyKeys.TableBorderInsideHorizontal, OpenXmlHelper.ReadBorder(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:insideV"))
                {
                    style.AddProperty(StylePropertyKeys.TableBorderInsideVertical, OpenXmlHelper.ReadBorder(this.Reader));
                }

            }
        }

        /// <summary>
        /// Records the change element's revision info, then reads its nested w:tblPr into
        /// OriginalStyle with a fresh importer whose IsImportingStyle starts false. An existing
        /// OriginalStyle is reused, and its type is set to Table in both cases.
        /// </summary>
        private void ReadOriginalProperties(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:tblPrChange");

            style.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);

            TableStyleImporter styleImporter = new TableStyleImporter(this.Reader);

            if (style.OriginalStyle == null)
            {
                style.OriginalStyle = new Style();
            }

            style.OriginalStyle.StyleType = StyleType.Table;

            // Without this step ReadStyle would see w:tblPrChange rather than the nested w:tblPr
            // that its first check requires.
            this.Reader.Read(); //Go inside the element

            styleImporter.ReadStyle(style.OriginalStyle);
        }
    }
}
