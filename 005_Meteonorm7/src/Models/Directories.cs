/*
 * Resolves the program's folders and files. The per-user folder is under the roaming application
 * data folder and the common folder is under the machine-wide application data folder, both named
 * by the userConfigurationPath setting; there are also the application folder with its data and
 * Resources subfolders and a folder under the system temp path. Every path property is recomputed
 * on each read from the current settings. The preparation methods create missing folders, copy the
 * monthly values database from the data folder when the user has none, grant write access on the
 * common folders, empty the temp folder and delete obsolete files, logging most errors and
 * carrying on. Other methods reserve uniquely named temp files, make timestamped backups and
 * delete an oversized exceptions log.
 */
using System;
using System.IO;
using System.Linq;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Properties;

namespace Meteonorm7.Models
{
    /// <summary>
    /// Helper functions to locate the program's directories and files
    /// </summary>
    public static class Directories
    {
        #region Directory and file name constants

        /// <summary>
        /// Needed files that must be copied to the user directory
        /// </summary>
        static readonly string[] UserFiles = new[]
                                                  {
                                                      MonthlyValuesDatabaseFilename
                                                  };

        /// <summary>
        /// Old files that were copied to the user's directory by installer, should be removed
        /// </summary>
        static readonly string[] SuperfluousUserFiles = new[]
                                                            {
                                                                "mnlg2005.mdb",
                                                                "dat2010pw.mdb",
                                                                "distributions.mdb",
                                                                "stn2010.mdb",
                                                                "stnuser2010.mdb",
                                                                "version.txt"
                                                            };

        /// <summary>
        /// These names are only meaningful once joined to UserDirectory or another base folder by
        /// the properties below.
        /// </summary>
        const string HoricatcherConfigFileName = "horicatcher.conf";
        const string CustomFormatDirectoryName = "CustomFormats";
        const string MonthlyValuesDirectoryName = "MonthlyValues";
        const string HourlyValuesDirectoryName = "HourlyValues";
        const string HoricatcherImagesDirectoryName = "horicatcher_images";
        /// <summary>
        /// A single folder under the system temp path, reused across runs and emptied of files by
        /// PrepareUserAndCommenDataDirectory.
        /// </summary>
        const string TemporaryDirectoryName = "meteonorm7temporaryFiles";
        const string BackupDirectoryName = "Backups";
        /// <summary>
        /// This name is also the only entry in UserFiles, so it is copied from DataDirectory into
        /// UserDirectory when missing there.
        /// </summary>
        public const string MonthlyValuesDatabaseFilename = "stnuser2013.sqlite";
        const string Asc2SimuExeFilename = "ASC2SIMU.EXE";
        const string ExceptionsLogFilename = "exceptions.log";
        #endregion

        /// <summary>
        /// Recomputed on every read, so a change to the userConfigurationPath setting moves every
        /// path built from it.
        /// </summary>
        public static string UserDirectory
        {
            get
            {
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Settings.Default.userConfigurationPath);
            }
        }

