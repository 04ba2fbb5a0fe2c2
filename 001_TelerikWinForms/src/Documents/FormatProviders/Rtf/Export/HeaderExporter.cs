/*
 * Writes the head of an RTF document from tables that the ExportContext already holds: code page,
 * font table, colour table, style sheet, list table and list override table, in that order. The
 * numbers used here for fonts, colours and styles come from the context's tables, while list
 * numbers are the list IDs. The body written later refers to these entries by the same numbers, so
 * the tables and the body must agree.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    /// <summary>
    /// Writes the head of an RTF document: character set, font table, colour table, style sheet and the list
    /// tables that the \ls numbers of the paragraphs point into.
    /// </summary>
    internal class HeaderExporter
    {
        private readonly ExportContext context;
        private readonly RtfWriter writer;

        public HeaderExporter(ExportContext context, RtfWriter writer)
        {
            this.context = context;
            this.writer = writer;
        }

        public void ExportHeader()
        {
            this.writer.WriteTag("ansi");
            // \ansicpg1252 declares the Windows Western code page for 8-bit text. \deff0 makes the
            // font numbered 0 the default wherever no \f is given.
            this.writer.WriteTag("ansicpg", 1252);
            this.writer.WriteTag("deff", 0);
            this.ExportFontTable();
            this.ExportColorTable();
            this.ExportStyleSheet();
            this.ExportListTables();
            this.writer.DebugWriteNewLine();
        }

        private void ExportFontTable()
        {
            using (this.writer.WriteGroup("fonttbl", false))
            {
                // Each font entry carries its own \f number, followed by the family name and the
                // semicolon that ends an RTF table entry.
                foreach (KeyValuePair<FontFamily, int> font in this.context.FontTable.OrderBy(f => f.Value))
                {
                    using (this.writer.WriteGroup())
                    {
                        this.writer.WriteTag("f", font.Value);
                        this.writer.WriteText(font.Key.Source + ";");
                    }
                }
            }
        }

        private void ExportColorTable()
        {
            using (this.writer.WriteGroup("colortbl", false))
            {
                // Colour entries carry no number, because RTF numbers them by position from 0.
                // Sorting by Value makes an entry's position equal its index, as long as the
                // indices run from 0 without gaps.
                foreach (KeyValuePair<Color, int> color in this.context.ColorTable.OrderBy(c => c.Value))
                {
                    this.writer.WriteTag("red", color.Key.R);
                    this.writer.WriteTag("green", color.Key.G);
                    this.writer.WriteTag("blue", color.Key.B);
                    this.writer.WriteText(";");
                }
            }
        }

        private void ExportStyleSheet()
        {
            using (this.writer.WriteGroup("stylesheet", false))
            {
                foreach (StyleDefinition style in this.context.Document.StyleRepository)
                {
                    int index;
                    // A style with no number in StyleTable is left out of the style sheet.
                    if (!this.context.StyleTable.TryGetValue(style.Name, out index))
                    {
                        continue;
                    }

                    using (this.writer.WriteGroup())
                    {
                        // Character and table styles go inside a \* destination group, so readers
                        // that don't know \cs or \ts can skip them. The inner group opened here is
                        // closed after the style name.
                        if (style.Type == StyleType.Character)
                        {
                            this.writer.WriteGroupStart();
                            this.writer.WriteTag("*");
                            this.writer.WriteTag("cs", index);
                            RtfDocumentExporter.ExportSpanProperties(style.SpanProperties, this.context, this.writer);
                        }
                        else if (style.Type == StyleType.Table)
                        {
                            this.writer.WriteGroupStart();
                            this.writer.WriteTag("*");
                            this.writer.WriteTag("ts", index);
                        }
                        else
                        {
                            // Any other style type takes \s. Only paragraph styles also write
                            // their paragraph and span properties; the remaining types get just
                            // their number, base and name.
                            this.writer.WriteTag("s", index);
                            if (style.Type == StyleType.Paragraph)
                            {
                                RtfDocumentExporter.ExportParagraphProperties(style.ParagraphProperties, this.context, this.writer, true, false);
                                RtfDocumentExporter.ExportSpanProperties(style.SpanProperties, this.context, this.writer);
                            }
                        }

                        int basedOn;
                        // \sbasedon is written only when the base style also has a number in
                        // StyleTable; otherwise the link is dropped.
                        if (style.BasedOnName != null && this.context.StyleTable.TryGetValue(style.BasedOnName, out basedOn))
                        {
                            this.writer.WriteTag("sbasedon", basedOn);
                        }

                        // Falls back to the internal name when there is no display name; the
                        // semicolon ends the entry.
                        this.writer.WriteText((style.DisplayName ?? style.Name) + ";");
                        if (style.Type == StyleType.Character || style.Type == StyleType.Table)
                        {
                            this.writer.WriteGroupEnd();
                        }
                    }
                }
            }
        }

        private void ExportListTables()
        {
            // With no lists, neither the list table nor the override table is written.
            List<DocumentList> lists = this.context.Document.ListManager.GetAllDocumentLists().ToList();
            if (lists.Count == 0)
            {
                return;
            }

            using (this.writer.WriteGroup("listtable", true))
            {
                foreach (DocumentList list in lists)
                {
                    using (this.writer.WriteGroup("list", false))
                    {
                        // The list ID serves as template ID, as \listid and as the \ls override
                        // number. This lets a paragraph point at its list by writing the list's ID
                        // as \ls.
                        this.writer.WriteTag("listtemplateid", list.ID);
                        // Counts levels from 0 in the order of Style.Levels. ExportListLevel uses
                        // this count to build the default number text.
                        int level = 0;
                        foreach (ListLevelStyle levelStyle in list.Style.Levels)
                        {
                            this.ExportListLevel(levelStyle, level++);
                        }

                        this.writer.WriteTag("listid", list.ID);
                    }
                }
            }

            using (this.writer.WriteGroup("listoverridetable", true))
            {
                foreach (DocumentList list in lists)
                {
                    using (this.writer.WriteGroup("listoverride", false))
                    {
                        this.writer.WriteTag("listid", list.ID);
                        // Each override changes nothing (its count is 0); it only maps an \ls
                        // number to a \listid.
                        this.writer.WriteTag("listoverridecount", 0);
                        this.writer.WriteTag("ls", list.ID);
                    }
                }
            }
        }

        /// <summary>
        /// One level of a list: number format (\levelnfc), start number, the text of the number with its
        /// placeholders (%1 for the level's own number) and the indents.
        /// </summary>
        private void ExportListLevel(ListLevelStyle levelStyle, int level)
        {
            using (this.writer.WriteGroup("listlevel", false))
            {
                this.writer.WriteTag("levelnfc", ToRtfNumberFormat(levelStyle.NumberingFormat));
                this.writer.WriteTag("leveljc", 0);
                this.writer.WriteTag("levelstartat", levelStyle.StartingIndex);
                this.writer.WriteTag("levelfollow", 0);

                // Bullet levels keep their own LevelText, even if it is null. Other formats fall
                // back to "%N." with N = level + 1, so level 0 gets "%1.".
                string levelText = levelStyle.NumberingFormat == ListNumberingFormat.Bullet ? levelStyle.LevelText : (levelStyle.LevelText ?? "%" + (level + 1) + ".");
                // A bullet level without text gets the bullet character.
                levelText = levelText ?? "\u2022";
                List<int> placeholders = new List<int>();
                System.Text.StringBuilder text = new System.Text.StringBuilder();
                // Each %N becomes one char whose code is N-1, the zero-based level whose number
                // goes there. The placeholder's position is recorded, counting the length byte
                // written later as position 0. For "%1.", the text becomes char 0 followed by '.',
                // and placeholders holds 1.
                for (int i = 0; i < levelText.Length; i++)
                {
                    if (levelText[i] == '%' && i + 1 < levelText.Length && char.IsDigit(levelText[i + 1]))
                    {
                        placeholders.Add(text.Length + 1);
                        text.Append((char)(levelText[i + 1] - '1'));
                        i++;
                    }
                    else
                    {
                        text.Append(levelText[i]);
                    }
                }

                using (this.writer.WriteGroup("leveltext", false))
                {
                    // The first byte of \leveltext is the text's length in hex; for "%1." that is
                    // \'02.
                    this.writer.WriteTag("'" + text.Length.ToString("x2"));
                    foreach (char c in text.ToString())
                    {
                        // Chars with codes below 10, which the loop above makes from placeholders,
                        // are written as \'hh escapes. Every other char, bullets included, is
                        // written as text.
                        if (c < 10)
                        {
                            this.writer.WriteTag("'" + ((int)c).ToString("x2"));
                        }
                        else
                        {
                            this.writer.WriteText(c.ToString());
                        }
                    }

                    this.writer.WriteText(";");
                }

                using (this.writer.WriteGroup("levelnumbers", false))
                {
                    foreach (int placeholder in placeholders)
                    {
                        // \levelnumbers lists the positions of the placeholders inside \leveltext.
                        // Those positions count the length byte as 0, which is why each recorded
                        // position was offset by one.
                        this.writer.WriteTag("'" + placeholder.ToString("x2"));
                    }

                    this.writer.WriteText(";");
                }

                // Indents are converted from DIPs to twips. \fi gets the negated hanging indent,
                // so the first line starts to the left of \li.
                this.writer.WriteTag("fi", -Unit.DipToTwipI(levelStyle.HangingIndent));
                this.writer.WriteTag("li", Unit.DipToTwipI(levelStyle.Indent));
            }
        }

        /// <summary>
        /// Maps to \levelnfc codes: 0 decimal, 1 and 2 upper and lower Roman, 3 and 4 upper and
        /// lower letter, 255 for no number. Any other format, bullets included, gets 23, the RTF
        /// bullet code.
        /// </summary>
        private static int ToRtfNumberFormat(ListNumberingFormat format)
        {
            switch (format)
            {
                case ListNumberingFormat.Decimal: return 0;
                case ListNumberingFormat.UpperRoman: return 1;
                case ListNumberingFormat.LowerRoman: return 2;
                case ListNumberingFormat.UpperLetter: return 3;
                case ListNumberingFormat.LowerLetter: return 4;
                case ListNumberingFormat.None: return 255;
                default: return 23;
            }
        }
    }
}
