/*
 * Holds the published details of an available update: version, download URL, size, SHA-256 hash,
 * release date and info link.
 */
using System;

namespace Meteonorm7.Models
{
    public class UpdateInfo
    {
        public Version Version { get; set; }
        public string URL { get; set; }
        public int Size { get; set; }
        public string SHA256Hash { get; set; }
        public DateTime? ReleaseDate { get; set; }
        public string InfoUrl { get; set; }
    }
}
