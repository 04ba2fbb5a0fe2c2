using System;
using System.Globalization;
using System.IO;
using System.Text;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    /// <summary>
    /// Writes RTF: control words ("\b", "\fs24"), groups ("{...}", "{\*\destination ...}") and escaped text
    /// (braces and backslashes escaped, characters outside ASCII as \uN?).
    /// </summary>
    public class RtfWriter
    {
        private readonly TextWriter output;
        private bool needsDelimiter;

        public RtfWriter(Stream output)
        {
            this.output = new StreamWriter(output, new UTF8Encoding(false));
        }

        public RtfWriter(TextWriter output)
        {
            this.output = output;
        }

        public void WriteTag(string tag)
        {
            this.output.Write('\\');
            this.output.Write(tag);

            // A hex escape (\'xx) and a control symbol (\*, \~) end by themselves; a control word needs a
            // delimiter before following text.
            this.needsDelimiter = tag.Length > 0 && char.IsLetter(tag[0]);
        }

        public void WriteTag(string tag, int value)
        {
            this.WriteTag(tag + value.ToString(CultureInfo.InvariantCulture));
        }

        public void WriteGroupStart()
        {
            this.output.Write('{');
            this.needsDelimiter = false;
        }

        /// <summary>
        /// Opens a group starting with the given control word (after "\*" when extended); the caller closes it.
        /// </summary>
        public void WriteGroupStart(string tag, bool isExtended)
        {
            this.WriteGroupStart();
            if (isExtended)
            {
                this.output.Write("\\*");
            }

            this.WriteTag(tag);
        }

        public void WriteGroupEnd()
        {
            this.output.Write('}');
            this.needsDelimiter = false;
        }

        /// <summary>
        /// Opens a group that closes when the returned object is disposed.
        /// </summary>
        public IDisposable WriteGroup()
        {
            this.WriteGroupStart();
            return new GroupScope(this);
        }

        /// <summary>
        /// Opens a group starting with the given control word; an extended one ("\*") is a destination readers may
        /// skip when they do not know it.
        /// </summary>
        public IDisposable WriteGroup(string tag, bool isExtended)
        {
            this.WriteGroupStart(tag, isExtended);
            return new GroupScope(this);
        }

        public void WriteText(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            if (this.needsDelimiter)
            {
                this.output.Write(' ');
                this.needsDelimiter = false;
            }

            foreach (char c in text)
            {
                switch (c)
                {
                    case '\\':
                    case '{':
                    case '}':
                        this.output.Write('\\');
                        this.output.Write(c);
                        break;
                    case '\t':
                        this.WriteTag("tab");
                        break;
                    case '\u00A0':
                        this.output.Write("\\~");
                        break;
                    default:
                        if (c > 127)
                        {
                            this.output.Write("\\u");
                            this.output.Write(((short)c).ToString(CultureInfo.InvariantCulture));
                            this.output.Write('?');
                        }
                        else if (c >= 32)
                        {
                            if (this.needsDelimiter)
                            {
                                this.output.Write(' ');
                                this.needsDelimiter = false;
                            }

                            this.output.Write(c);
                        }

                        break;
                }
            }
        }

        /// <summary>
        /// A line break in the RTF text itself, for readability; readers ignore it.
        /// </summary>
        public void DebugWriteNewLine()
        {
            this.output.Write("\r\n");
            this.needsDelimiter = false;
        }

        public void Flush()
        {
            this.output.Flush();
        }

        private sealed class GroupScope : IDisposable
        {
            private RtfWriter writer;

            public GroupScope(RtfWriter writer)
            {
                this.writer = writer;
            }

            public void Dispose()
            {
                if (this.writer != null)
                {
                    this.writer.WriteGroupEnd();
                    this.writer = null;
                }
            }
        }
    }
}
