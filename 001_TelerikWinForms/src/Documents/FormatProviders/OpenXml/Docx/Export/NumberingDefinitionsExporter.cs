/*
 * Writes the numbering part. It emits one abstractNum for each list style in the document's
 * ListStylesInUse, followed by one num for each document list, which points back to its list
 * style's abstractNum by ID. An abstract definition either defers to a numbering style through
 * numStyleLink and lists no levels, or carries a lvl entry for every level. Each lvl holds the
 * level's format, text, start value, indentation and run properties.
 */
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Provides methods to export the numbering definitions part.
    /// </summary>
    internal class NumberingDefinitionsExporter : DocxPartExporterBase
    {
        public override string PartPath
        {
            get
            {
                return "word\\numbering.xml";
            }
        }

        public NumberingDefinitionsExporter(DocxExporter writer)
            : base(writer)
        {

        }

        public override void Export()
        {
            this.Writer.WriteWmlStartElement("numbering");
            try
            {
                // Every abstractNum is written before any num, which is the element order
                // WordprocessingML numbering requires.
                ExportAbstractNumberingListDefinitions();
                ExportNumberingListsDefinitions();
            }
            finally
            {
                this.Writer.WriteEndElement(); //numbering
            }
        }

        private void ExportAbstractNumberingListDefinitions()
        {
            foreach (ListStyle listStyle in this.Writer.Document.ListStylesInUse.Values)
            {
                this.ExportAbstractNumberingListDefinition(listStyle);
            }
        }

        private void ExportAbstractNumberingListDefinition(ListStyle listStyle)
        {
            // "multilevel" is used when the style has a StyleLink; otherwise "hybridMultilevel".
            string multiLevelType = string.Empty;

            if (!string.IsNullOrEmpty(listStyle.StyleLink))
            {
                multiLevelType = "multilevel";
            }
            else
            {
                multiLevelType = "hybridMultilevel";
            }

            // A style with NumStyleLink writes only its ID, nsid, type and the link, and no lvl
            // elements.
            if (!string.IsNullOrEmpty(listStyle.NumStyleLink))
            {
                this.Writer.WriteWmlStartElement("abstractNum");
                try
                {
                    this.Writer.WriteWmlAttribute("abstractNumId", listStyle.ID);

                    // nsid is derived from the same ID as abstractNumId, converted to a hex
                    // string.
                    this.Writer.WriteWmlValue("nsid", OpenXmlHelper.ConvertIntToHexString(listStyle.ID));

                    this.Writer.WriteWmlValue("multiLevelType", multiLevelType);
                    this.Writer.WriteWmlValue("numStyleLink", listStyle.NumStyleLink);
                }
                finally
                {
                    this.Writer.WriteEndElement(); //abstractNum
                }
            }
            else
            {
                this.Writer.WriteWmlStartElement("abstractNum");

                try
                {
                    this.Writer.WriteWmlAttribute("abstractNumId", listStyle.ID);

                    this.Writer.WriteWmlValue("nsid", OpenXmlHelper.ConvertIntToHexString(listStyle.ID));

                    this.Writer.WriteWmlValue("multiLevelType", multiLevelType);

                    if (!string.IsNullOrEmpty(listStyle.StyleLink))
                    {
                        this.Writer.WriteWmlValue("styleLink", listStyle.StyleLink);
                    }

                    // Levels are written in list order, so the level at position i gets ilvl=i,
                    // starting from 0.
                    for (int i = 0; i < listStyle.Levels.Count; i++)
                    {
                        this.ExportNumberingListLevel(i, listStyle.Levels[i]);
                    }
                }
                finally
                {
                    this.Writer.WriteEndElement(); //abstractNum
                }
            }
        }

        private void ExportNumberingListLevel(int levelIndex, ListLevelStyle listLevelStyle)
        {
            this.Writer.WriteWmlStartElement("lvl");

            try
            {
                this.Writer.WriteWmlAttribute("ilvl", levelIndex);

                ExportNumberlingListLevelProperties(listLevelStyle);
                this.WriteNumberingListLevelParagraphProperties(listLevelStyle);
                this.WriteNumberingListLevelSpanProperties(listLevelStyle);
            }
            finally
            {
                this.Writer.WriteEndElement(); //lvl
            }
        }

        private void WriteNumberingListLevelSpanProperties(ListLevelStyle levelInfo)
        {
            this.Writer.WriteWmlStartElement("rPr");
            try
            {
                // A new SpanExporter is created per level; it writes the level's run formatting
                // inside rPr.
                new SpanExporter(this.Writer).ExportSpanCommonStyleProperties(levelInfo.SpanProperties);
            }
            finally
            {
                this.Writer.WriteEndElement();//rPr
            }
        }

        private void WriteNumberingListLevelParagraphProperties(ListLevelStyle lsitLevelStyle)
        {
            this.Writer.WriteWmlStartElement("pPr");
            try
            {
               
                this.Writer.WriteWmlStartElement("ind");
                try
                {
                    // Both indents are converted from device-independent units to twips, like page
                    // sizes in the main part.
                    this.Writer.WriteWmlAttribute("hanging", (double)Unit.DipToTwipF(lsitLevelStyle.HangingIndent));
                    this.Writer.WriteWmlAttribute("left", (double)Unit.DipToTwipF(lsitLevelStyle.Indent));
                }
                finally
                {
                    this.Writer.WriteEndElement();//ind
                }
            }
            finally
            {
                this.Writer.WriteEndElement();//pPr
            }
        }

        private void ExportNumberlingListLevelProperties(ListLevelStyle listLevel)
        {
            // Justification is always written as "left", whatever the level style holds.
            this.Writer.WriteWmlValue("lvlJc", "left");

            this.Writer.WriteWmlValue(
                "numFmt",
                OpenXmlHelper.GetListNumberingFormat(listLevel.NumberingFormat));

            string lvlText = OpenXmlHelper.GetListLevelText(listLevel);
            this.Writer.WriteWmlValue("lvlText", lvlText);

            // A StartingIndex other than 1 is written as given, for example 3 writes start=3. When
            // it is 1, StartingIndexInternal is written instead.
            if (listLevel.StartingIndex != 1)
            {
                this.Writer.WriteWmlValue("start", listLevel.StartingIndex);
            }
            else
            {
                this.Writer.WriteWmlValue("start", listLevel.StartingIndexInternal);
            }

            this.Writer.WriteWmlValue("pStyle", listLevel.StyleName);
        }

        private void ExportNumberingListsDefinitions()
        {
            foreach (var item in this.Writer.Document.DocumentLists.Values)
            {
                this.ExportNumberingListDefinition(item);
            }
        }

        private void ExportNumberingListDefinition(DocumentList documentList)
        {
            this.Writer.WriteWmlStartElement("num");
            try
            {
                this.Writer.WriteWmlAttribute("numId", documentList.ID);
                // Links this num to the abstractNum whose abstractNumId was written from the same
                // list style ID above.
                this.Writer.WriteWmlValue("abstractNumId", documentList.Style.ID);
            }
            finally
            {
                this.Writer.WriteEndElement(); //num
            }
        }
    }
}
