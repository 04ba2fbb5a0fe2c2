/*
 * Represents a PDF name object and writes it as a slash followed by the escaped text. The escaped
 * form is computed once in the constructor, so every write reuses it.
 */
using System.Text;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfName : PdfItem
    {
        public string Name { get; private set; }
        public string EscapedName { get; private set; }

        public PdfName(string name)
        {
            this.Name = name;
            this.EscapedName = EscapeName(Name);
        }

        public override void WriteTo(PdfWriter writer)
        {
            writer.WriteRaw("/" + this.EscapedName);
        }

        /// <summary>
        /// A null name throws when enumerated; an empty name gives an empty result, written as a
        /// lone slash.
        /// </summary>
        public static string EscapeName(string name)
        {
            // Replaces NUL, whitespace and each PDF delimiter with # and its two-digit hex code so
            // the name cannot end early or read as another token; for example "Times New Roman"
            // becomes "Times#20New#20Roman" and "a/b" becomes "a#2Fb". Every other character,
            // including non-ASCII ones, is copied unchanged.
            var sb = new StringBuilder();
            foreach (char ch in name)
            {
                switch (ch)
                {
                    case '\0':
                        sb.Append("#00");
                        break;
                    case '\x09':
                        sb.Append("#09");
                        break;
                    case '\x0A':
                        sb.Append("#0A");
                        break;
                    case '\x0C':
                        sb.Append("#0C");
                        break;
                    case '\x0D':
                        sb.Append("#0D");
                        break;
                    case ' ':
                        sb.Append("#20");
                        break;
                    case '%':
                        sb.Append("#25");
                        break;
                    case '(':
                        sb.Append("#28");
                        break;
                    case ')':
                        sb.Append("#29");
                        break;
                    case '/':
                        sb.Append("#2F");
                        break;
                    case '<':
                        sb.Append("#3C");
                        break;
                    case '>':
                        sb.Append("#3E");
                        break;
                    case '[':
                        sb.Append("#5B");
                        break;
                    case ']':
                        sb.Append("#5D");
                        break;
                    case '{':
                        sb.Append("#7B");
                        break;
                    case '}':
                        sb.Append("#7D");
                        break;
                    default:
                        sb.Append(ch);
                        break;
                }
            }
            return sb.ToString();
        }
    }
}
