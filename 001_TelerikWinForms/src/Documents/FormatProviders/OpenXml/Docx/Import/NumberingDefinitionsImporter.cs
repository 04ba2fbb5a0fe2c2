/*
 * Reads the numbering part of a DOCX package in one forward pass. It fills two dictionaries that
 * the caller passes in and keeps: abstract numbering definitions keyed by their id, and numbering
 * instances keyed by the id that paragraphs refer to. Import sends each w:abstractNum to
 * ReadAbstractNumbering, which hands each w:lvl to ReadLevel, and sends each w:num to
 * ReadNumbering. A level borrows ParagraphStyleImporter and SpanStyleImporter for its w:pPr and
 * w:rPr, keeping only the indents and the span formatting. An instance points to its definition
 * only by id, and a later entry with an id already seen replaces the earlier one.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>One level (w:lvl) of an abstract numbering definition.</summary>
    internal class NumberingListLevel
    {
        /// <summary>
        /// These defaults stay for any child element the level lacks: a level with only w:lvlText
        /// "%1." numbers 1, 2, 3 in decimal.
        /// </summary>
        public NumberingListLevel()
        {
            this.StartIndex = 1;
            this.ListType = ListNumberingFormat.Decimal;
            this.LevelText = string.Empty;
            // The instance is created once and has a private setter, so ReadLevel fills it in
            // place through ApplySpanProperties instead of replacing it.
            this.SpanProperties = new SpanProperties();
        }

        public int StartIndex { get; set; }

        public ListNumberingFormat ListType { get; set; }

        /// <summary>The level text as Word writes it ("%1.").</summary>
        public string LevelText { get; set; }

        public string StyleName { get; set; }

        /// <summary>Left indent in DIP.</summary>
        public double LeftIndent { get; set; }

        /// <summary>Hanging indent in DIP (positive).</summary>
        public double HangingIndent { get; set; }

        /// <summary>The formatting of the number or bullet.</summary>
        public SpanProperties SpanProperties { get; private set; }
    }

    /// <summary>An abstract numbering definition (w:abstractNum): its levels and style links.</summary>
    internal class AbstractNumberingList
    {
        public AbstractNumberingList(int abstractNumID)
        {
            this.AbstractNumID = abstractNumID;
            // A SortedDictionary enumerates levels by ilvl whatever order they appear in the
            // markup; a repeated ilvl overwrites the earlier level.
            this.ListLevels = new SortedDictionary<int, NumberingListLevel>();
        }

        public int AbstractNumID { get; private set; }

        /// <summary>The numbering style this definition takes its levels from (w:numStyleLink).</summary>
        public string NumStyleLink { get; set; }

        /// <summary>The numbering style this definition defines (w:styleLink).</summary>
        public string StyleLink { get; set; }

        public SortedDictionary<int, NumberingListLevel> ListLevels { get; private set; }
    }

    /// <summary>A numbering instance (w:num) paragraphs refer to, with its abstract definition.</summary>
    internal class NumberingList
    {
        public NumberingList(int numberingListID, int abstractNumberingListID)
        {
            this.NumberingListID = numberingListID;
            this.AbstractNumberingListID = abstractNumberingListID;
            // Starts empty; ReadNumbering copies the collected overrides into it.
            this.StartOverrides = new Dictionary<int, int>();
        }

        public int NumberingListID { get; private set; }

        public int AbstractNumberingListID { get; private set; }

        /// <summary>Level to start value given by w:lvlOverride/w:startOverride.</summary>
        public Dictionary<int, int> StartOverrides { get; private set; }
    }

    /// <summary>word/numbering.xml: the abstract numbering definitions and the numbering instances.</summary>
    internal class NumberingDefinitionsImporter : DocxPartImporterBase
    {
        /// <summary>
        /// Both dictionaries belong to the caller; this importer only adds or replaces entries in
        /// them.
        /// </summary>
        private readonly Dictionary<int, AbstractNumberingList> abstractNumberingLists;
        private readonly Dictionary<int, NumberingList> numberingLists;

        public NumberingDefinitionsImporter(DocxImporter reader, Dictionary<int, AbstractNumberingList> abstractNumberingLists, Dictionary<int, NumberingList> numberingLists)
            : base(reader)
        {
            this.abstractNumberingLists = abstractNumberingLists;
            this.numberingLists = numberingLists;
        }

        public override string PartPath
        {
            get { return "word\\numbering.xml"; }
        }

        public override void Import()
        {
            // Elements other than w:abstractNum and w:num are passed over; the helpers read their
            // own element through its end tag, so this loop resumes after it.
            while (this.Reader.Read())
            {
                if (this.Reader.IsStartElementWithName("w:abstractNum"))
                {
                    this.ReadAbstractNumbering();
                }
                else if (this.Reader.IsStartElementWithName("w:num"))
                {
                    this.ReadNumbering();
                }
            }
        }

        private void ReadAbstractNumbering()
        {
            // A missing w:abstractNumId gives id 0. The list is registered before its children are
            // read, so an empty w:abstractNum is still kept, with no levels.
            AbstractNumberingList list = new AbstractNumberingList(this.Reader.GetIntAttribute("w:abstractNumId", 0));
            this.abstractNumberingLists[list.AbstractNumID] = list;
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                // Returning at the end tag leaves the reader on </w:abstractNum> for Import's loop
                // to move past.
                if (this.Reader.IsEndElementWithName("w:abstractNum"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:numStyleLink"))
                {
                    list.NumStyleLink = this.Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:styleLink"))
                {
                    list.StyleLink = this.Reader.GetStringValue();
                }
                else if (this.Reader.IsStartElementWithName("w:lvl"))
                {
                    // A missing w:ilvl files the level under 0. ReadLevel consumes everything
                    // through </w:lvl>, so the level's inner elements, such as its w:pStyle, never
                    // reach this loop.
                    int levelIndex = this.Reader.GetIntAttribute("w:ilvl", 0);
                    list.ListLevels[levelIndex] = this.ReadLevel();
                }
            }
        }

        private NumberingListLevel ReadLevel()
        {
            NumberingListLevel level = new NumberingListLevel();
            // An empty w:lvl keeps all the constructor defaults.
            if (this.Reader.IsEmptyElement())
            {
                return level;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:lvl"))
                {
                    break;
                }

                if (this.Reader.IsElementWithName("w:start"))
                {
                    // A w:start without w:val counts from 1.
                    level.StartIndex = this.Reader.GetIntAttribute("w:val", 1);
                }
                else if (this.Reader.IsElementWithName("w:numFmt"))
                {
                    level.ListType = OpenXmlHelper.GetListNumberingFormatFromString(this.Reader.GetStringValue());
                }
                else if (this.Reader.IsElementWithName("w:lvlText"))
                {
                    // The null fallback keeps LevelText from ever being null.
                    level.LevelText = this.Reader.GetStringValue() ?? string.Empty;
                }
                else if (this.Reader.IsElementWithName("w:pStyle"))
                {
                    level.StyleName = this.Reader.GetStringValue();
                }
                else if (this.Reader.IsStartElementWithName("w:pPr"))
                {
                    // The whole w:pPr is read into a throwaway paragraph style, and only the two
                    // indents are kept from it.
                    Style paragraphStyle = new Style();
                    paragraphStyle.StyleType = StyleType.Paragraph;
                    new ParagraphStyleImporter(this.Reader).ReadStyle(paragraphStyle);
                    double left;
                    if (paragraphStyle.TryGetPropertyValue(StylePropertyKeys.LeftIndent, out left))
                    {
                        level.LeftIndent = left;
                    }

                    double firstLine;
                    // ReadIndentation stores w:hanging as a negative first-line indent, so
                    // negating gives a positive hanging indent. For example, hanging="360" (a
                    // quarter inch, 24 DIP) becomes 24 here. A w:firstLine instead gives a
                    // negative HangingIndent.
                    if (paragraphStyle.TryGetPropertyValue(StylePropertyKeys.FirstLineIndent, out firstLine))
                    {
                        level.HangingIndent = -firstLine;
                    }
                }
                else if (this.Reader.IsStartElementWithName("w:rPr"))
                {
                    // The run properties are collected in a character style and then merged onto
                    // the level's own SpanProperties.
                    Style spanStyle = new Style();
                    spanStyle.StyleType = StyleType.Character;
                    new SpanStyleImporter(this.Reader).ReadStyle(spanStyle);
                    spanStyle.ApplySpanProperties(level.SpanProperties);
                }
            }

            return level;
        }

        private void ReadNumbering()
        {
            int numId = this.Reader.GetIntAttribute("w:numId", 0);
            // -1 marks that no w:abstractNumId child has been seen yet.
            int abstractNumId = -1;
            Dictionary<int, int> startOverrides = new Dictionary<int, int>();
            if (!this.Reader.IsEmptyElement())
            {
                // -1 makes a w:startOverride that is not inside a w:lvlOverride count for nothing;
                // otherwise the ilvl of the latest w:lvlOverride applies.
                int overrideLevel = -1;
                while (this.Reader.Read())
                {
                    if (this.Reader.IsEndElementWithName("w:num"))
                    {
                        break;
                    }

                    if (this.Reader.IsElementWithName("w:abstractNumId"))
                    {
                        abstractNumId = this.Reader.GetIntAttribute("w:val", -1);
                    }
                    else if (this.Reader.IsStartElementWithName("w:lvlOverride"))
                    {
                        overrideLevel = this.Reader.GetIntAttribute("w:ilvl", 0);
                    }
                    else if (this.Reader.IsElementWithName("w:startOverride") && overrideLevel >= 0)
                    {
                        // A missing w:val restarts at 1, and a repeated level keeps the last
                        // value.
                        startOverrides[overrideLevel] = this.Reader.GetIntAttribute("w:val", 1);
                    }
                }
            }

            // A w:num whose w:abstractNumId is missing, has no w:val or is negative is dropped and
            // never registered.
            if (abstractNumId < 0)
            {
                return;
            }

            NumberingList list = new NumberingList(numId, abstractNumId);
            // StartOverrides has a private setter, so the collected values are copied into the new
            // list's dictionary.
            foreach (KeyValuePair<int, int> item in startOverrides)
            {
                list.StartOverrides[item.Key] = item.Value;
            }

            // A repeated w:numId replaces the earlier instance.
            this.numberingLists[numId] = list;
        }
    }
}
