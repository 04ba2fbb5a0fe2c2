/*
 * Writes a RadDocument's styles part: one styles element holding the document defaults, then one
 * style element per entry in the style repository. Every style type starts with shared attributes
 * and reference elements from ExportCommonStyleProperties. It then writes property blocks through
 * the paragraph, table and span exporters, so style formatting takes the same form as direct
 * formatting. Table styles also get one conditional-format element for each condition type that
 * maps to a name, filled by the same property-block writer. Each start element is closed in a
 * finally block.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Represents an instance capable of exporting the style definitions of a RadDocument instance to their Open XML representation.
    /// </summary>
    class StyleDefinitionsExporter : DocxPartExporterBase
    {
        #region Fields

        /// <summary>
        /// Created once in the constructor and bound to this exporter's writer; they are reused for
        /// every style that has paragraph or table properties.
        /// </summary>
        readonly ParagraphExporter paragraphExporter;
        readonly TableExporter tableExporter;
        readonly RadDocument document;

        #endregion

        #region Properties

        /// <summary>
        /// A fixed, backslash-separated path for the styles part inside the package.
        /// </summary>
        public override string PartPath
        {
            get
            {
                return @"word\styles.xml";
            }
        }

        #endregion

        #region Initialization

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinitionsExporter"/> class.
        /// </summary>
        /// <param name="writer">The writer.</param>
        /// <param name="document">The document whose style definition will be exported.</param>
        public StyleDefinitionsExporter(DocxExporter writer, RadDocument document)
            : base(writer)
        {
            // The base constructor has already stored the writer, so this.Writer is set before the
            // helper exporters are created from it.
            this.document = document;
            this.paragraphExporter = new ParagraphExporter(this.Writer);
            this.tableExporter = new TableExporter(this.Writer);
        }
        #endregion

        #region Methods

        /// <summary>
        /// Exports the style definitions of the document.
        /// </summary>
        public override void Export()
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.Styles);
            try
            {
                // The defaults element is always written first, even when the repository is empty,
                // so the styles element always has at least that one child.
                this.ExportDocumentDefault(this.document.Style);
                if (this.document.StyleRepository.Count > 0)
                {
                    foreach (var styleDefinition in this.document.StyleRepository)
                    {
                        // A style whose type matches none of the four cases is skipped and writes
                        // no element.
                        switch (styleDefinition.Type)
                        {
                            case StyleType.Character:
                                this.ExportSpanStyle(styleDefinition);
                                break;
                            case StyleType.Paragraph:
                                this.ExportParagraphStyle(styleDefinition);
                                break;
                            case StyleType.Table:
                                this.ExportTableStyle(styleDefinition);
                                break;
                            case StyleType.Numbering:
                                this.ExportNumberingStyle(styleDefinition);
                                break;
                        }
                    }
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportDocumentDefault(StyleDefinition styleDefinition)
        {
            // The defaults element is written even when both property sets are null. Run defaults
            // are written before paragraph defaults.
            this.Writer.WriteWmlStartElement(OpenXmlConstants.DocumentDefaults);
            try
            {
                if (styleDefinition.SpanProperties != null)
                    this.ExportDefaultSpanPropertiesStyles(styleDefinition.SpanProperties);
                if (styleDefinition.ParagraphProperties != null)
                    this.ExportDefaultParagraphPropertiesStyles(styleDefinition.ParagraphProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportParagraphStyle(StyleDefinition styleDefinition)
        {
            // A paragraph style writes its paragraph properties before its run properties, and
            // skips either block when it is null.
            this.Writer.WriteWmlStartElement(OpenXmlConstants.Style);
            try
            {
                this.ExportCommonStyleProperties(styleDefinition);
                if (styleDefinition.ParagraphProperties != null)
                    this.ExportParagraphPropertiesStyles(styleDefinition.ParagraphProperties);
                if (styleDefinition.SpanProperties != null)
                    this.ExportSpanPropertiesStyles(styleDefinition.SpanProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportCommonStyleProperties(StyleDefinition styleDefinition)
        {
            // A type outside the four cases leaves this empty, so the style-type attribute is
            // written with an empty value.
            var type = string.Empty;
            switch (styleDefinition.Type)
            {
                case StyleType.Character:
                    type = OpenXmlConstants.Character;
                    break;
                case StyleType.Paragraph:
                    type = OpenXmlConstants.Paragraph;
                    break;
                case StyleType.Table:
                    type = OpenXmlConstants.Table;
                    break;
                case StyleType.Numbering:
                    type = OpenXmlConstants.Numbering;
                    break;
            }
            // The type, id, default and custom flags are attributes of the style element, so they
            // are written before any child element below.
            Writer.WriteWmlAttribute(OpenXmlConstants.StyleType, type);
            Writer.WriteWmlAttribute(OpenXmlConstants.StyleId, styleDefinition.Name);

            // The default and custom flags are written as "1" only when true; otherwise they are
            // left out.
            if (styleDefinition.IsDefault)
                Writer.WriteWmlAttribute(OpenXmlConstants.IsDefaultStyle, "1");

            if (styleDefinition.IsCustom)
                Writer.WriteWmlAttribute(OpenXmlConstants.IsCustomStyle, "1");

            // The check is on Name, the identifier, but the value written is DisplayName, the
            // shown name.
            if (styleDefinition.Name != null)
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.StyleName);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, styleDefinition.DisplayName);
                Writer.WriteEndElement();
            }

            // A UIPriority of exactly 10000 is left out. Any other value, such as 99, produces a
            // priority element.
            if (styleDefinition.UIPriority != 10000)
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.StyleUIPriority);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, styleDefinition.UIPriority);
                Writer.WriteEndElement();
            }

            // The parent style is referenced by its Name, which matches the style id written for
            // that parent.
            if (styleDefinition.BasedOn != null)
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.StyleBasedOn);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, styleDefinition.BasedOn.Name);
                Writer.WriteEndElement();
            }

            if (styleDefinition.IsPrimary)
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.StyleIsPrimary);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, "1");
                Writer.WriteEndElement();
            }

            // Link and next-style references are written only for non-empty names.
            if (!string.IsNullOrEmpty(styleDefinition.LinkedStyleName))
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.StyleLink);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, styleDefinition.LinkedStyleName);
                Writer.WriteEndElement();
            }

            if (!string.IsNullOrEmpty(styleDefinition.NextStyleName))
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.StyleNext);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, styleDefinition.NextStyleName);
                Writer.WriteEndElement();
            }
        }

        private void ExportDefaultParagraphPropertiesStyles(ParagraphProperties paragraphProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.ParagraphPropertiesDefaults);
            try
            {
                // The same paragraph-properties writer used for styles fills the defaults; only
                // the wrapping element differs.
                this.ExportParagraphPropertiesStyles(paragraphProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportParagraphPropertiesStyles(ParagraphProperties paragraphProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.ParagraphProperties);
            try
            {
                // Common properties come first, then tab stops, then numbering when ListId should
                // be serialized, and alignment last.
                this.paragraphExporter.ExportParagraphCommonStyleProperties(paragraphProperties);
                this.paragraphExporter.ExportParagraphTabStops(paragraphProperties);
                if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.ListIdProperty, paragraphProperties))
                    this.ExportNumberingProperties(paragraphProperties);
                if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.TextAlignmentProperty, paragraphProperties))
                    this.paragraphExporter.ExportParagraphAlignmentTag(paragraphProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSpanStyle(StyleDefinition styleDefinition)
        {
            // A character style writes only run properties after the common part.
            this.Writer.WriteWmlStartElement(OpenXmlConstants.Style);
            try
            {
                this.ExportCommonStyleProperties(styleDefinition);
                if (styleDefinition.SpanProperties != null)
                    this.ExportSpanPropertiesStyles(styleDefinition.SpanProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportDefaultSpanPropertiesStyles(SpanProperties spanProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.RunPropertiesDefaults);
            try
            {
                // Wraps the regular run-properties writer so the defaults use the same property
                // rules as character styles.
                this.ExportSpanPropertiesStyles(spanProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportSpanPropertiesStyles(SpanProperties spanProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.RunProperties);
            try
            {
                // A fresh SpanExporter is built for each call, wrapping this exporter's writer,
                // and writes the same property set that span runs use.
                SpanExporter spanExporter = new SpanExporter(this.Writer);
                spanExporter.ExportSpanCommonStyleProperties(spanProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportTableStyle(StyleDefinition styleDefinition)
        {
            // The common part comes first, then the property blocks for the whole table, then the
            // per-condition overrides.
            this.Writer.WriteWmlStartElement(OpenXmlConstants.Style);
            try
            {
                this.ExportCommonStyleProperties(styleDefinition);
                this.ExportAllStylePropertiesTypes(styleDefinition);
                this.ExportConditionalTableStyles(styleDefinition);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes paragraph, run, table, row and cell blocks in that order, skipping each null set.
        /// It serves both the whole table style and each conditional style.
        /// </summary>
        private void ExportAllStylePropertiesTypes(StyleDefinition styleDefinition)
        {
            if (styleDefinition.ParagraphProperties != null)
                this.ExportParagraphPropertiesStyles(styleDefinition.ParagraphProperties);
            if (styleDefinition.SpanProperties != null)
                this.ExportSpanPropertiesStyles(styleDefinition.SpanProperties);
            if (styleDefinition.TableProperties != null)
                this.ExportTablePropertiesStyles(styleDefinition.TableProperties);
            if (styleDefinition.TableRowProperties != null)
                this.ExportTableRowPropertiesStyles(styleDefinition.TableRowProperties);
            if (styleDefinition.TableCellProperties != null)
                this.ExportTableCellPropertiesStyles(styleDefinition.TableCellProperties);
        }

        /// <summary>
        /// Each key's StyleDefinition contributes only its property blocks, with no name, type or
        /// other common attributes.
        /// </summary>
        private void ExportConditionalTableStyles(StyleDefinition styleDefinition)
        {
            if (styleDefinition.ConditionalTableStylesCollection.Count > 0)
            {
                foreach (ConditionalTableStyleTypes type in styleDefinition.ConditionalTableStylesCollection.Keys)
                {
                    StyleDefinition conditionalTableStyles = styleDefinition.ConditionalTableStylesCollection[type];
                    string conditionalTableType = OpenXmlHelper.GetConditionalTableStyleTypeInString(type);
                    // A condition type that GetConditionalTableStyleTypeInString turns into null
                    // or empty is skipped and writes no element.
                    if (!string.IsNullOrEmpty(conditionalTableType))
                    {
                        this.Writer.WriteWmlStartElement(OpenXmlConstants.ConditionalTableStyle);
                        try
                        {
                            this.Writer.WriteWmlAttribute(OpenXmlConstants.Type, conditionalTableType);
                            this.ExportAllStylePropertiesTypes(conditionalTableStyles);
                        }
                        finally
                        {
                            this.Writer.WriteEndElement();
                        }
                    }
                }
            }
        }

        private void ExportTablePropertiesStyles(TableProperties tableProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.TableProperties);
            try
            {
                // The band size, borders, background, cell padding and cell spacing are each
                // written by the table exporter, in that order.
                this.tableExporter.ExportTableStyleBandSize(tableProperties);
                this.tableExporter.ExportTableBorders(tableProperties);
                this.tableExporter.ExportTableBackground(tableProperties);
                this.tableExporter.ExportTableTableCellPadding(tableProperties);
                this.tableExporter.ExportTableTableCellSpacing(tableProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportTableRowPropertiesStyles(TableRowProperties tableRowProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.TableRowProperties);
            try
            {
                // Height is the only row property written, and only when it is positive. A zero
                // height still leaves an empty row-properties element.
                if (tableRowProperties.Height > 0)
                {
                    this.Writer.WriteWmlStartElement(OpenXmlConstants.TableRowHeight);
                    // Height is stored in DIPs and converted to twips with Unit.DipToTwip before
                    // writing.
                    this.Writer.WriteWmlAttribute(OpenXmlConstants.Value, Unit.DipToTwip(tableRowProperties.Height));
                    this.Writer.WriteEndElement();
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportTableCellPropertiesStyles(TableCellProperties tableCellProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.TableCellProperties);
            try
            {
                // Borders, background, vertical alignment and padding come from the table exporter
                // in the same form it uses for cells.
                this.tableExporter.ExportTableCellBorders(tableCellProperties);
                this.tableExporter.ExportTableCellBackground(tableCellProperties);
                this.tableExporter.ExportTableCellVerticalAlignment(tableCellProperties);
                this.tableExporter.ExportTableCellPadding(tableCellProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// ParagraphProperties is read without a null check, so a numbering style needs non-null
        /// paragraph properties.
        /// </summary>
        private void ExportNumberingStyle(StyleDefinition styleDefinition)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.Style);
            try
            {
                // Besides the common part, a numbering style writes only its list reference,
                // wrapped in paragraph properties.
                this.ExportCommonStyleProperties(styleDefinition);
                // Only a ListId of 0 or above is written, so the -1 value that means no list is
                // left out.
                if (styleDefinition.ParagraphProperties.ListId > -1)
                {
                    this.Writer.WriteWmlStartElement(OpenXmlConstants.ParagraphProperties);
                    try
                    {
                        this.ExportNumberingProperties(styleDefinition.ParagraphProperties);
                    }
                    finally
                    {
                        this.Writer.WriteEndElement();
                    }
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportNumberingProperties(ParagraphProperties paragraphProperties)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.ListProperties);
            try
            {
                // A list level of 0 is left out and only the id is written. For example, level 2
                // with id 5 writes both values, while level 0 with id 5 writes only the id.
                if (paragraphProperties.ListLevel > 0)
                {
                    this.Writer.WriteWmlValue(OpenXmlConstants.ListLevel, (float)paragraphProperties.ListLevel);
                }
                // The list id is always written, and both values are passed to WriteWmlValue as
                // float.
                this.Writer.WriteWmlValue(OpenXmlConstants.ListId, (float)paragraphProperties.ListId);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }
        #endregion
    }
}
