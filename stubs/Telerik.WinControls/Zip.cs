// Stands in for Telerik.WinControls.Zip (TelerikCommon's zip library): ZipArchive and its entries over
// System.IO.Compression, and CompressedStream, a zlib (RFC 1950) deflate stream as PDF FlateDecode expects.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace Telerik.WinControls.Zip
{
    public enum ZipArchiveMode
    {
        Read,
        Create,
        Update
    }

    public enum CompressionLevel
    {
        NoCompression = 0,
        Fastest = 1,
        Level1 = 1, Level2 = 2, Level3 = 3, Level4 = 4, Level5 = 5,
        Optimal = 6,
        Level6 = 6, Level7 = 7, Level8 = 8, Level9 = 9,
        Best = 9
    }

    public enum StreamOperationMode
    {
        Read,
        Write
    }

    public class DeflateSettings
    {
        public CompressionLevel CompressionLevel { get; set; } = CompressionLevel.Optimal;
        /// <summary>
        /// CompressedStream never reads HeaderType. It always writes a zlib header, and on reading
        /// it always skips two bytes. In Telerik, the header type decides whether a zlib header is
        /// written and expected.
        /// </summary>
        public bool HeaderType { get; set; } = true;
    }

    public class ZipArchive : IDisposable
    {
        private readonly System.IO.Compression.ZipArchive archive;

        public ZipArchive(Stream stream, ZipArchiveMode mode, bool leaveOpen, Encoding entryNameEncoding)
        {
            System.IO.Compression.ZipArchiveMode m = mode == ZipArchiveMode.Read ? System.IO.Compression.ZipArchiveMode.Read
                : mode == ZipArchiveMode.Create ? System.IO.Compression.ZipArchiveMode.Create : System.IO.Compression.ZipArchiveMode.Update;
            this.archive = entryNameEncoding == null ? new System.IO.Compression.ZipArchive(stream, m, leaveOpen) : new System.IO.Compression.ZipArchive(stream, m, leaveOpen, entryNameEncoding);
        }

        public IEnumerable<ZipArchiveEntry> Entries
        {
            get
            {
                foreach (System.IO.Compression.ZipArchiveEntry e in this.archive.Entries)
                {
                    yield return new ZipArchiveEntry(e);
                }
            }
        }

        /// <summary>Zip entry names use '/'; the callers name parts with '\'.</summary>
        public ZipArchiveEntry CreateEntry(string entryName)
        {
            return new ZipArchiveEntry(this.archive.CreateEntry(entryName.Replace('\\', '/')));
        }

        public ZipArchiveEntry GetEntry(string entryName)
        {
            System.IO.Compression.ZipArchiveEntry e = this.archive.GetEntry(entryName.Replace('\\', '/'));
            return e == null ? null : new ZipArchiveEntry(e);
        }

        public void Dispose()
        {
            this.archive.Dispose();
        }
    }

    public class ZipArchiveEntry : IDisposable
    {
        private readonly System.IO.Compression.ZipArchiveEntry entry;

        internal ZipArchiveEntry(System.IO.Compression.ZipArchiveEntry entry)
        {
            this.entry = entry;
        }

        public string FullName { get { return this.entry.FullName; } }

        public string Name { get { return this.entry.Name; } }

        public long Length { get { return this.entry.Length; } }

        public DateTimeOffset LastWriteTime
        {
            get { return this.entry.LastWriteTime; }
            set { this.entry.LastWriteTime = value; }
        }

        public Stream Open()
        {
            return this.entry.Open();
        }

        public void Dispose()
        {
        }
    }

    /// <summary>Deflate with a zlib header and Adler-32 trailer (write), or without them (read). Its callers
    /// end a written stream with Flush and never dispose it, so Flush in write mode finishes the zlib stream
    /// (final deflate block and trailer).</summary>
    public class CompressedStream : Stream
    {
        private readonly Stream baseStream;
        private readonly StreamOperationMode mode;
        private readonly DeflateStream deflate;
        private uint adlerA = 1;
        private uint adlerB;
        private bool finished;

        public CompressedStream(Stream baseStream, StreamOperationMode mode, DeflateSettings settings)
        {
            this.baseStream = baseStream;
            this.mode = mode;
            if (mode == StreamOperationMode.Write)
            {
                baseStream.WriteByte(0x78);
                baseStream.WriteByte(0x9C);
                // Telerik's levels fold onto those of System.IO.Compression. NoCompression stays
                // as it is. Level1 to Level3, Fastest among them, give Fastest. Level4 to Best
                // give Optimal, as does a null settings. So Level6 and Best compress alike here,
                // whereas Telerik compresses each level with its own effort.
                System.IO.Compression.CompressionLevel level = settings == null || settings.CompressionLevel != CompressionLevel.NoCompression
                    ? (settings != null && settings.CompressionLevel <= CompressionLevel.Level3 ? System.IO.Compression.CompressionLevel.Fastest : System.IO.Compression.CompressionLevel.Optimal)
                    : System.IO.Compression.CompressionLevel.NoCompression;
                this.deflate = new DeflateStream(baseStream, level, true);
            }
            else
            {
                baseStream.ReadByte();
                baseStream.ReadByte();
                this.deflate = new DeflateStream(baseStream, CompressionMode.Decompress, true);
            }
        }

        public override bool CanRead { get { return this.mode == StreamOperationMode.Read; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return this.mode == StreamOperationMode.Write; } }
        public override long Length { get { throw new NotSupportedException(); } }
        public override long Position { get { throw new NotSupportedException(); } set { throw new NotSupportedException(); } }

        public override void Flush()
        {
            if (this.mode == StreamOperationMode.Write)
            {
                this.Finish();
            }
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            return this.deflate.Read(buffer, offset, count);
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            for (int i = offset; i < offset + count; i++)
            {
                this.adlerA = (this.adlerA + buffer[i]) % 65521;
                this.adlerB = (this.adlerB + this.adlerA) % 65521;
            }

            this.deflate.Write(buffer, offset, count);
        }

        public override long Seek(long offset, SeekOrigin origin) { throw new NotSupportedException(); }
        public override void SetLength(long value) { throw new NotSupportedException(); }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.Finish();
            }

            base.Dispose(disposing);
        }

        private void Finish()
        {
            if (this.finished)
            {
                return;
            }

            this.finished = true;
            this.deflate.Dispose();
            if (this.mode == StreamOperationMode.Write)
            {
                uint adler = (this.adlerB << 16) | this.adlerA;
                this.baseStream.WriteByte((byte)(adler >> 24));
                this.baseStream.WriteByte((byte)(adler >> 16));
                this.baseStream.WriteByte((byte)(adler >> 8));
                this.baseStream.WriteByte((byte)adler);
            }
        }
    }
}
