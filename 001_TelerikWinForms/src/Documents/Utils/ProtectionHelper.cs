/*
 * Produces the random salt and the iterated password hash for document protection; both are
 * exchanged as Base64 strings. Hashing takes the salt and password bytes, hashes them once, then
 * rehashes spinCount more times.
 */
using System;
using System.Security.Cryptography;
using System.Text;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Utils
{
    /// <summary>
    /// Salts and hashes the password of a protected document: the hash of salt + password (UTF-16), hashed again
    /// spinCount times together with the iteration number.
    /// </summary>
    internal static class ProtectionHelper
    {
        public static string GenerateSaltBase64()
        {
            // Sixteen bytes come from the cryptographic random generator, which gives a
            // 24-character Base64 string.
            byte[] salt = new byte[16];
            using (RandomNumberGenerator random = RandomNumberGenerator.Create())
            {
                random.GetBytes(salt);
            }

            return Convert.ToBase64String(salt);
        }

        public static bool IsSupported(HashingAlgorithm algorithm)
        {
            // True only for the five enum values mapped in the switch below.
            return CreateHashAlgorithm(algorithm) != null;
        }

        private static HashAlgorithm CreateHashAlgorithm(HashingAlgorithm algorithm)
        {
            switch (algorithm)
            {
                case HashingAlgorithm.MD5: return MD5.Create();
                case HashingAlgorithm.SHA1: return SHA1.Create();
                case HashingAlgorithm.SHA256: return SHA256.Create();
                case HashingAlgorithm.SHA384: return SHA384.Create();
                case HashingAlgorithm.SHA512: return SHA512.Create();
                default: return null;
            }
        }

        /// <summary>
        /// Null salt or password counts as empty. Invalid Base64 in the salt makes Convert throw
        /// FormatException.
        /// </summary>
        public static string GeneratePasswordHashBase64(string saltBase64, string password, HashingAlgorithm algorithm, int spinCount)
        {
            using (HashAlgorithm hash = CreateHashAlgorithm(algorithm))
            {
                if (hash == null)
                {
                    // The throw happens before any input is read.
                    throw new NotSupportedException("Unsupported hashing algorithm: " + algorithm);
                }

                byte[] salt = Convert.FromBase64String(saltBase64 ?? string.Empty);
                // Encoding.Unicode is UTF-16 little-endian, so "ab" becomes 4 bytes; with a
                // 16-byte salt the first input is 20 bytes.
                byte[] passwordBytes = Encoding.Unicode.GetBytes(password ?? string.Empty);
                byte[] input = new byte[salt.Length + passwordBytes.Length];
                Buffer.BlockCopy(salt, 0, input, 0, salt.Length);
                Buffer.BlockCopy(passwordBytes, 0, input, salt.Length, passwordBytes.Length);
                byte[] current = hash.ComputeHash(input);
                // With spinCount 0 or below the loop does not run, and the result is the single
                // first hash. For SHA256, each round hashes 32 + 4 = 36 bytes.
                for (int i = 0; i < spinCount; i++)
                {
                    byte[] round = new byte[current.Length + 4];
                    Buffer.BlockCopy(current, 0, round, 0, current.Length);
                    // The round number is appended in the machine's byte order as BitConverter
                    // produces it.
                    Buffer.BlockCopy(BitConverter.GetBytes(i), 0, round, current.Length, 4);
                    current = hash.ComputeHash(round);
                }

                return Convert.ToBase64String(current);
            }
        }
    }
}
