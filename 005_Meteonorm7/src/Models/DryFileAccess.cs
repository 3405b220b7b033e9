/*
 * Finds DRY data files for locations by checking two folders, the data directory and then the
 * common DRY data directory. DryFileExists is the shared test: a file counts only if it exists and
 * is longer than zero bytes. FilesToDownload uses that test to pick the DRY locations whose file
 * is still missing. PathToDryFile uses it to decide whether to return a path or throw.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    internal class DryFileAccess
    {
        /// <summary>
        /// The sequence is lazy, so the file checks run again each time a caller enumerates it, not
        /// when this method is called.
        /// </summary>
        public static IEnumerable<LocationDesignReferenceYear> FilesToDownload(ICollection<Location> locations)
        {
            foreach (var location in locations)
            {
                if (location.type != LocationTypes.DRY)
                    continue;

                // A location whose type is DRY but whose object is not a
                // LocationDesignReferenceYear makes the cast return null, and it is skipped.
                var dryDataLocation = location as LocationDesignReferenceYear;

                if (dryDataLocation == null || DryFileExists(dryDataLocation.DryFilename)) 
                    continue;

                yield return dryDataLocation;
            }
        }

        public static string PathToDryFile(LocationDesignReferenceYear location)
        {
            if (DryFileExists(location.DryFilename)) 
            {
                // This returns the first of the two candidate paths that exists, with the data
                // directory searched first. It throws FileNotFoundException when DryFileExists
                // finds no non-empty file.
                foreach (var path in new[] {Path.Combine(Directories.DataDirectory, location.DryFilename), Path.Combine(Directories.CommonDryDataDirectory, location.DryFilename)}.Where(File.Exists))
                {
                    return path;
                }
            }

            throw new FileNotFoundException("DRY File does not exist!");
        }

        /// <summary>
        /// A zero-byte file counts as absent here, so its location is still offered by
        /// FilesToDownload.
        /// </summary>
        public static bool DryFileExists(string dryFilename)
        {
            return new[]
            {
                Path.Combine(Directories.DataDirectory, dryFilename),
                Path.Combine(Directories.CommonDryDataDirectory, dryFilename)
            }.Any(file => File.Exists(file) && new FileInfo(file).Length > 0);
        }
    }
}
