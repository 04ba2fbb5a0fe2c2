// Stands in for DataWindow .NET (Sybase.DataWindow): SaveAs / ImportString formats (text, CSV, XML, HTML table, PDF).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace Sybase.DataWindow
{
    internal static class DwExport
    {
        private static string Text(object v) => v == null ? "" : v is string s ? s : DwExpression.ToText(v);

        private static string RootName(DataStore store) => XmlConvert.EncodeLocalName(string.IsNullOrEmpty(store.DataWindowObject) ? "DataWindow" : store.DataWindowObject);

        public static void Save(DataStore store, string fileName, FileSaveAsType type, bool headings, Encoding encoding = null)
        {
            encoding = encoding ?? new UTF8Encoding(false);
            switch (type)
            {
                case FileSaveAsType.CSV:
                    File.WriteAllText(fileName, Csv(store, headings), encoding); break;
                case FileSaveAsType.XML:
                case FileSaveAsType.XMLWithSchema:
                    File.WriteAllText(fileName, Xml(store, type == FileSaveAsType.XMLWithSchema), encoding); break;
                case FileSaveAsType.HTMLTable:
                case FileSaveAsType.HTML:
                case FileSaveAsType.Excel:
                case FileSaveAsType.Excel5:
                case FileSaveAsType.Excel8:
                    // Spreadsheet programs open an HTML table saved under an .xls name.
                    File.WriteAllText(fileName, "<html><body>" + HtmlTable(store) + "</body></html>", encoding); break;
                // XLSB gets the same zipped XML workbook as XLSX in this stub, whereas DataWindow
                // .NET writes XLSB in the binary workbook format.
                case FileSaveAsType.XLSX:
                case FileSaveAsType.XLSB:
                    File.WriteAllBytes(fileName, Xlsx(store, headings)); break;
                case FileSaveAsType.SQLInsert:
                    File.WriteAllText(fileName, SqlInserts(store), encoding); break;
                case FileSaveAsType.PDF:
                    // PDF output here is the plain text of the rows in Courier, with headings
                    // always on whatever the argument says; DataWindow .NET renders the
                    // DataWindow's own layout into the PDF.
                    File.WriteAllBytes(fileName, Pdf(store.DataAsText("    ", true))); break;
                default:
                    File.WriteAllText(fileName, store.DataAsText("\t", headings), encoding); break;
            }
        }

        public static string Csv(DataStore store, bool headings)
        {
            var sb = new StringBuilder();
            var columns = store.Definition.Columns;
            string Field(string s) => s.IndexOfAny(new[] { ',', '"', '\r', '\n' }) >= 0 ? "\"" + s.Replace("\"", "\"\"") + "\"" : s;
            if (headings) sb.Append(string.Join(",", columns.Select(c => Field(c.Name)))).Append("\r\n");
            foreach (var row in store.Data.Primary)
                sb.Append(string.Join(",", row.Values.Select(v => Field(Text(v))))).Append("\r\n");
            return sb.ToString();
        }

        public static string Xml(DataStore store, bool withSchema)
        {
            var columns = store.Definition.Columns;
            var root = new XElement(RootName(store),
                store.Data.Primary.Select(row => new XElement(RootName(store) + "_row",
                    columns.Select((c, i) => new XElement(XmlConvert.EncodeLocalName(c.Name), Text(row.Values[i]))))));
            // With the schema, both go inside one DataWindowData element.
            XElement top = withSchema ? new XElement("DataWindowData", XElement.Parse(XmlSchema(store)), root) : root;
            var doc = new XDocument(new XDeclaration("1.0", "UTF-8", null), top);
            return doc.Declaration + Environment.NewLine + doc.Root;
        }

        public static string XmlSchema(DataStore store)
        {
            XNamespace xs = "http://www.w3.org/2001/XMLSchema";
            var columns = store.Definition.Columns;
            string XsType(DwColumn c)
            {
                var t = c.ValueType;
                if (t == typeof(decimal) || t == typeof(double)) return "xs:decimal";
                if (t == typeof(DateTime)) return c.Type == "date" ? "xs:date" : "xs:dateTime";
                return "xs:string";
            }
            var schema = new XElement(xs + "schema", new XAttribute(XNamespace.Xmlns + "xs", xs.NamespaceName),
                new XElement(xs + "element", new XAttribute("name", RootName(store)),
                    new XElement(xs + "complexType", new XElement(xs + "sequence",
                        new XElement(xs + "element", new XAttribute("name", RootName(store) + "_row"), new XAttribute("minOccurs", 0), new XAttribute("maxOccurs", "unbounded"),
                            new XElement(xs + "complexType", new XElement(xs + "sequence",
                                columns.Select(c => new XElement(xs + "element", new XAttribute("name", XmlConvert.EncodeLocalName(c.Name)), new XAttribute("type", XsType(c)), new XAttribute("minOccurs", 0))))))))));
            return schema.ToString();
        }

        public static string HtmlTable(DataStore store)
        {
            var sb = new StringBuilder("<table>\r\n<tr>");
            foreach (var c in store.Definition.Columns) sb.Append("<th>").Append(WebUtility.HtmlEncode(Heading(store, c))).Append("</th>");
            sb.Append("</tr>\r\n");
            foreach (var row in store.Data.Primary)
            {
                sb.Append("<tr>");
                for (int i = 0; i < row.Values.Length; i++) sb.Append("<td>").Append(WebUtility.HtmlEncode(store.DisplayValue(i, row.Values[i]))).Append("</td>");
                sb.Append("</tr>\r\n");
            }
            return sb.Append("</table>").ToString();
        }

        /// <summary>The header text of a column (its name_t text object), else the column name.</summary>
        internal static string Heading(DataStore store, DwColumn column)
        {
            var text = store.Definition.VisualObject(column.Name + "_t");
            return text?.Get("text") ?? column.Name;
        }

        private static string SqlInserts(DataStore store)
        {
            var columns = store.Definition.Columns;
            string table = store.Definition.UpdateTable ?? "table";
            var sb = new StringBuilder();
            foreach (var row in store.Data.Primary)
                sb.Append("INSERT INTO ").Append(table).Append(" (").Append(string.Join(", ", columns.Select(c => c.DbColumn))).Append(") VALUES (")
                  .Append(string.Join(", ", row.Values.Select(v => v == null ? "NULL" : DwExpression.IsNumber(v) ? Text(v) : "'" + Text(v).Replace("'", "''") + "'")))
                  .Append(");\r\n");
            return sb.ToString();
        }

        /// <summary>A one-sheet workbook (Office Open XML) with the rows as inline strings and numbers.</summary>
        private static byte[] Xlsx(DataStore store, bool headings)
        {
            XNamespace ns = "http://schemas.openxmlformats.org/spreadsheetml/2006/main";
            XNamespace rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships";
            XNamespace pkg = "http://schemas.openxmlformats.org/package/2006/relationships";
            var rows = new List<XElement>();
            var columns = store.Definition.Columns;
            XElement Cell(object v) => DwExpression.IsNumber(v)
                ? new XElement(ns + "c", new XElement(ns + "v", DwExpression.ToText(v)))
                : new XElement(ns + "c", new XAttribute("t", "inlineStr"), new XElement(ns + "is", new XElement(ns + "t", Text(v))));
            if (headings) rows.Add(new XElement(ns + "row", columns.Select(c => Cell(Heading(store, c)))));
            foreach (var row in store.Data.Primary) rows.Add(new XElement(ns + "row", row.Values.Select(Cell)));
            var parts = new Dictionary<string, XDocument>
            {
                ["[Content_Types].xml"] = new XDocument(new XElement((XNamespace)"http://schemas.openxmlformats.org/package/2006/content-types" + "Types",
                    new XElement((XNamespace)"http://schemas.openxmlformats.org/package/2006/content-types" + "Default", new XAttribute("Extension", "rels"), new XAttribute("ContentType", "application/vnd.openxmlformats-package.relationships+xml")),
                    new XElement((XNamespace)"http://schemas.openxmlformats.org/package/2006/content-types" + "Default", new XAttribute("Extension", "xml"), new XAttribute("ContentType", "application/xml")),
                    new XElement((XNamespace)"http://schemas.openxmlformats.org/package/2006/content-types" + "Override", new XAttribute("PartName", "/xl/workbook.xml"), new XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml")),
                    new XElement((XNamespace)"http://schemas.openxmlformats.org/package/2006/content-types" + "Override", new XAttribute("PartName", "/xl/worksheets/sheet1.xml"), new XAttribute("ContentType", "application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml")))),
                ["_rels/.rels"] = new XDocument(new XElement(pkg + "Relationships", new XElement(pkg + "Relationship", new XAttribute("Id", "rId1"),
                    new XAttribute("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"), new XAttribute("Target", "xl/workbook.xml")))),
                ["xl/workbook.xml"] = new XDocument(new XElement(ns + "workbook", new XAttribute(XNamespace.Xmlns + "r", rel.NamespaceName),
                    new XElement(ns + "sheets", new XElement(ns + "sheet", new XAttribute("name", "Sheet1"), new XAttribute("sheetId", 1), new XAttribute(rel + "id", "rId1"))))),
                ["xl/_rels/workbook.xml.rels"] = new XDocument(new XElement(pkg + "Relationships", new XElement(pkg + "Relationship", new XAttribute("Id", "rId1"),
                    new XAttribute("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet"), new XAttribute("Target", "worksheets/sheet1.xml")))),
                ["xl/worksheets/sheet1.xml"] = new XDocument(new XElement(ns + "worksheet", new XElement(ns + "sheetData", rows))),
            };
            using (var ms = new MemoryStream())
            {
                using (var zip = new System.IO.Compression.ZipArchive(ms, System.IO.Compression.ZipArchiveMode.Create, true))
                    foreach (var part in parts)
                        using (var w = new StreamWriter(zip.CreateEntry(part.Key).Open(), new UTF8Encoding(false)))
                            part.Value.Save(w);
                return ms.ToArray();
            }
        }

        /// <summary>A plain PDF listing the rows in a monospaced font, one page per 60 lines.</summary>
        private static byte[] Pdf(string text)
        {
            var lines = text.Replace("\r", "").TrimEnd('\n').Split('\n');
            var pages = new List<string[]>();
            for (int i = 0; i < lines.Length || pages.Count == 0; i += 60) pages.Add(lines.Skip(i).Take(60).ToArray());
            var objects = new List<string>
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [" + string.Join(" ", pages.Select((p, i) => (4 + i * 2) + " 0 R")) + "] /Count " + pages.Count + " >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Courier >>"
            };
            string Escape(string s) => s.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
            foreach (var page in pages)
            {
                var content = new StringBuilder("BT /F1 8 Tf 30 810 Td 11 TL\n");
                foreach (var line in page) content.Append('(').Append(Escape(line)).Append(") '\n");
                content.Append("ET");
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 842 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (objects.Count + 2) + " 0 R >>");
                objects.Add("<< /Length " + Encoding.ASCII.GetByteCount(content.ToString()) + " >>\nstream\n" + content + "\nendstream");
            }
            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Count; i++)
            {
                offsets.Add(Encoding.ASCII.GetByteCount(pdf.ToString()));
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }
            int xref = Encoding.ASCII.GetByteCount(pdf.ToString());
            pdf.Append("xref\n0 ").Append(objects.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (int o in offsets) pdf.Append(o.ToString("D10", CultureInfo.InvariantCulture)).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            return Encoding.GetEncoding("ISO-8859-1").GetBytes(pdf.ToString());
        }

        // ---------------------------------------------------------------- import

        /// <summary>Appends the rows of the text as new rows; returns the number imported.</summary>
        public static int Import(DataStore store, string text, FileSaveAsType type)
        {
            // Rows are always appended in full, with no start row, end row or start column as
            // ImportString takes, and XML that fails to parse throws instead of giving the
            // negative return codes ImportString uses for bad input.
            var columns = store.Definition.Columns;
            var records = new List<List<string>>();
            if (type == FileSaveAsType.XML || type == FileSaveAsType.XMLWithSchema)
            {
                var doc = XDocument.Parse(text);
                var rowsParent = doc.Root.Name.LocalName == "DataWindowData"
                    ? doc.Root.Elements().LastOrDefault(e => e.Name.LocalName != "schema") : doc.Root;
                foreach (var rowElement in rowsParent?.Elements() ?? Enumerable.Empty<XElement>())
                {
                    var values = new List<string>();
                    foreach (var c in columns)
                    {
                        var e = rowElement.Elements().FirstOrDefault(x => string.Equals(XmlConvert.DecodeName(x.Name.LocalName), c.Name, StringComparison.OrdinalIgnoreCase));
                        values.Add(e == null || (e.IsEmpty && e.Value == "") ? null : e.Value);
                    }
                    records.Add(values);
                }
            }
            else if (type == FileSaveAsType.CSV) records = ParseCsv(text);
            else
                records = text.Replace("\r\n", "\n").Split('\n').Where(l => l.Length > 0).Select(l => l.Split('\t').ToList()).ToList();

            int imported = 0;
            foreach (var record in records)
            {
                int row = store.InsertRow(0);
                for (int c = 0; c < columns.Count && c < record.Count; c++)
                    store.Set(row, c, string.IsNullOrEmpty(record[c]) && columns[c].ValueType != typeof(string) ? null : record[c]);
                imported++;
            }
            return imported;
        }

        private static List<List<string>> ParseCsv(string text)
        {
            var records = new List<List<string>>();
            var record = new List<string>();
            var field = new StringBuilder();
            bool quoted = false;
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (quoted)
                {
                    if (c == '"' && i + 1 < text.Length && text[i + 1] == '"') { field.Append('"'); i++; }
                    else if (c == '"') quoted = false;
                    else field.Append(c);
                }
                else if (c == '"') quoted = true;
                else if (c == ',') { record.Add(field.ToString()); field.Clear(); }
                else if (c == '\n' || c == '\r')
                {
                    if (c == '\r' && i + 1 < text.Length && text[i + 1] == '\n') i++;
                    record.Add(field.ToString()); field.Clear();
                    records.Add(record); record = new List<string>();
                }
                else field.Append(c);
            }
            if (field.Length > 0 || record.Count > 0) { record.Add(field.ToString()); records.Add(record); }
            return records;
        }
    }
}
