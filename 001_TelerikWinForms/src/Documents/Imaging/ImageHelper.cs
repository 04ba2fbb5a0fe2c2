/*
 * Guesses an image file extension from the leading bytes of image data by comparing them against a
 * fixed list of signatures.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Imaging
{
    class ImageHelper
    {
        /// <summary>
        /// Entries are tried top to bottom and the first match wins. Of two entries with identical
        /// bytes, only the earlier key is ever reported.
        /// </summary>
        static readonly List<KeyValuePair<string, byte[]>> KnownSignatures = new List<KeyValuePair<string, byte[]>>
        {
            new KeyValuePair<string, byte[]>("png", new byte[] {0x89, 0x50, 0x4E, 0x47, 0x0D, 0x0A, 0x1A, 0x0A}),
            new KeyValuePair<string, byte[]>("jpg", new byte[] {0xff, 0xd8}),
            new KeyValuePair<string, byte[]>("jpeg", new byte[] {0xff, 0xd8}),
            new KeyValuePair<string, byte[]>("gif", new byte[] {0x47, 0x49, 0x46, 0x38}),
            new KeyValuePair<string, byte[]>("bmp", new byte[] {0x42, 0x4d}),
        };

        private static bool CheckSignatureMatch(byte[] bytes, byte[] signature)
        {
            // Data shorter than the signature cannot match, so an empty array fails every entry.
            if (bytes.Length < signature.Length)
            {
                return false;
            }
            for (int i = 0; i < signature.Length; i++)
            {
                if (bytes[i] != signature[i])
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Returns false, with extension left null, when no signature is a prefix of the data.
        /// </summary>
        public static bool TryDetectExtension(byte[] bytes, out string extension)
        {
            extension = null;
            foreach (var signature in KnownSignatures)
            {
                if (CheckSignatureMatch(bytes, signature.Value))
                {
                    extension = signature.Key;
                    return true;
                }
            }
            return false;
        }
    }
}
