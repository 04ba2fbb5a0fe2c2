/*
 * Stream extension helpers that write int and short values as raw bytes in the host machine's byte
 * order, and copy the rest of one stream into another.
 */
namespace Telerik.Windows.Media.Imaging
{
    using System;
    using System.IO;

    internal static class StreamExtension
    {
        public static void WriteInt(this Stream stream, int value)
        {
            stream.Write(BitConverter.GetBytes(value), 0, 4);
        }

        public static void WriteShort(this Stream stream, short value)
        {
            stream.Write(BitConverter.GetBytes(value), 0, 2);
        }

        public static void WriteToStream(this Stream source, Stream destination)
        {
            const int bufferSize = 4096;
            var buffer = new byte[bufferSize];
            int bytesRead;

            // Reads from the source's current position until Read returns zero; neither stream is
            // rewound, flushed or closed here.
            while ((bytesRead = source.Read(buffer, 0, bufferSize)) > 0)
            {
                destination.Write(buffer, 0, bytesRead);
            }
        }
    }
}
