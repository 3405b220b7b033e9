/*
 * Hashes bytes with SHA-256, turned into text by Files.HashToHex, and reads a whole stream into a
 * byte array.
 */
using System.IO;
using System.Security.Cryptography;

namespace Meteonorm7.Helpers.Misc
{
    public static class Hasher
    {
        /// <summary>
        /// SHA-256 of the data, as lower-case hex
        /// </summary>
        public static string Calculate(byte[] data)
        {
            using (var sha256 = SHA256.Create())
            {
                return Files.HashToHex(sha256.ComputeHash(data), false);
            }
        }
    }

    public static class Streams
    {
        public static byte[] ReadFully(Stream input)
        {
            using (var memory = new MemoryStream())
            {
                // Copies from the stream's current position to its end; input stays open for the
                // caller.
                input.CopyTo(memory);
                return memory.ToArray();
            }
        }
    }
}
