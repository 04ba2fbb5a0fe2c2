using System.IO;

namespace Telerik.WinForms.Documents.Utils
{
    internal static class StreamExtensions
    {
        /// <summary>
        /// The bytes of the whole stream (from its start when it can seek); the position is left at the end.
        /// </summary>
        public static byte[] GetBytes(this Stream stream)
        {
            MemoryStream memoryStream = stream as MemoryStream;
            if (memoryStream != null)
            {
                return memoryStream.ToArray();
            }

            using (MemoryStream copy = stream.ToMemoryStream())
            {
                return copy.ToArray();
            }
        }

        /// <summary>
        /// A memory stream holding a copy of the stream's content, positioned at its start.
        /// </summary>
        public static MemoryStream ToMemoryStream(this Stream stream)
        {
            if (stream.CanSeek)
            {
                stream.Position = 0;
            }

            MemoryStream copy = new MemoryStream();
            stream.CopyTo(copy);
            copy.Position = 0;
            return copy;
        }
    }
}
