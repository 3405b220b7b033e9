/*
 * File-system helpers for opening files in the shell, Notepad or Explorer, replacing characters
 * that are invalid in file names, hashing file contents, adding access rules for the Everyone
 * group and formatting byte counts. The two openers fall back to Explorer with the file selected
 * when Process.Start throws.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Security.AccessControl;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Text.RegularExpressions;

namespace Meteonorm7.Helpers.Misc
{
    public static class Files
    {
        /// <summary>
        /// Process.Start with a bare file name lets the shell open the file with its associated
        /// program, for example when the file type has an association.
        /// </summary>
        public static void OpenFileInExternalApplication(string filename)
        {
            try
            {
                Process.Start(filename);
            }
            catch (Exception)
            {
                OpenExplorerAndSelectFile(filename);
            }
        }

        public static void OpenFileInNotepad(string filename)
        {
            try
            {
                Process.Start("notepad.exe", filename);
            }
            catch (Exception)
            {
                OpenExplorerAndSelectFile(filename);
            }
        }

        /// <summary>
        /// Unlike the two openers above, this method does not catch exceptions from Process.Start;
        /// the /select switch opens the folder with the file highlighted.
        /// </summary>
        public static void OpenExplorerAndSelectFile(string filename)
        {
            Process.Start("explorer.exe", string.Format("/select, {0}", filename));
        }

        /// <summary>
        /// Each run of characters that are invalid in file or path names becomes a single
        /// underscore, so "a&lt;&gt;b" gives "a_b".
        /// </summary>
        public static string SanitizeFilename(string filename)
        {
            string invalidFileChars = new string(Path.GetInvalidFileNameChars());
            string invalidPathChars = new string(Path.GetInvalidPathChars());
            // Regex.Escape keeps characters such as a backslash from being read as regex syntax
            // inside the character class.
            string regex = Regex.Escape(invalidFileChars + invalidPathChars);
            return Regex.Replace(filename, string.Format("[{0}]+", regex), "_");
        }

        public static string SanitizeString(string filename)
        {
            string replaced = SanitizeFilename(filename);
            // Dots, commas, spaces and underscores are folded as well, so "my file, v1.txt"
            // becomes "my_file_v1_txt".
            string regex = Regex.Escape("., _");
            return Regex.Replace(replaced, string.Format("[{0}]+", regex), "_");
        }

        public static string GetHash(string filename)
        {
            byte[] data;
            using (Stream file = new FileStream(filename, FileMode.Open, FileAccess.Read))
            using (Stream inputStream = new BufferedStream(file, 1200000))
            {
                // The whole file is read into a byte array, which Hasher.Calculate then receives.
                data = Streams.ReadFully(inputStream);
            }

            return Hasher.Calculate(data);
        }

        public static string GetSHA256Hash(string filename)
        {
            // Streams the file through SHA-256 and returns 64 lowercase hex characters.
            using (var sha256 = SHA256.Create())
            {
                using (var stream = System.IO.File.OpenRead(filename))
                {
                    return HashToHex(sha256.ComputeHash(stream), false);
                }
            }
        }

        internal static string HashToHex(byte[] bytes, bool upperCase)
        {
            StringBuilder result = new StringBuilder(bytes.Length * 2);

            for (int i = 0; i < bytes.Length; i++)
            {
                // Two hex digits per byte with a leading zero, so 0x0A becomes "0a", or "0A" when
                // upperCase is set.
                result.Append(bytes[i].ToString(upperCase ? "X2" : "x2"));
            }

            return result.ToString();
        }

        /// <summary>
        /// Adds an access rule granting everyone read, write and delete rights on the directory and its contents
        /// </summary>
        /// <param name="directory"></param>
        public static void MakeDirectoryWritableForEveryone(string directory)
        {
            // Reads the current ACL, adds an Allow rule for the well-known Everyone SID and writes
            // the ACL back. The inheritance flags extend the rule to subfolders and files. The
            // file variant below grants FullControl, but this rule leaves out ChangePermissions
            // and TakeOwnership.
            DirectorySecurity ds = Directory.GetAccessControl(directory);
            SecurityIdentifier everyone = new SecurityIdentifier(WellKnownSidType.WorldSid, null);

            ds.AddAccessRule(new FileSystemAccessRule(
                everyone,
                FileSystemRights.ReadData
                | FileSystemRights.WriteData
                | FileSystemRights.AppendData
                | FileSystemRights.ReadExtendedAttributes
                | FileSystemRights.WriteExtendedAttributes
                | FileSystemRights.ExecuteFile
                | FileSystemRights.ReadAttributes
                | FileSystemRights.WriteAttributes
                | FileSystemRights.Delete
                | FileSystemRights.ReadPermissions
                | FileSystemRights.Synchronize,
                InheritanceFlags.ContainerInherit
                | InheritanceFlags.ObjectInherit,
                PropagationFlags.None,
                AccessControlType.Allow));

            Directory.SetAccessControl(directory, ds);
        }

        /// <summary>
        /// Adds an access rule granting everyone full control of the file
        /// </summary>
        /// <param name="filename"></param>
        public static void MakeFileWritableForEveryone(string filename)
        {
            // AddAccessRule adds to the existing entries rather than replacing them;
            // SetAccessControl throws if the caller may not change the ACL.
            FileSecurity fs = File.GetAccessControl(filename);
            SecurityIdentifier everyone = new SecurityIdentifier(WellKnownSidType.WorldSid, null);

            fs.AddAccessRule(new FileSystemAccessRule(
                everyone,
                FileSystemRights.FullControl,
                AccessControlType.Allow));

            File.SetAccessControl(filename, fs);
        }

        /// <summary>
        /// Formats a byte count as a human readable string
        /// </summary>
        /// <param name="byteCount"></param>
        /// <returns></returns>
        public static string BytesToHumanReadableString(long byteCount)
        {
            string[] suf = { "bytes", "kB", "MB", "GB", "TB", "PB", "EB" }; //Longs run out around EB
            // Zero is handled first because the logarithm of 0 is negative infinity, which
            // Convert.ToInt32 cannot convert.
            if (byteCount == 0)
            {
                return string.Format("0 {0}", suf[0]);
            }

            // Math.Abs throws OverflowException for long.MinValue.
            long bytes = Math.Abs(byteCount);
            // The unit index is the floor of log base 1024. For example, 1536 gives place 1 and
            // "1.5 kB", -2048 gives "-2 kB", and 1048575 rounds to "1024 kB".
            int place = Convert.ToInt32(Math.Floor(Math.Log(bytes, 1024)));
            double num = Math.Round(bytes / Math.Pow(1024, place), 1);
            return string.Format("{0} {1}", (Math.Sign(byteCount) * num).ToString(System.Globalization.CultureInfo.InvariantCulture), suf[place]);
        }
    }
}
