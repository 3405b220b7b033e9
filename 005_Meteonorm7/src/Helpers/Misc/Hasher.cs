using System.IO;
using System.Security.Cryptography;
using System.Text;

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
                return ToHex(sha256.ComputeHash(data));
            }
        }

        public static string ToHex(byte[] bytes)
        {
            var result = new StringBuilder(bytes.Length * 2);
            foreach (var b in bytes)
            {
                result.Append(b.ToString("x2"));
            }
            return result.ToString();
        }
    }

    public static class Streams
    {
        public static byte[] ReadFully(Stream input)
        {
            using (var memory = new MemoryStream())
            {
                input.CopyTo(memory);
                return memory.ToArray();
            }
        }
    }
}