        /// <summary>
        /// The machine-wide counterpart of UserDirectory, built from the same setting.
        /// </summary>
        public static string CommonDataDirectory
        {
            get
            {
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), Settings.Default.userConfigurationPath);
            }
        }

        public static string CustomFormatsDirectory
        {
            get
            {
                return Path.Combine(UserDirectory, CustomFormatDirectoryName);
            }
        }

        public static string MonthlyValuesDirectory
        {
            get
            {
                return Path.Combine(UserDirectory, MonthlyValuesDirectoryName);
            }
        }

        public static string HourlyValuesDirectory
        {
            get
            {
                return Path.Combine(UserDirectory, HourlyValuesDirectoryName);
            }
        }

        public static string HoricatcherImagesDirectory
        {
            get
            {
                return Path.Combine(UserDirectory, HoricatcherImagesDirectoryName);
            }
        }
        
        /// <summary>
        /// The source folder for the files listed in UserFiles.
        /// </summary>
        public static string DataDirectory
        {
            get
            {
                return Path.Combine(ApplicationDirectory, "data");
            }
        }

        public static string CommonDryDataDirectory
        {
            get
            {
                return Path.Combine(CommonDataDirectory, "dry");
            }
        }

        /// <summary>
        /// Returned exactly as stored in settings, without being joined to any base folder.
        /// </summary>
        public static string OutputDirectory
        {
            get
            {
                return Settings.Default.defaultOutputDirectory;
            }
        }

        public static string TempDirectory
        {
            get
            {
                return Path.Combine(Path.GetTempPath(), TemporaryDirectoryName);
            }
        }

        public static string BackupDirectory
        {
            get
            {
                return Path.Combine(UserDirectory, BackupDirectoryName);
            }
        }

        public static string ApplicationDirectory
        {
            get
            {
                // BaseDirectory usually ends with a separator, which Path.Combine accepts without
                // doubling it.
                return AppDomain.CurrentDomain.BaseDirectory;
            }
        }

        public static string HoricatcherConfigFile
        {
            get
            {
                return Path.Combine(UserDirectory, HoricatcherConfigFileName);
            }
        }

        public static string Asc2SimuBinary
        {
            get
            {
                return Path.Combine(ApplicationDirectory, "Resources", "Bin", Asc2SimuExeFilename);
            }
        }

        public static string ExceptionsLog
        {
            get
            {
                return Path.Combine(UserDirectory, ExceptionsLogFilename);
            }
        }

        /// <summary>
        /// Returns the full path of a resource with the given filename
        /// </summary>
        /// <param name="resource"></param>
        /// <returns></returns>
        public static string Resource(string resource)
        {
            return Path.Combine(ApplicationDirectory, "Resources", resource);
        }

        /// <summary>
        /// Path of a data binary file
        /// </summary>
        /// <param name="dataFile"></param>
        /// <returns></returns>
        public static string DataFile(string dataFile)
        {
            return Path.Combine(DataDirectory, dataFile);
        }

        /// <summary>
        /// Path a user data file
        /// </summary>
        /// <param name="userFile"></param>
        /// <returns></returns>
        public static string UserFile(string userFile)
        {
            return Path.Combine(UserDirectory, userFile);
        }

        /// <summary>
        /// Creates the user folder is it does not exist yet
        /// </summary>
        public static void CreateUserDirectory()
        {
            // CreateDirectory also creates any missing parent folders; failures here are not
            // caught and reach the caller.
            if (!System.IO.Directory.Exists(UserDirectory))
            {
                System.IO.Directory.CreateDirectory(UserDirectory);
            }

            // Add dry directories
            foreach (var dry in new[] {CommonDataDirectory, CommonDryDataDirectory})
            {
                if (!System.IO.Directory.Exists(dry))
                {
                    System.IO.Directory.CreateDirectory(dry);
                }
                // Only the permission change is guarded: a failure, for example from lacking
                // rights on the machine-wide folder, is logged and the loop continues.
                try
                {
                    Files.MakeDirectoryWritableForEveryone(dry);
                }
                catch (Exception exception)
                {
                    Logger.Exception(exception);
                }
            }
        }

        /// <summary>
        /// Makes sure that user files are in the correct folder, temp files cleaned
        /// </summary>
        public static void PrepareUserAndCommenDataDirectory()
        {
            // Copy user data files to the user directory
            foreach (var userFile in UserFiles)
            {
                // The copy happens only when the target is missing, so an existing user database
                // is never overwritten. A missing source file in DataDirectory makes File.Copy
                // throw, and that is not caught here.
                var targetFilename = Path.Combine(UserDirectory, userFile);
                if (!System.IO.File.Exists(targetFilename))
                {
                    System.IO.File.Copy(Path.Combine(DataDirectory, userFile), targetFilename);
                }
            }

            // Create missing directories
            foreach (var dir in new[] { CustomFormatsDirectory, MonthlyValuesDirectory, HourlyValuesDirectory, HoricatcherImagesDirectory, CommonDataDirectory, CommonDryDataDirectory }.Where(dir => !System.IO.Directory.Exists(dir)))
            {
                // Only folders that do not yet exist are created here, because the Where filter
                // skips the rest.
                System.IO.Directory.CreateDirectory(dir);
            }

            // As in CreateUserDirectory, a failure to grant write access is logged and does not
            // stop preparation.
            foreach (var dir in new[] { CommonDataDirectory, CommonDryDataDirectory })
            {
                try
                {
                    Files.MakeDirectoryWritableForEveryone(dir);
                }
                catch (Exception exception)
                {
                    Logger.Exception(exception);
                }
            }

            // Remove all temp files
            if (System.IO.Directory.Exists(TempDirectory))
            {
                var tempDir = new DirectoryInfo(TempDirectory);
                // GetFiles lists only top-level files, so subfolders under the temp folder are
                // left in place. A file that cannot be deleted, for example because it is open
                // elsewhere, is logged and skipped.
                foreach (var tempFile in tempDir.GetFiles())
                {
                    try
                    {
                        tempFile.Delete();
                    }
                    catch (Exception exception)
                    {
                        Logger.Exception(exception);
                    }
                }
            }
            else
            {
                System.IO.Directory.CreateDirectory(TempDirectory);
            }

            // Try to delete superfluous files, do not worry too much if not successfull
            foreach (var superfluousFile in SuperfluousUserFiles)
            {
                // Deletion is limited to these fixed names inside UserDirectory.
                var fullName = Path.Combine(UserDirectory, superfluousFile);
                if (System.IO.File.Exists(fullName))
                {
                    try
                    {
                        System.IO.File.Delete(fullName);
                    }
                    catch (Exception exception)
                    {
                        Logger.Exception(exception);
                    }
                }
            }
        }

        /// <summary>
        /// Convert the path name to a URL for navigation
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        public static string GetFileURL(string fileName)
        {
            return new Uri(fileName, UriKind.Absolute).AbsoluteUri;
        }

        /// <summary>
        /// Makes a backup of the file passed as an argument
        /// </summary>
        /// <param name="filename"></param>
        public static void Backup(string filename)
        {
            // A missing source is only logged here; the later File.Copy then throws, and that is
            // caught and logged, so a missing source leads to two log entries and no backup.
            if (!System.IO.File.Exists(filename))
            {
                Logger.Information(string.Format("Trying to back up a file which doesn't exist: {0}", filename));
            }
            if (!System.IO.Directory.Exists(BackupDirectory))
            {
                System.IO.Directory.CreateDirectory(BackupDirectory);
            }

            try
            {
                // The name is the time in yyyy-MM-dd HHmmss form, a space, then the original file
                // name. Two backups of the same file within one second give the same name, and
                // File.Copy without overwrite then throws, which is caught and logged below.
                var targetFilename = Path.Combine(BackupDirectory, string.Format("{0} {1}", DateTime.Now.ToString("yyyy-MM-dd HHmmss"), Path.GetFileName(filename)));
                System.IO.File.Copy(filename, targetFilename);
                Logger.Information(string.Format("Backup created for file {0}", filename));
            }
            catch (Exception exception)
            {
                Logger.Exception(exception);
            }
        }

        /// <summary>
        /// Return a temporary filename inside of the program's temporary directory
        /// </summary>
        /// <returns></returns>
        public static string GetTemporaryFilename(string extension = ".data")
        {
            string filename;
            // CreateDirectory does nothing if the folder already exists, so the folder is assured
            // on every call.
            System.IO.Directory.CreateDirectory(TempDirectory);
            // Each pass tries a new GUID name, skips it if the file exists, and creates an empty
            // file to reserve it. The loop ends once that file is seen on disk, and a creation
            // error is logged and rethrown to the caller.
            while (true)
            {
                filename = Path.Combine(TempDirectory, Guid.NewGuid() + extension);
                if (System.IO.File.Exists(filename)) continue;
                try
                {
                    // Dispose closes the handle at once so the caller can open the reserved file
                    // itself.
                    System.IO.File.Create(filename).Dispose();
                }
                catch (Exception exception)
                {
                    Logger.Exception(exception);
                    throw;
                }
                if (System.IO.File.Exists(filename)) break;
            }
            return filename;
        }

        /// <summary>
        /// Writes the contents to a temporary file, returns the path to the temporary file.
        /// </summary>
        /// <param name="contents"></param>
        /// <param name="extension"></param>
        /// <returns></returns>
        public static string SaveStringToTemporaryFile(string contents, string extension = ".data")
        {
            // WriteAllText replaces the empty reserved file and writes UTF-8 without a byte order
            // mark.
            var path = Directories.GetTemporaryFilename(extension);
            System.IO.File.WriteAllText(path, contents);
            return path;
        }

        /// <summary>
        /// Delete the Exceptions log if above a given size
        /// </summary>
        public static void CheckExceptionsLogFileSize()
        {
            var logFile = new FileInfo(ExceptionsLog);
            // 1024 × 1024 = 1,048,576 bytes; a larger log is deleted whole rather than trimmed.
            if (logFile.Exists && logFile.Length > 1024 * 1024)
            {
                try
                {
                    System.IO.File.Delete(ExceptionsLog);
                }
                catch
                {
                    //no logging!
                }
            }
        }
    }
}
