/*
 * Writes one document table as a WordprocessingML w:tbl element through the shared DocxExporter.
 * It walks a TableCellDataGrid built from the table, so merged regions come out as gridSpan,
 * vMerge restart and bare vMerge continuation cells. Export drives the sequence: tblPr, then
 * tblGrid, then for each grid row a w:tr holding its trPr and one w:tc per Cell or VMerge entry.
 * The block content of each cell is handed back to the MainDocumentExporter. Tracked revisions add
 * tblPrChange, trPrChange, tcPrChange and tblGridChange elements that carry earlier snapshots,
 * plus row ins/del marks. Each start element is paired with an end element on the same writer,
 * mostly through try/finally, so nested helpers leave the XML balanced.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.FormatProviders.Utils;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Holds no state besides the writer, so one instance can export any number of tables in turn.
    /// The public property methods can also be called on their own; they write into whatever
    /// element the writer currently has open.
    /// </summary>
    internal class TableExporter
    {
        /// <summary>
        /// All output goes to this writer. Each method assumes the writer is positioned inside the
        /// element its output belongs to, for example inside an open tblPr for the table property
        /// helpers.
        /// </summary>
        readonly DocxExporter writer;

        public TableExporter(DocxExporter writer)
        {
            this.writer = writer;
        }

        /// <summary>
        /// The auto and fixed branches of tblW read table.FirstLayoutBox, so the table must already
        /// have a layout box. The outer finally writes the w:tbl end element on the way out of an
        /// exception too.
        /// </summary>
        public void Export(MainDocumentExporter exporter, Table table)
        {
            // A table that was never measured has no grid columns yet; the cell widths and tblGrid
            // are read from them.
            table.RecalculateGridIndexes();
            table.EnsureProperTableGridColumnsCount();

            // The rows of this grid drive the w:tr elements. table.Rows is only consulted to find
            // the trPr for the row at the same index.
            TableCellDataGrid grid = new TableCellDataGrid(table);
            writer.WriteWmlStartElement("tbl");
            try
            {
                ExportTableProperties(table);
                ExportTableGrid(table);

                // Counts the grid rows whose trPr has been written, which is also the index of the
                // next table row to look up.
                int exportedRows = 0;
                foreach (List<TableCellData> row in grid.Data)
                {
                    writer.WriteWmlStartElement("tr");
                    int i = 0;
                    // Linear scan to the table row whose position equals exportedRows. For
                    // example, on the third grid row exportedRows is 2, so the scan stops at the
                    // third table row. If the grid has more rows than the table, the scan ends
                    // without a match and that w:tr gets no trPr.
                    foreach (TableRow docxRow in table.Rows)
                    {
                        if (exportedRows == i)
                        {
                            ExportTableRowProperties(docxRow);
                            exportedRows++;
                            break;
                        }
                        i++;
                    }
                    foreach (TableCellData cellData in row)
                    {
                        // Empty and HMerge entries write no w:tc at all. The columns of a
                        // horizontally spanned cell are announced through the gridSpan on its own
                        // tcPr instead.
                        if (cellData.Type == TableCellType.Empty || cellData.Type == TableCellType.HMerge)
                            continue;

                        if (cellData.Type == TableCellType.VMerge)
                        {
                            // Writes a continuation cell that carries the merged cell's borders
                            // and span under a bare vMerge. It pairs with the vMerge restart
                            // written where the vertical span begins.
                            this.ExportVMergeCell(cellData.Cell);
                        }
                        else if (cellData.Type == TableCellType.Cell)
                        {
                            this.ExportTableCell(table, cellData, exporter);

                        }
                    }
                    writer.WriteEndElement();
                }
            }
            finally
            {
                writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes a complete cell: tcPr first, then each block of the cell in order through the
        /// main exporter. The nesting level on the writer's context is raised before tc opens and
        /// lowered after it closes, bracketing everything the cell's blocks write.
        /// </summary>
        private void ExportTableCell(Table table, TableCellData cellData, MainDocumentExporter exporter)
        {
            writer.Context.AddNestingLevel();
            this.writer.WriteWmlStartElement("tc");
            this.ExportTableCellProperties(table, cellData.Cell);
            
            foreach (var block in cellData.Cell.Blocks)
            {
                exporter.ExportBlock(block);
            }
            this.writer.WriteEndElement();

            writer.Context.RemoveNestingLevel();
        }

        /// <summary>
        /// The current properties go first, in the order tblStyle, tblLook, bidiVisual, tblLayout,
        /// tblW, then the common set. The pre-revision snapshot, when present, goes last as
        /// tblPrChange inside the same tblPr. The cast expects table.Properties to be a
        /// TableProperties; any other type throws InvalidCastException.
        /// </summary>
        void ExportTableProperties(Table table)
        {
            this.writer.WriteWmlStartElement("tblPr");
            try
            {
                TableProperties properties = (TableProperties)table.Properties;
                this.ExportTableStyle(table.StyleName);
                this.ExportTableLook(table);
                this.ExportTableFlowDirection(table);
                this.ExportTableLayout(table);
                this.ExportTablePrefferedWidth(table);

                this.ExportTableCommonProperties(properties);

                if(properties.HasRevisions)
                {
                    ExportTableOriginalProperties((TableProperties)properties.OriginalProperties, properties.RevisionInfo, table);
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Wraps a second tblPr that follows the revision info attributes written by
        /// WriteRevisionInfo. Flow direction, layout and tblW are read from the table itself, so
        /// they repeat the current values. Only the style name and the common properties come from
        /// the original snapshot, and tblLook is not part of this copy.
        /// </summary>
        private void ExportTableOriginalProperties(TableProperties tableProperties, Telerik.WinForms.Documents.Model.Revisions.RevisionInfo revisionInfo, Table table)
        {
            this.writer.WriteWmlStartElement("tblPrChange");
            try
            {
                OpenXmlHelper.WriteRevisionInfo(revisionInfo, this.writer);
                this.writer.WriteWmlStartElement("tblPr");
                try
                {
                    this.ExportTableFlowDirection(table);
                    this.ExportTableLayout(table);
                    this.ExportTablePrefferedWidth(table);
                    this.ExportTableStyle(tableProperties.StyleName);
                    ExportTableCommonProperties(tableProperties);
                }
                finally
                {
                    this.writer.WriteEndElement();
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Shared by the current and the original tblPr, so both use the same element set. Each
        /// element appears only when its own test passes, in this order: cell margins, spacing,
        /// indent, jc, shading, borders.
        /// </summary>
        private void ExportTableCommonProperties(TableProperties tableProperties)
        {
            this.ExportTableTableCellPadding(tableProperties);
            this.ExportTableTableCellSpacing(tableProperties);
            this.ExportTableIndent(tableProperties);
            this.ExportTableHorizontalAlignment(tableProperties);
            this.ExportTableBackground(tableProperties);
            this.ExportTableBorders(tableProperties);
        }

        /// <summary>
        /// A null or empty style name writes no tblStyle element.
        /// </summary>
        void ExportTableStyle(string styleName)
        {
            if (!string.IsNullOrEmpty(styleName))
            {
                this.writer.WriteWmlStartElement("tblStyle");
                this.writer.WriteWmlAttribute("val", styleName);
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// The helper turns the table's look settings into the attribute value; an empty result
        /// means no tblLook element is written.
        /// </summary>
        void ExportTableLook(Table table) 
        {
            string tableLookValue = OpenXmlHelper.GetTableLookValue(table.TableLook);

            if (!string.IsNullOrEmpty(tableLookValue))
            {
                this.writer.WriteWmlValue("tblLook", tableLookValue);
            }
        }

        /// <summary>
        /// Writes tblCellMar only when the padding passes ShouldSerializeProperty and at least one
        /// side is non-zero, and omits zero sides within it. For example, padding Top 0, Left 5,
        /// Bottom 0, Right 5 yields only left and right children, each in dxa (twentieths of a
        /// point).
        /// </summary>
        public void ExportTableTableCellPadding(TableProperties tableProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Table.CellPaddingProperty, tableProperties) &&
                (tableProperties.CellPadding.Top != 0 || tableProperties.CellPadding.Left != 0 || tableProperties.CellPadding.Bottom != 0 || 
                tableProperties.CellPadding.Right != 0))
            {
                this.writer.WriteWmlStartElement("tblCellMar");
                try
                {
                    if (tableProperties.CellPadding.Top != 0)
                    {
                        this.writer.WriteWmlStartElement("top");
                        this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableProperties.CellPadding.Top));
                        this.writer.WriteWmlAttribute("type", "dxa");
                        this.writer.WriteEndElement();
                    }
                    if (tableProperties.CellPadding.Left != 0)
                    {
                        this.writer.WriteWmlStartElement("left");
                        this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableProperties.CellPadding.Left));
                        this.writer.WriteWmlAttribute("type", "dxa");
                        this.writer.WriteEndElement();
                    }
                    if (tableProperties.CellPadding.Bottom != 0)
                    {
                        this.writer.WriteWmlStartElement("bottom");
                        this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableProperties.CellPadding.Bottom));
                        this.writer.WriteWmlAttribute("type", "dxa");
                        this.writer.WriteEndElement();
                    }
                    if (tableProperties.CellPadding.Right != 0)
                    {
                        this.writer.WriteWmlStartElement("right");
                        this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableProperties.CellPadding.Right));
                        this.writer.WriteWmlAttribute("type", "dxa");
                        this.writer.WriteEndElement();
                    }
                }
                finally
                {
                    this.writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// tblLayout is always written, unlike most optional table elements, with its type taken
        /// from the table's LayoutMode.
        /// </summary>
        private void ExportTableLayout(Table table)
        {
            this.writer.WriteWmlStartElement("tblLayout");
            this.writer.WriteWmlAttribute("type", OpenXmlHelper.ConvertTableLayoutModeToString(table.LayoutMode));
            this.writer.WriteEndElement();
        }

        /// <summary>
        /// bidiVisual is an empty flag element, so left-to-right tables write nothing here.
        /// </summary>
        private void ExportTableFlowDirection(Table table)
        {
            if (table.FlowDirection == Telerik.WinControls.RichTextEditor.UI.FlowDirection.RightToLeft)
            {
                this.writer.WriteWmlStartElement("bidiVisual");
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Alpha 0 is a fully transparent colour, so no shd is written for it. The clear pattern
        /// with an auto pattern colour lets only the fill show. With a theme colour set, shade
        /// takes precedence over tint: if both strings are present, only themeFillShade is written.
        /// Cells whose own background is transparent also use this method to copy the table shading
        /// into their tcPr.
        /// </summary>
        public void ExportTableBackground(TableProperties tableProperties)
        {
            if (tableProperties.Background.A != 0 && OpenXmlHelper.ShouldSerializeProperty(Table.BackgroundProperty, tableProperties))
            {
                this.writer.WriteWmlStartElement("shd");
                this.writer.WriteWmlAttribute("val", "clear");
                this.writer.WriteWmlAttribute("color", "auto");
                this.writer.WriteWmlAttribute("fill", OpenXmlHelper.ConvertColorToString(tableProperties.Background));
                if (tableProperties.ThemeBackground != ThemeColorType.None)
                {
                    this.writer.WriteWmlAttribute("themeFill", tableProperties.ThemeBackground.ToString());

                    if (!string.IsNullOrEmpty(tableProperties.ThemeFillShade))
                    {
                        this.writer.WriteWmlAttribute("themeFillShade", tableProperties.ThemeFillShade);
                    } 
                    else if (!string.IsNullOrEmpty(tableProperties.ThemeFillTint))
                    {
                        this.writer.WriteWmlAttribute("themeFillTint", tableProperties.ThemeFillTint);
                    }
                }
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// A zero indent writes nothing. Any other value, negative included, is written as it
        /// stands in dxa.
        /// </summary>
        void ExportTableIndent(TableProperties tableProperties)
        {
            if (tableProperties.TableIndent != 0)
            {
                this.writer.WriteWmlStartElement("tblInd");
                this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableProperties.TableIndent));
                this.writer.WriteWmlAttribute("type", "dxa");
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// jc appears only when the alignment property passes ShouldSerializeProperty, converted to
        /// its OpenXML string by the helper.
        /// </summary>
        void ExportTableHorizontalAlignment(TableProperties tableProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Table.HorizontalAlignmentProperty, tableProperties))
            {
                this.writer.WriteWmlValue("jc", OpenXmlHelper.ConvertTableHorizontalAlignmentToString(tableProperties.HorizontalAlignment));
            }
        }

        /// <summary>
        /// Null or Auto preferred widths use the measured desired width of the first layout box.
        /// Fixed widths are capped at that measured width: a preferred 500 with a desired width of
        /// 400 writes the dxa value of 400. Percent widths are written in fiftieths of a percent,
        /// so 100 percent becomes w 5000 with type pct.
        /// </summary>
        void ExportTablePrefferedWidth(Table table)
        {
            this.writer.WriteWmlStartElement("tblW");
            try
            {
                if (table.PreferredWidth == null || table.PreferredWidth.Type == TableWidthUnitType.Auto)
                {
                    this.writer.WriteWmlAttribute("w", Unit.DipToTwip(table.FirstLayoutBox.DesiredSize.Width));
                    this.writer.WriteWmlAttribute("type", "dxa");
                }
                else if (table.PreferredWidth.Type == TableWidthUnitType.Fixed)
                {
                    this.writer.WriteWmlAttribute("w", Unit.DipToTwip(Math.Min(table.FirstLayoutBox.DesiredSize.Width, table.PreferredWidth.Value)));
                    this.writer.WriteWmlAttribute("type", "dxa");
                }
                else if (table.PreferredWidth.Type == TableWidthUnitType.Percent)
                {
                    this.writer.WriteWmlAttribute("w", table.PreferredWidth.Value * 50);
                    this.writer.WriteWmlAttribute("type", "pct");

                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Skipped at zero or when ShouldSerializeProperty rejects the property. Otherwise the twip
        /// value is halved before it is written, so spacing that converts to 120 twips is written
        /// as w 60.
        /// </summary>
        public void ExportTableTableCellSpacing(TableProperties tableProperties)
        {
            if (tableProperties.CellSpacing != 0 && OpenXmlHelper.ShouldSerializeProperty(Table.CellSpacingProperty, tableProperties))
            {
                this.writer.WriteWmlStartElement("tblCellSpacing");
                // w:w is double the value of the CellSpacing
                this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableProperties.CellSpacing) / 2);
                this.writer.WriteWmlAttribute("type", "dxa");
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes one gridCol per grid column, with the width truncated to whole twips by the int
        /// cast. The column count here is the one EnsureProperTableGridColumnsCount settled on in
        /// Export.
        /// </summary>
        private void ExportTableGrid(Table table)
        {
            this.writer.WriteWmlStartElement("tblGrid");
            try
            {
                foreach (TableGridColumn col in table.Grid.Columns)
                {
                    this.writer.WriteWmlStartElement("gridCol");
                    this.writer.WriteWmlAttribute("w", (int)Unit.DipToTwip(col.Width));
                    this.writer.WriteEndElement();
                }

                // tblGridChange is emitted when the table itself or any row carries a revision. It
                // repeats the current column widths under the table's revision info, even when
                // only rows have revisions.
                if (table.Properties.HasRevisions || table.Rows.Any(r => r.Properties.HasRevisions || r.ElementRevisionInfo != null))
                {
                    this.writer.WriteWmlStartElement("tblGridChange");
                    OpenXmlHelper.WriteRevisionInfo(table.Properties.RevisionInfo, writer);

                    this.writer.WriteWmlStartElement("tblGrid");

                    foreach (TableGridColumn col in table.Grid.Columns)
                    {
                        this.writer.WriteWmlStartElement("gridCol");
                        this.writer.WriteWmlAttribute("w", (int)Unit.DipToTwip(col.Width));
                        this.writer.WriteEndElement();
                    }

                    this.writer.WriteEndElement();
                    this.writer.WriteEndElement();
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        void ExportBorder(string borderName, Border border)
        {
            // Inherit has no OpenXML border name (the lookup below throws for it): an inherited
            // border takes the table's, so the cell writes none of its own.
            if (border == null || border.Style == BorderStyle.None || border.Style == BorderStyle.Inherit)
                return;

            string borderStyle = OpenXmlHelper.ConvertBorderStyleToString(border.Style);

            // A zero thickness keeps the element but names it with the None style, so the side is
            // still written explicitly.
            if (border.Thickness == 0)
            {
                borderStyle = OpenXmlHelper.ConvertBorderStyleToString(BorderStyle.None);
            }
            string color = OpenXmlHelper.ConvertColorToString(border.Color);

            this.writer.WriteWmlStartElement(borderName);
            this.writer.WriteWmlAttribute("val", borderStyle);
            // sz is in eighths of a point, and the int cast truncates. A thickness converting to
            // 1.5 points writes 12, and 0.9 points writes 7. space is always 0.
            this.writer.WriteWmlAttribute("sz", (int)(Unit.DipToPoint(border.Thickness) * 8));
            this.writer.WriteWmlAttribute("space", "0");
            this.writer.WriteWmlAttribute("color", color);
            // The theme colour name is lower-cased. Shade takes precedence over tint, so only one
            // of themeShade and themeTint is ever written.
            if (border.ThemeColor != ThemeColorType.None)
            {
                this.writer.WriteWmlAttribute("themeColor", border.ThemeColor.ToString().ToLowerInvariant());
                if (!string.IsNullOrEmpty(border.ThemeColorShade))
                {
                    this.writer.WriteWmlAttribute("themeShade", border.ThemeColorShade);
                }
                else if (!string.IsNullOrEmpty(border.ThemeColorTint))
                {
                    this.writer.WriteWmlAttribute("themeTint", border.ThemeColorTint);
                }
            }
            this.writer.WriteEndElement();
        }

        /// <summary>
        /// Drops the whole tblBorders element when all six sides are None. With a mix, only the
        /// sides ExportBorder accepts are written, because it skips null, None and Inherit sides.
        /// </summary>
        public void ExportTableBorders(TableProperties tableProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Table.BordersProperty, tableProperties))
            {
                if (tableProperties.Borders.Left.Style == BorderStyle.None &&
                    tableProperties.Borders.Top.Style == BorderStyle.None &&
                    tableProperties.Borders.Right.Style == BorderStyle.None &&
                    tableProperties.Borders.Bottom.Style == BorderStyle.None &&
                    tableProperties.Borders.InsideHorizontal.Style == BorderStyle.None &&
                    tableProperties.Borders.InsideVertical.Style == BorderStyle.None)
                    return;

                this.writer.WriteWmlStartElement("tblBorders");
                try
                {
                    ExportBorder("left", tableProperties.Borders.Left);
                    ExportBorder("top", tableProperties.Borders.Top);
                    ExportBorder("right", tableProperties.Borders.Right);
                    ExportBorder("bottom", tableProperties.Borders.Bottom);
                    ExportBorder("insideH", tableProperties.Borders.InsideHorizontal);
                    ExportBorder("insideV", tableProperties.Borders.InsideVertical);
                }
                finally
                {
                    this.writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Writes the row and the column band sizes independently, each only when it is non-zero.
        /// The values are passed as float to the writer's value method.
        /// </summary>
        public void ExportTableStyleBandSize(TableProperties tableProperties)
        {
            if (tableProperties.RowBandSize != 0)
            {
                this.writer.WriteWmlValue("tblStyleRowBandSize", (float)tableProperties.RowBandSize);
            }
            if (tableProperties.ColumnBandSize != 0)
            {
                this.writer.WriteWmlValue("tblStyleColBandSize", (float)tableProperties.ColumnBandSize);
            }
        }

        /// <summary>
        /// Inside trPr the order is height, then trPrChange with the pre-revision height, then the
        /// ins or del mark for an inserted or deleted row. An empty trPr is still written when none
        /// of the three applies.
        /// </summary>
        void ExportTableRowProperties(TableRow row)
        {
            this.writer.WriteWmlStartElement("trPr");
            try
            {
                this.ExportTableRowHeight((TableRowProperties)row.Properties);

                if (row.Properties.HasRevisions)
                {
                    this.ExportTableRowOriginalProperties((TableRowProperties)row.Properties.OriginalProperties, row.Properties.RevisionInfo);
                }
                if (row.ElementRevisionInfo != null)
                {
                    this.ExportRowRevisionInfo(row.ElementRevisionInfo);
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// A row revision must be either a deletion or an insertion. Anything else throws
        /// InvalidOperationException before any element is opened, and the exception then passes
        /// through the trPr and tbl finally blocks.
        /// </summary>
        void ExportRowRevisionInfo(Telerik.WinForms.Documents.Model.Revisions.DocumentElementRevisionInfo rowRevisionInfo)
        {
            if (rowRevisionInfo.IsDeleted)
            {
                this.writer.WriteWmlStartElement("del");
            }
            else if (rowRevisionInfo.IsInserted)
            {
                this.writer.WriteWmlStartElement("ins");
            }
            else
            {
                throw new InvalidOperationException("Unknown row revision type");
            }
            OpenXmlHelper.WriteRevisionInfo(rowRevisionInfo.RevisionInfo, this.writer);
            this.writer.WriteEndElement();
        }

        /// <summary>
        /// Wraps the original row properties in a trPr after the revision info attributes. Only the
        /// row height is carried into this copy.
        /// </summary>
        void ExportTableRowOriginalProperties(TableRowProperties tableRowProperties, Telerik.WinForms.Documents.Model.Revisions.RevisionInfo revisionInfo)
        {
            this.writer.WriteWmlStartElement("trPrChange");
            try
            {
                OpenXmlHelper.WriteRevisionInfo(revisionInfo, this.writer);

                this.writer.WriteWmlStartElement("trPr");
                try
                {
                    this.ExportTableRowHeight(tableRowProperties);
                }
                finally
                {
                    this.writer.WriteEndElement();
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Zero or negative heights write nothing. hRule atLeast makes the value a minimum, so the
        /// row can still grow taller than it to fit its content.
        /// </summary>
        private void ExportTableRowHeight(TableRowProperties row)
        {
            if (row.Height > 0)
            {
                this.writer.WriteWmlStartElement("trHeight");
                this.writer.WriteWmlAttribute("val", (double)Unit.DipToTwipF(row.Height));
                this.writer.WriteWmlAttribute("hRule", "atLeast");

                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// The continuation cell repeats the merged cell's borders and gridSpan, so it covers the
        /// same columns as the cell above. A bare vMerge with no val continues the merge started by
        /// vMerge restart. The empty p is there because a w:tc must contain a paragraph. The merged
        /// cell's own blocks are not exported again.
        /// </summary>
        private void ExportVMergeCell(TableCell mergedCell)
        {
            int colSpan = mergedCell.ColumnSpan;

            this.writer.WriteWmlStartElement("tc");
            this.writer.WriteWmlStartElement("tcPr");

            ExportTableCellBorders((mergedCell.Properties as TableCellProperties));
            if (colSpan != 1)
            {
                this.writer.WriteWmlStartElement("gridSpan");
                this.writer.WriteWmlAttribute("val", colSpan);
                this.writer.WriteEndElement();
            }

            this.writer.WriteWmlStartElement("vMerge");
            this.writer.WriteEndElement();

            this.writer.WriteEndElement(); // tcPr element

            this.writer.WriteWmlStartElement("p");

            this.writer.WriteEndElement();

            this.writer.WriteEndElement();
        }

        /// <summary>
        /// The order is tcW, gridSpan, vMerge restart, then the common properties and a tcPrChange.
        /// With its own revision, the cell writes its original properties under its own revision
        /// info. Otherwise, when only the table has a revision, the current cell properties are
        /// repeated under the table's revision info, so every cell of a revised table carries a
        /// tcPrChange.
        /// </summary>
        void ExportTableCellProperties(Table table, TableCell tableCell)
        {
            this.writer.WriteWmlStartElement("tcPr");
            try
            {
                TableCellProperties tableCellProperties = (TableCellProperties)tableCell.Properties;
                this.ExportTableCellPreferedWidth(table, tableCell);
                this.ExportTableCellColumnSpan(tableCell);
                this.ExportTableCellRowSpan(tableCell);

                this.ExportTebleCellCommonProperties(tableCellProperties, table);

                if(tableCellProperties.HasRevisions)
                {
                    this.ExportTableCellOriginalProperties((TableCellProperties)tableCellProperties.OriginalProperties, tableCellProperties.RevisionInfo,
                        tableCell, table);
                } 
                else if(table.Properties.HasRevisions)
                {
                    this.ExportTableCellOriginalProperties(tableCellProperties, table.Properties.RevisionInfo, tableCell, table);
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// The snapshot tcPr recomputes tcW from the table and the cell and then writes the common
        /// properties. gridSpan and vMerge are not repeated in it.
        /// </summary>
        private void ExportTableCellOriginalProperties(TableCellProperties cellProperties, Telerik.WinForms.Documents.Model.Revisions.RevisionInfo revisionInfo,
            TableCell tableCell, Table table)
        {
            this.writer.WriteWmlStartElement("tcPrChange");
            try
            {
                OpenXmlHelper.WriteRevisionInfo(revisionInfo, this.writer);

                this.writer.WriteWmlStartElement("tcPr");
                try
                {
                    this.ExportTableCellPreferedWidth(table, tableCell);
                    this.ExportTebleCellCommonProperties(cellProperties, table);
                }
                finally
                {
                    this.writer.WriteEndElement();
                }
            }
            finally
            {
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Shading falls back to the table's. A transparent cell background over a non-transparent
        /// table background writes the table's shd into this tcPr, still subject to the table's
        /// ShouldSerializeProperty check. When both are transparent, no shd is written.
        /// </summary>
        private void ExportTebleCellCommonProperties(TableCellProperties cellProperties, Table table)
        {
            this.ExportTableCellBorders(cellProperties);
            this.ExportTableCellPadding(cellProperties);
            this.ExportTableCellVerticalAlignment(cellProperties);

            if (cellProperties.Background.A != 0)
            {
                this.ExportTableCellBackground(cellProperties);
            }
            else if (table.Background.A != 0)
            {
                this.ExportTableBackground((TableProperties)table.Properties);
            }
        }

        /// <summary>
        /// Follows the same rule as the table borders: tcBorders is dropped when all six sides are
        /// None, and null, None and Inherit sides are skipped inside it.
        /// </summary>
        public void ExportTableCellBorders(TableCellProperties cellProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(TableCell.BordersProperty, cellProperties))
            {
                if (cellProperties.Borders.Left.Style == BorderStyle.None &&
                    cellProperties.Borders.Top.Style == BorderStyle.None &&
                    cellProperties.Borders.Right.Style == BorderStyle.None &&
                    cellProperties.Borders.Bottom.Style == BorderStyle.None &&
                    cellProperties.Borders.InsideHorizontal.Style == BorderStyle.None &&
                    cellProperties.Borders.InsideVertical.Style == BorderStyle.None)
                    return;

                this.writer.WriteWmlStartElement("tcBorders");
                try
                {
                    ExportBorder("left", cellProperties.Borders.Left);
                    ExportBorder("top", cellProperties.Borders.Top);
                    ExportBorder("right", cellProperties.Borders.Right);
                    ExportBorder("bottom", cellProperties.Borders.Bottom);
                    ExportBorder("insideH", cellProperties.Borders.InsideHorizontal);
                    ExportBorder("insideV", cellProperties.Borders.InsideVertical);
                }
                finally
                {
                    this.writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Fixed widths go out as whole twips with type dxa, and percent widths as fiftieths of a
        /// percent with type pct. A width of any other type writes no tcW.
        /// </summary>
        private void ExportTableCellPreferedWidth(Table table, TableCell tableCell)
        {
            TableWidthUnit totalTableCellWidth = GetTotalTableCellWidth(table, tableCell);

            if (totalTableCellWidth != null)
            {
                if (totalTableCellWidth.Type == TableWidthUnitType.Fixed)
                {
                    this.writer.WriteWmlStartElement("tcW");
                    this.writer.WriteWmlAttribute("w", (int)Unit.DipToTwip(totalTableCellWidth.Value));
                    this.writer.WriteWmlAttribute("type", "dxa");
                    this.writer.WriteEndElement();
                }
                else if(totalTableCellWidth.Type == TableWidthUnitType.Percent)
                {
                    this.writer.WriteWmlStartElement("tcW");
                    this.writer.WriteWmlAttribute("w", totalTableCellWidth.Value * 50);
                    this.writer.WriteWmlAttribute("type", "pct");
                    this.writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// The starting column's width is looked up in this order: the grid column's
        /// PreferredWidth, then the cell's PreferredWidth, then a unit built from the grid column's
        /// measured Width. For spanning cells, each following column's preferred or measured value
        /// is added to Value, and the first unit's Type is kept.
        /// </summary>
        private TableWidthUnit GetTotalTableCellWidth(Table table, TableCell tableCell)
        {
            TableWidthUnit totalTableCellWidth = table.Grid.Columns[tableCell.GridColumnIndex].PreferredWidth;

            if (totalTableCellWidth == null)
            {
                totalTableCellWidth = tableCell.PreferredWidth;
            }
            if (totalTableCellWidth == null)
            {
                totalTableCellWidth = new TableWidthUnit(table.Grid.Columns[tableCell.GridColumnIndex].Width);
            }
            if (tableCell.ColumnSpan > 1)
            {
                // For a cell at GridColumnIndex 1 with ColumnSpan 3, i runs over 2 and 3. With
                // preferred widths of 20, 30 and 10 percent, the result is Percent 60, which tcW
                // writes as 3000 pct.
                for (int i = tableCell.GridColumnIndex + 1; i < tableCell.ColumnSpan + tableCell.GridColumnIndex; i++)
                {
                    TableWidthUnit tableCellColumnWidth = table.Grid.Columns[i].PreferredWidth;
                    if (tableCellColumnWidth == null)
                    {
                        tableCellColumnWidth = new TableWidthUnit(table.Grid.Columns[i].Width);
                    }
                    totalTableCellWidth = new TableWidthUnit(totalTableCellWidth.Type, totalTableCellWidth.Value + tableCellColumnWidth.Value);
                }
            }
            return totalTableCellWidth;
        }

        /// <summary>
        /// gridSpan is written only when ColumnSpan differs from 1, with the span count as its
        /// value.
        /// </summary>
        private void ExportTableCellColumnSpan(TableCell tableCell)
        {
            if (tableCell.ColumnSpan != 1)
            {
                this.writer.WriteWmlStartElement("gridSpan");
                this.writer.WriteWmlAttribute("val", tableCell.ColumnSpan);
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Marks the first cell of a vertical span. The cells below it are written by
        /// ExportVMergeCell with a bare vMerge.
        /// </summary>
        private void ExportTableCellRowSpan(TableCell tableCell)
        {
            if (tableCell.RowSpan != 1)
            {
                this.writer.WriteWmlStartElement("vMerge");
                this.writer.WriteWmlAttribute("val", "restart");
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Unlike tblCellMar, tcMar always writes all four sides, zeros included, in the order
        /// left, top, right, bottom, once the padding passes ShouldSerializeProperty.
        /// </summary>
        public void ExportTableCellPadding(TableCellProperties tableCellProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(TableCell.PaddingProperty, tableCellProperties))
            {
                this.writer.WriteWmlStartElement("tcMar");

                this.writer.WriteWmlStartElement("left");
                this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableCellProperties.Padding.Left));
                this.writer.WriteWmlAttribute("type", "dxa");
                this.writer.WriteEndElement();

                this.writer.WriteWmlStartElement("top");
                this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableCellProperties.Padding.Top));
                this.writer.WriteWmlAttribute("type", "dxa");
                this.writer.WriteEndElement();

                this.writer.WriteWmlStartElement("right");
                this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableCellProperties.Padding.Right));
                this.writer.WriteWmlAttribute("type", "dxa");
                this.writer.WriteEndElement();

                this.writer.WriteWmlStartElement("bottom");
                this.writer.WriteWmlAttribute("w", Unit.DipToTwip(tableCellProperties.Padding.Bottom));
                this.writer.WriteWmlAttribute("type", "dxa");
                this.writer.WriteEndElement();
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// vAlign appears only when the property passes ShouldSerializeProperty, converted to its
        /// OpenXML string by the helper.
        /// </summary>
        public void ExportTableCellVerticalAlignment(TableCellProperties tableCellProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(TableCell.VerticalAlignmentProperty, tableCellProperties))
            {
                this.writer.WriteWmlStartElement("vAlign");
                this.writer.WriteWmlAttribute("val", OpenXmlHelper.ConvertVerticalAlignmentToString(tableCellProperties.VerticalAlignment));
                this.writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Follows the same rules as the table shading, applied to the cell's own background and
        /// theme fill. A transparent colour writes nothing, and shade takes precedence over tint.
        /// </summary>
        public void ExportTableCellBackground(TableCellProperties tableCellProperties)
        {
            if (tableCellProperties.Background.A != 0 && OpenXmlHelper.ShouldSerializeProperty(TableCell.BackgroundProperty, tableCellProperties))
            {
                this.writer.WriteWmlStartElement("shd");
                this.writer.WriteWmlAttribute("val", "clear");
                this.writer.WriteWmlAttribute("color", "auto");
                this.writer.WriteWmlAttribute("fill", OpenXmlHelper.ConvertColorToString(tableCellProperties.Background));
                if (tableCellProperties.ThemeBackground != ThemeColorType.None)
                {
                    this.writer.WriteWmlAttribute("themeFill", tableCellProperties.ThemeBackground.ToString());
                    if (!string.IsNullOrEmpty(tableCellProperties.ThemeFillShade))
                    {
                        this.writer.WriteWmlAttribute("themeFillShade", tableCellProperties.ThemeFillShade);
                    }
                    else if (!string.IsNullOrEmpty(tableCellProperties.ThemeFillTint))
                    {
                        this.writer.WriteWmlAttribute("themeFillTint", tableCellProperties.ThemeFillTint);
                    }
                }
                this.writer.WriteEndElement();
            }
        }
    }
}
