/*
 * Serializes PDF content to an underlying stream and counts every byte it passes on, so the
 * running Position gives the offset of whatever is written next. The PdfCrossReferenceTable is
 * given this writer when it is created. Callers obtain object ids through ScheduleForWriting,
 * which queues the object and hands out the next number. WritePdfObject starts from an empty queue
 * and drains it. Values are turned into PDF syntax by WriteObject and WriteString: numbers,
 * booleans, hex strings, arrays and escaped literal strings.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Globalization;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    internal class PdfWriter : Stream
    {
        public const byte SpaceToken = 32;
        /// <summary>
        /// CR LF pair appended by every WriteRawLine overload and by WriteComment.
        /// </summary>
        private static readonly byte[] newLineToken = new byte[] { (byte)'\r', (byte)'\n' };
        PdfRawEncoding rawEncoding = new PdfRawEncoding();

        /// <summary>
        /// Offset kept here rather than read from output: each write path adds the number of bytes
        /// it sent, and the value starts at zero for a new writer.
        /// </summary>
        private long position;
        private Stream output;

        /// <summary>
        /// Objects that have an id but are not yet written, in id order; drained only by
        /// WritePdfObject.
        /// </summary>
        private Queue<PdfObject> objectQueue = new Queue<PdfObject>();

        public PdfWriter(Stream output, PdfExportSettings exportSettings)
        {
            this.output = output;
            this.ExportSettings = exportSettings;
            this.CrossReferenceTable = new PdfCrossReferenceTable(this);
            this.objectQueue = new Queue<PdfObject>();
            // Ids start at 1, so the first scheduled object gets 1.
            this.NextObjectId = 1;
        }

        public PdfExportSettings ExportSettings { get; private set; }
        public PdfCrossReferenceTable CrossReferenceTable { get; private set; }

        public int NextObjectId { get; set; }

        /// <summary>
        /// Returns the id before incrementing: with NextObjectId at 1, the first call enqueues the
        /// object, returns 1 and leaves 2 for the next call.
        /// </summary>
        public int ScheduleForWriting(PdfObject obj)
        {
            this.objectQueue.Enqueue(obj);
            return NextObjectId++;
        }

        public void WritePdfObject(PdfObject obj)
        {
            // Both an object that already has an id and a non-empty queue throw, so each call must
            // start from a fully drained queue.
            if (this.objectQueue.Count == 0)
            {
                if (obj.HasId)
                {
                    throw new InvalidOperationException();
                }

                obj.GetId(this);
                // The count is checked again on each pass, so objects scheduled by a WriteTo
                // inside the loop are written in the same call. The loop ends only when no more
                // objects are scheduled.
                while (this.objectQueue.Count > 0)
                {
                    PdfObject next = this.objectQueue.Dequeue();
                    next.WriteTo(this);
                }
            }
            else
            {
                throw new InvalidOperationException();
            }
        }

        #region Write methods

        public void WriteRaw(byte[] bytes)
        {
            this.output.Write(bytes, 0, bytes.Length);
            this.Position += bytes.Length;
        }

        public void WriteRaw(byte b)
        {
            this.output.WriteByte(b);
            this.Position += 1;
        }

        public void WriteRawLine()
        {
            this.WriteRaw(newLineToken);
        }

        public void WriteRawLine(byte[] bytes)
        {
            this.WriteRaw(bytes);
            this.WriteRawLine();
        }
        
        public void WriteRawLine(string s)
        {
            byte[] bytes = this.rawEncoding.GetBytes(s);
            this.WriteRaw(bytes);
            this.WriteRawLine();
        }

        public void WriteRaw(string s)
        {
            byte[] bytes = this.rawEncoding.GetBytes(s);
            this.WriteRaw(bytes);
        }

        public void WriteComment(string commentText)
        {
            this.WriteRawLine("%" + commentText);
        }

        /// <summary>
        /// Backslash-escapes newline, return, tab, backspace, form feed, both parentheses and the
        /// backslash itself. Every other char is copied unchanged. For example, "a(b" becomes a\(b
        /// and a tab becomes \t.
        /// </summary>
        private char[] EscapeLiteralString(string source, out bool useUnicode)
        {
            useUnicode = false;

            List<char> result = new List<char>(source.Length);
            for (int i = 0, count = source.Length; i < count; i++)
            {
                char c = source[i];
                // Any char at or above 128 switches the whole string to UTF-16. The char is still
                // copied, because this pass only detects the need for UTF-16.
                if (c >= 128)
                {
                    useUnicode = true;
                }

                switch (c)
                {
                    case '\n':
                        result.Add('\\');
                        c = 'n';
                        break;
                    case '\r':
                        result.Add('\\');
                        c = 'r';
                        break;
                    case '\t':
                        result.Add('\\');
                        c = 't';
                        break;
                    case '\b':
                        result.Add('\\');
                        c = 'b';
                        break;
                    case '\f':
                        result.Add('\\');
                        c = 'f';
                        break;
                    case '(':
                    case ')':
                    case '\\':
                        result.Add('\\');
                        break;
                }

                result.Add(c);
            }

            return result.ToArray();
        }

        public void WriteString(string s)
        {
            bool useUnicode;
            char[] source = this.EscapeLiteralString(s, out useUnicode);
            // Pure 7-bit text stays in rawEncoding; otherwise UTF-16 big-endian is used for the
            // whole string.
            Encoding runEncoding = useUnicode ? Encoding.BigEndianUnicode : (Encoding)rawEncoding;

            this.WriteRaw("(");
            // For BigEndianUnicode the preamble is FE FF, and it goes inside the opening
            // parenthesis ahead of the text bytes.
            this.WriteRaw(runEncoding.GetPreamble());
            if (useUnicode)
            {
                // A reader undoes the escapes on the bytes before it decodes UTF-16, so the
                // UTF-16 bytes of the text are escaped, each taken as one raw char.
                this.WriteRaw(this.rawEncoding.GetBytes(this.EscapeLiteralString(this.rawEncoding.GetString(runEncoding.GetBytes(s)), out useUnicode)));
            }
            else
            {
                // source already holds the escaped chars, so they are only encoded here.
                this.WriteRaw(runEncoding.GetBytes(source));
            }
            this.WriteRaw(")");
        }

        public void WriteObject(object obj)
        {
            // Type tests run in order and the first match writes the value and returns.
            PdfItem item = obj as PdfItem;
            if (item != null)
            {
                if (obj is PdfObject)
                {
                    throw new InvalidOperationException();
                }

                item.WriteTo(this);
                return;
            }

            // Tested before the general Array case, because a byte[] is also an Array and would
            // otherwise be written as a bracketed list of numbers.
            byte[] binaryString = obj as byte[];
            if (binaryString != null)
            {
                StringBuilder content = new StringBuilder();
                content.Append("<");
                byte[] bytes = binaryString;
                for (int i = 0; i < bytes.Length; i++)
                {
                    byte b = bytes[i];
                    // Two uppercase hex digits per byte, so { 0x0A, 0xFF } is written as <0AFF>.
                    content.Append(b.ToString("X2"));
                }
                content.Append(">");
                this.WriteRaw(content.ToString());
                return;
            }

            Array array = obj as Array;
            if (array != null)
            {
                this.WriteRaw("[");
                for (int i = 0; i < array.Length; i++)
                {
                    if (i > 0)
                    {
                        // A single space goes between elements and none before the first or after
                        // the last, so { 1, 2 } becomes [1 2]. Elements are written recursively,
                        // so nested arrays nest in brackets.
                        this.WriteRaw(SpaceToken);
                    }
                    
                    this.WriteObject(array.GetValue(i));
                }
                this.WriteRaw("]");
                return;
            }

            if (obj is int || obj is long)
            {
                this.WriteRaw(obj.ToString());
                return;
            }

            if (obj is double)
            {
                // Invariant culture keeps the decimal point as '.', giving 1.5 whatever the
                // current locale.
                this.WriteRaw(((double)obj).ToString(CultureInfo.InvariantCulture));
                return;
            }

            if (obj is string)
            {
                this.WriteString((string)obj);
                return;
            }

            if (obj is bool)
            {
                this.WriteRaw((bool)obj == false ? "false" : "true");
                return;
            }

            // null and any type not matched above, such as float or decimal, end here.
            throw new NotSupportedException();
        }

        #endregion

        #region Stream methods

        public override bool CanRead
        {
            get { return false; }
        }

        public override bool CanSeek
        {
            get { return false; }
        }

        public override bool CanWrite
        {
            get { return true; }
        }

        /// <summary>
        /// The setter only changes the counter and never moves output.
        /// </summary>
        public override long Position
        {
            get { return this.position; }
            set { this.position = value; }
        }

        public override long Length
        {
            get { return this.output.Length; }
        }

        public override void Flush()
        {
            this.output.Flush();
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            throw new NotSupportedException();
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException();
        }

        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Bytes written through the Stream interface also advance Position, so they are counted in
        /// the same way as bytes sent by WriteRaw.
        /// </summary>
        public override void Write(byte[] buffer, int offset, int count)
        {
            this.output.Write(buffer, offset, count);
            this.Position += count;
        }

        #endregion
    }
}
