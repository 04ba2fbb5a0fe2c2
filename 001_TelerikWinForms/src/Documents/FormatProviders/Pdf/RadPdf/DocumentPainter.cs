/*
 * Object model for writing a PDF file. A PdfObject is an indirect object: it gets its id from the
 * writer the first time GetId is called, and writes itself as "id 0 obj … endobj" with a
 * cross-reference entry. A PdfDictionary writes its keys as names inside << >>. A PdfStream writes
 * its dictionary and then its contents, optionally deflated. Its Length is a separate object
 * filled in after the contents are written. Page contents come from an exporter callback run
 * against a PdfContentsWriter. The CID font computes its widths array when written. Annotations
 * convert DIP rectangles to points with the y axis flipped.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    abstract class PdfItem
    {
        protected PdfItem() { }
        public abstract void WriteTo(PdfWriter writer);
    }

    /// <summary>
    /// An indirect object whose whole body is a single dictionary.
    /// </summary>
    class PdfDictionaryObject : PdfObject
    {
        public PdfDictionaryObject() { Dictionary = new PdfDictionary(); }
        public PdfDictionary Dictionary { get; private set; }

        public bool ContainsKey(string key)
        {
            return Dictionary.ContainsKey(key);
        }

        protected override void WriteToCore(PdfWriter writer) { Dictionary.WriteTo(writer); }
    }

    /// <summary>
    /// The document catalog, pointing to the page tree by indirect reference.
    /// </summary>
    class PdfCatalog : PdfDictionaryObject
    {
        public PdfCatalog(PdfPages pages)
        {
            Dictionary["Type"] = new PdfName("Catalog");
            Dictionary["Pages"] = new PdfReference(pages);
        }
    }

    /// <summary>
    /// The descendant CID font of a Type0 font. With an Identity CIDToGIDMap, CIDs are glyph ids,
    /// which is why ExportWidths keys widths by glyph id.
    /// </summary>
    internal class PdfCidFontType2 : PdfDictionaryObject
    {
        public PdfType0Font Type0Font { get; private set; }
        public PdfFontFamily FontFamily { get; private set; }
        public PdfFontDescriptor FontDescriptor { get; private set; }

        public PdfCidFontType2(PdfType0Font font)
	    {
            this.Type0Font = font;
            this.FontFamily = font.FontFamily;

            this.Dictionary["Type"] = new PdfName("Font");
            this.Dictionary["Subtype"] = new PdfName("CIDFontType2");
            this.Dictionary["CIDToGIDMap"] = new PdfName("Identity");
            this.Dictionary["BaseFont"] = new PdfName(this.Type0Font.FontName);

            this.FontDescriptor = new PdfFontDescriptor(this);
            // The collection initializer works because PdfDictionary implements IEnumerable and
            // has an Add method.
            this.Dictionary["CIDSystemInfo"] = new PdfDictionary()
            {
                { "Registry", "Adobe" },
                { "Ordering", "Identity" },
                { "Supplement", 0 }
            };

            this.Dictionary["FontDescriptor"] = new PdfReference(this.FontDescriptor);
        }

        /// <summary>
        /// Builds the PDF W array. It scans all 65536 UTF-16 code units and, for each one marked
        /// used, stores its width at its glyph id. It then emits each run of consecutive glyph ids
        /// with nonzero width as the start id followed by an array of widths. For example, widths
        /// only at ids 3, 4 and 7 give [3, [w3, w4], 7, [w7]]. A glyph whose stored width is zero
        /// counts as a gap.
        /// </summary>
        private object[] ExportWidths()
        {
            var cidUsedWidths = new Telerik.WinForms.Documents.Core.Data.ExpandoList<int>();

            var glyphManager = this.Type0Font.GlyphManager;
            var fontFamily = this.FontFamily;
            for (int index = 0; index < 65536; index++)
            {
                var ch = (char)index;
                if (this.Type0Font.UsedCharacters[index])
                {
                    ushort glyhpIndex;
                    glyphManager.TryGetGlyphId(new PdfFontKey(fontFamily), ch, out glyhpIndex);
                    cidUsedWidths[glyhpIndex] = glyphManager.GetCharWidth(ch, fontFamily);
                }
            }

            var finalWidths = new System.Collections.Generic.List<object>();

            // Appends one run covering glyph ids from start up to, but not including, end.
            Action<int, int> fillWidths = (start, end) =>
            {
                finalWidths.Add(start);
                var ws = new System.Collections.Generic.List<int>();
                for (int i = start; i < end; i++)
                {
                    ws.Add(cidUsedWidths[i]);
                }
                finalWidths.Add(ws.ToArray());
            };

            int currentStart = 0;
            bool lastWasUsed = false; ;
            for (int i = 0; i < cidUsedWidths.Count; i++)
            {
                if (cidUsedWidths[i] == 0)
                {
                    if (lastWasUsed)
                    {
                        fillWidths(currentStart, i);
                        lastWasUsed = false;
                    }
                }
                else
                {
                    if (!lastWasUsed)
                    {
                        currentStart = i;
                        lastWasUsed = true;
                    }
                }
            }

            // A run that reaches the last glyph id has no gap after it, so it is closed here.
            if (lastWasUsed)
            {
                fillWidths(currentStart, cidUsedWidths.Count);
            }
            
            return finalWidths.ToArray();
        }

        /// <summary>
        /// W is computed only when the object is written, from whatever UsedCharacters holds at
        /// that moment.
        /// </summary>
        public override void WriteTo(PdfWriter writer)
        {
            this.Dictionary["W"] = this.ExportWidths();
            base.WriteTo(writer);
        }
    }

    /// <summary>
    /// Length is an indirect reference to a separate object, so the byte count can be set after the
    /// contents have been written rather than before.
    /// </summary>
    abstract class PdfStream : PdfObject
    {
        public PdfDictionary Dictionary { get; private set; }
        PdfStreamLength length;

        public PdfStream()
        {
            this.length = new PdfStreamLength();
            this.Dictionary = new PdfDictionary();
            this.Dictionary["Length"] = new PdfReference(this.length);
        }

        protected abstract void WriteContents(PdfWriter writer);

        /// <summary>
        /// Automatic is treated the same as Deflate. Any other mode throws.
        /// </summary>
        protected virtual void SetFilterName(PdfWriter writer)
        {
            switch (writer.ExportSettings.ContentsCompressionMode)
            {
                case PdfContentsCompressionMode.None:
                    break;
                case PdfContentsCompressionMode.Deflate:
                case PdfContentsCompressionMode.Automatic:
                    this.Dictionary["Filter"] = new PdfName("FlateDecode");
                    break;
                default:
                    throw new NotSupportedException("Unsupported compression mode");
            }
        }

        protected override void WriteToCore(PdfWriter writer)
        {
            this.SetFilterName(writer);
            this.Dictionary.WriteTo(writer);
            writer.WriteRawLine("stream");
            switch (writer.ExportSettings.ContentsCompressionMode)
            {
                case PdfContentsCompressionMode.None:
                    {
                        // Length is the number of bytes the writer advanced while the contents
                        // were written.
                        long start = writer.Position;
                        this.WriteContents(writer);
                        this.length.Bytes = writer.Position - start;
                    }
                    break;
                case PdfContentsCompressionMode.Deflate:
                case PdfContentsCompressionMode.Automatic:
                    {
                        long start = writer.Position;
                        var settings = new Telerik.WinControls.Zip.DeflateSettings();
                        int compression = writer.ExportSettings.ContentsDeflaterCompressionLevel;
                        // A configured level of -1 becomes 6. Any other value is cast directly to
                        // CompressionLevel.
                        settings.CompressionLevel = (Telerik.WinControls.Zip.CompressionLevel)(compression == -1 ? 6 : compression);
                        var compressed = new Telerik.WinControls.Zip.CompressedStream(writer, Telerik.WinControls.Zip.StreamOperationMode.Write, settings);
                        // A second PdfWriter over the compressing stream makes WriteContents emit
                        // deflated bytes. The stream is flushed before Length is read so the
                        // compressed data has reached the outer writer.
                        var compressedWriter = new PdfWriter(compressed, writer.ExportSettings);
                        this.WriteContents(compressedWriter);
                        compressed.Flush();
                        this.length.Bytes = writer.Position - start;
                    }
                    break;
            }
            // A line break separates the stream data from the endstream keyword.
            writer.WriteRawLine();
            writer.WriteRawLine("endstream");
        }
    }

    /// <summary>
    /// A page content stream. Each write creates a new PdfContentsWriter from the page size,
    /// resources and glyph manager, and runs the exporter callback on it to produce the body.
    /// </summary>
    class PdfContents : PdfStream
    {
        public PdfContents(
            PdfPageResources pageResources,
            Size pageSize,
            Action<PdfContentsWriter> exporter,
            GlyphManager glyphManager)
        {
            this.PageResources = pageResources;
            this.PageSize = pageSize;
            this.Exporter = exporter;
            this.GlyphManager = glyphManager;
        }

        public PdfPageResources PageResources { get; private set; }
        public Size PageSize { get; private set; }
        public Action<PdfContentsWriter> Exporter { get; private set; }
        public GlyphManager GlyphManager { get; private set; }

        protected override void WriteContents(PdfWriter writer)
        {
            var pdfWriter = new PdfContentsWriter(this.PageSize, writer, this.PageResources, this.GlyphManager);
            this.Exporter(pdfWriter);
        }
    }

    /// <summary>
    /// An id of 0 means the object has not been scheduled yet. GetId schedules it at most once and
    /// returns the cached id afterwards.
    /// </summary>
    abstract class PdfObject : PdfItem
    {
        int id;
        protected abstract void WriteToCore(PdfWriter writer);

        public int GetId(PdfWriter writer)
        {
            if(this.id != 0)
                return this.id;
            this.id = writer.ScheduleForWriting(this);
            return this.id;
        }

        public bool HasId
        {
            get
            {
                return this.id != 0;
            }
        }

        /// <summary>
        /// Writing an object that was never given an id throws. The header line carries the type
        /// name as a PDF comment after the '%'.
        /// </summary>
        public override void WriteTo(PdfWriter writer)
        {
            if(this.id == 0)
                throw new InvalidOperationException();
            writer.CrossReferenceTable.AddEntry();
            writer.WriteRawLine(string.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} 0 obj %{1}", this.id, this.GetType().Name));
            this.WriteToCore(writer);
            writer.WriteRawLine("endobj");
        }
    }

    /// <summary>
    /// Add throws on a duplicate key, while the indexer setter overwrites. The getter throws for a
    /// missing key.
    /// </summary>
    class PdfDictionary : PdfItem, System.Collections.IEnumerable
    {
        readonly Dictionary<string, object> items = new Dictionary<string, object>();

        public void Add(string str, object obj)
        {
            this.items.Add(str, obj);
        }

        public object this[string name]
        {
            set
            {
                this.items[name] = value;
            }
            get
            {
                return this.items[name];
            }
        }

        public bool Remove(string key)
        {
            return this.items.Remove(key);
        }

        public bool ContainsKey(string key)
        {
            return this.items.ContainsKey(key);
        }

        public override void WriteTo(PdfWriter writer)
        {
            writer.WriteRawLine("<<");
            foreach(var kvp in this.items)
            {
                new PdfName(kvp.Key).WriteTo(writer);
                writer.WriteRaw((byte)' ');
                writer.WriteObject(kvp.Value);
                writer.WriteRawLine();
            }
            writer.WriteRawLine(">>");
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.items.GetEnumerator();
        }
    }
    
    /// <summary>
    /// PDF page space has its origin at the bottom left, so y values are measured from the page
    /// height before conversion. For example, with a page height of 1000 DIP and a rectangle from
    /// top 100 to bottom 150, the y values become 900 and 850. A Border of [0 0 0] draws no border.
    /// </summary>
    abstract class PdfAnnotation : PdfDictionary
    {
        public PdfAnnotation(SizeF pageSize, RectangleF rectangle)
        {
            this["Type"] = new PdfName("Annot");
            this["Border"] = new int[] { 0, 0, 0 };
            this["Rect"] = new double[] { 
                Unit.DipToPoint(rectangle.Left), 
                Unit.DipToPoint(pageSize.Height - rectangle.Top), 
                Unit.DipToPoint(rectangle.Right), 
                Unit.DipToPoint(pageSize.Height - rectangle.Bottom) 
            };
        }
    }
    
    abstract class PdfLinkAnnotation : PdfAnnotation
    {
        public PdfLinkAnnotation(SizeF pageSize, RectangleF rectangle)
            : base(pageSize, rectangle)
        {
            this["Subtype"] = new PdfName("Link");
        }
    }
    
    class PdfBookmarkLinkAnnotation : PdfLinkAnnotation
    {
        /// <summary>
        /// An XYZ destination gives left, top and zoom. A zoom of 0 keeps the viewer's current
        /// zoom. The target point's y is flipped using the height of the page passed in here.
        /// </summary>
        public PdfBookmarkLinkAnnotation(PdfPage linkedPage, PointF linkedPagePoint, SizeF pageSize, RectangleF rectangle)
            : base(pageSize, rectangle)
        {
            this["Dest"] = new object[]
            {
                new PdfReference(linkedPage), 
                new PdfName("XYZ"), 
                Unit.DipToPoint(linkedPagePoint.X), 
                Unit.DipToPoint(pageSize.Height - linkedPagePoint.Y), 
                0
            };
        }
    }
}
