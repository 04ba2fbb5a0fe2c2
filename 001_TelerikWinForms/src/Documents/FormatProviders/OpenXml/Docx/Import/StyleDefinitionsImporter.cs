/*
 * Reads the styles part of a DOCX package with a forward-only pull reader and fills a
 * StyleRepository with what it finds. Import checks that the root is w:styles and then walks its
 * children: w:docDefaults yields document default paragraph and character styles, and each
 * non-empty w:style becomes a Style. The child elements of each style are handed to the span,
 * paragraph, table and table-cell property importers. Every helper shares the one Reader from the
 * base class, so each must be entered on its start element and leaves at its matching end element.
 * A style that lacks an ID gets one from its name, or a generated "StyleN", before it is
 * registered.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class StyleDefinitionsImporter : DocxPartImporterBase
    {
        /// <summary>
        /// Receives every registered style and document default, and is also scanned by
        /// GetNextStyleId to avoid giving out an ID that is already taken.
        /// </summary>
        internal readonly StyleRepository styleRepository;

        public override string PartPath
        {
            get
            {
                return "word\\styles.xml";
            }
        }

        public StyleDefinitionsImporter(DocxImporter reader, StyleRepository styleRepository)
            : base(reader)
        {
            this.styleRepository = styleRepository;
        }

        public override void Import()
        {
            // The XML declaration is consumed first, and one Read then moves to the root element,
            // which is checked to be w:styles.
            this.Reader.ReadXmlDeclaration();
            this.Reader.Read();
            this.Reader.EnsureStartElementWithName("w:styles");

            // A self-closing <w:styles/> has no end element, so the loop below would never find
            // one; return at once instead.
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            // Children other than docDefaults and style are passed over simply by reading on. The
            // loop ends at the root's end tag or when the reader runs out of nodes.
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:styles"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:docDefaults"))
                {
                    this.ReadDocumentDefaults();
                }
                else if (this.Reader.IsElementWithName("w:style"))
                {
                    this.ReadStyle();
                }
            }
        }

        private void ReadDocumentDefaults()
        {
            this.Reader.EnsureStartElementWithName("w:docDefaults");

            // Same self-closing guard as in Import, because an empty element has no end tag to
            // stop the loop.
            if (Reader.IsEmptyElement())
            {
                return;
            }
            while (Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:docDefaults"))
                {
                    return;
                }

                // rPrDefault and pPrDefault each add their own document default style rather than
                // sharing one.
                if (this.Reader.IsElementWithName("w:rPrDefault"))
                {
                    this.ReadDefaultSpanStyle();
                }
                else if (this.Reader.IsElementWithName("w:pPrDefault"))
                {
                    this.ReadDefaultParagraphStyle();
                }
            }
        }

        private void ReadDefaultParagraphStyle()
        {
            this.Reader.EnsureStartElementWithName("w:pPrDefault");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }
            
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:pPrDefault"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:pPr"))
                {
                    // Each w:pPr inside pPrDefault builds a fresh Paragraph-typed style registered
                    // as a document default. The character default below is built the same way
                    // with the Character type.
                    Style defaultStyle = new Style();
                    defaultStyle.StyleType = StyleType.Paragraph;
                    this.ReadParagraphStyleProperties(defaultStyle);
                    this.styleRepository.RegisterDocumentDefaultStyle(defaultStyle);
                }
            }
        }

        private void ReadDefaultSpanStyle()
        {
            this.Reader.EnsureStartElementWithName("w:rPrDefault");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:rPrDefault"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:rPr"))
                {
                    Style defaultStyle = new Style();
                    defaultStyle.StyleType = StyleType.Character;
                    this.ReadSpanStyleProperties(defaultStyle);
                    this.styleRepository.RegisterDocumentDefaultStyle(defaultStyle);
                }
            }
        }

        private void ReadStyle()
        {
            this.Reader.EnsureStartElementWithName("w:style");

            // An empty w:style has no children and is never registered, even if it carries a
            // styleId attribute.
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            // Attributes are read while the reader is still on the start element, before the loop
            // moves past it. w:default and w:customStyle fall back to false when they are absent.
            Style className = new Style();
            className.StyleType = OpenXmlHelper.ConvertStringToStyleType(Reader.GetStringAttribute("w:type"));
            className.StyleID = this.Reader.GetStringAttribute("w:styleId");
            className.IsDefault = this.Reader.GetBoolAttribute("w:default", false);
            className.IsCustom = this.Reader.GetBoolAttribute("w:customStyle", false);

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:style"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:name"))
                {
                    className.Name = this.Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:uiPriority"))
                {
                    int value = this.Reader.GetIntValue();
                    className.UIPriority = value;
                }
                else if (this.Reader.IsElementWithName("w:pPr"))
                {
                    this.ReadParagraphStyleProperties(className);
                }
                else if (this.Reader.IsElementWithName("w:rPr"))
                {
                    this.ReadSpanStyleProperties(className);
                }
                else if (this.Reader.IsElementWithName("w:tblPr"))
                {
                    this.ReadTableStyleProperties(className);
                }
                else if (this.Reader.IsElementWithName("w:tcPr"))
                {
                    this.ReadTableCellStyleProperties(className);
                }
                else if (this.Reader.IsElementWithName("w:basedOn"))
                {
                    className.BasedOn = Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:link"))
                {
                    className.Linked = Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:next"))
                {
                    className.Next = Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:qFormat"))
                {
                    // A missing value (null) counts as on, so <w:qFormat/> marks the style
                    // primary. Otherwise only a value the helper converts to true sets it, and
                    // IsPrimary is never cleared here.
                    string stringValue = this.Reader.GetStringValue();
                    if (stringValue == null || OpenXmlHelper.ConvertStringToBool(stringValue))
                    {
                        className.IsPrimary = true;
                    }
                }
                else if (this.Reader.IsElementWithName("w:tblStylePr"))
                {
                    // Conditional formatting is kept only when the type read from w:type is Table.
                    // A null result, from an empty element or an unrecognised condition type, is
                    // dropped.
                    if (className.StyleType == StyleType.Table)
                    {
                        Style conditionalTableStyle = this.ReadConditionalTableStyle();
                        if (conditionalTableStyle != null)
                        {
                            className.ConditionalTableStyleCollection.Add(conditionalTableStyle);
                        }
                    }
                }
            }
            // This runs after the loop so that w:name has already been read and can supply the ID.
            if (string.IsNullOrEmpty(className.StyleID))
            {
                this.AssignStyleIdToStyle(className);
            }
            this.styleRepository.RegisterStyle(className);
        }

        /// <summary>
        /// Prefers the name with StripString applied and uses a generated ID only when the name is
        /// null or empty.
        /// </summary>
        private void AssignStyleIdToStyle(Style style)
        {
            if (!string.IsNullOrEmpty(style.Name))
            {
                style.StyleID = TelerikUtils.StripString(style.Name);
            }
            else
            {
                style.StyleID = GetNextStyleId();
            }
        }

        private string GetNextStyleId()
        {
            // Tries Style1, Style2 and so on, returning the first candidate that no style in the
            // repository uses. For example, if Style1 and Style2 exist, the third pass returns
            // "Style3". Every candidate rescans the whole repository.
            bool idFound = false;
            int count = 0;
            string baseId = "Style";
            string styleId = String.Empty;

            while (!idFound)
            {
                count++;
                styleId = baseId + count;
                idFound = true;

                foreach (Style style in this.styleRepository)
                {
                    if (style.StyleID == styleId)
                    {
                        idFound = false;
                        break;
                    }
                }
            }
            return styleId;
        }

        private void ReadSpanStyleProperties(Style style)
        {
            // Each property importer is created fresh over the shared reader and expects the
            // reader to sit on its own start element.
            SpanStyleImporter styleImporter = new SpanStyleImporter(this.Reader);
            styleImporter.ReadStyle(style);
        }

        private void ReadParagraphStyleProperties(Style style)
        {
            ParagraphStyleImporter styleImporter = new ParagraphStyleImporter(this.Reader);
            styleImporter.ReadStyle(style);
        }

        private void ReadTableStyleProperties(Style style)
        {
            TableStyleImporter importer = new TableStyleImporter(this.Reader);
            // The flag is set before ReadStyle; the other importers in this file are used without
            // such a setting.
            importer.IsImportingStyle = true;
            importer.ReadStyle(style);
        }

        private void ReadTableCellStyleProperties(Style style)
        {
            TableCellStyleImporter importer = new TableCellStyleImporter(this.Reader);
            importer.ReadStyle(style);
        }

        private Style ReadConditionalTableStyle()
        {
            Reader.EnsureStartElementWithName("w:tblStylePr");

            if (this.Reader.IsEmptyElement())
            {
                return null;
            }

            Style conditionalTableStyle = new Style();
            // The condition type is read from the start element's attributes. If it is not
            // recognised, null is returned before any children are read.
            ConditionalTableStyleTypes? conditionalTableStyleType = OpenXmlHelper.GetConditionalTableStyleType(Reader);
            if (conditionalTableStyleType == null)
            {
                return null;
            }
            conditionalTableStyle.ConditionalTableStyleType = conditionalTableStyleType.Value;

            while (Reader.Read())
            {
                if (Reader.IsEndElementWithName("w:tblStylePr"))
                {
                    break;
                }

                // Only pPr, rPr and tcPr are copied into the conditional style; any other child is
                // passed over.
                if (Reader.IsElementWithName("w:pPr"))
                {
                    this.ReadParagraphStyleProperties(conditionalTableStyle);
                }
                else if (Reader.IsElementWithName("w:rPr"))
                {
                    this.ReadSpanStyleProperties(conditionalTableStyle);
                }
                else if (Reader.IsElementWithName("w:tcPr"))
                {
                    this.ReadTableCellStyleProperties(conditionalTableStyle);
                }
            }
            return conditionalTableStyle;
        }
    }
}
