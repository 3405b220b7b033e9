/*
 * Loads a License from the common data directory on construction, keeps it as CurrentLicense, and
 * answers permission questions from its type and options. LicenseIsValid compares the license's
 * Signature with the exact text of the signature file and then decides by license type. Several of
 * its failure paths set CurrentLicense to null, so calls made after it (HasOption, IsInDemoMode,
 * IsAllowedToSaveOutputData) give demo-mode answers. SaveLicense either persists a new license
 * through LicenseImporter or deletes both files.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models.Importers;

namespace Meteonorm7.Models
{
    public class LicenseManager
    {
        private readonly string _licenseFile;
        private readonly string _signatureFile;
        private const string LicenseFileName = "license.xml";
        private const string SignatureFileName = "signature.txt";

        public License CurrentLicense { get; private set; }
        /// <summary>
        /// City location ids for which IsAllowedToSaveOutputDataForLocation allows saving even when
        /// the license does not. They are matched as exact strings against Location.id.
        /// </summary>
        private readonly List<string> _alwaysAllowedIDs = new List<string> { "1524", "2460", "1288", "400", "2182" };

        public LicenseManager()
        {
            _licenseFile = Path.Combine(Directories.CommonDataDirectory, LicenseFileName);
            _signatureFile = Path.Combine(Directories.CommonDataDirectory, SignatureFileName);

            CurrentLicense = LicenseImporter.ReadLicenseFromDisk(_licenseFile);
        }

        public void SaveLicense(License newLicense)
        {
            CurrentLicense = newLicense;

            // A null license clears the state: both files are deleted, and any delete error is
            // logged and swallowed, so CurrentLicense stays null either way.
            if (newLicense == null)
            {
                try {
                    File.Delete(_licenseFile);
                    File.Delete(_signatureFile);
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                }

                return;
            }

            LicenseImporter.SaveLicenceToDisk(CurrentLicense, _licenseFile, _signatureFile);
        }

        public bool LicenseIsValid()
        {
            LicenseErrorCodes lc;
            // Convenience overload that throws away the status code.
            return LicenseIsValid(out lc);
        }

        /// <summary>
        /// Checks run in a fixed order: a missing license returns MissingSerial without touching
        /// the disk, then a signature file read error and then a signature mismatch both return
        /// UnknownError, and only then is the type checked. The comparison is exact, so for example
        /// a trailing newline in the file counts as a mismatch.
        /// </summary>
        public bool LicenseIsValid(out LicenseErrorCodes status)
        {
            if (CurrentLicense == null)
            {
                Logger.Information(string.Format("No valid license found, running in demo mode."));
                status = LicenseErrorCodes.MissingSerial;
                return false;
            }

            string signatureString;
            try
            {
                signatureString = File.ReadAllText(_signatureFile);
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                CurrentLicense = null;
                status = LicenseErrorCodes.UnknownError;
                Logger.Information(string.Format("Signature reading failed."));
                return false;
            }

            if (CurrentLicense.Signature != signatureString)
            {
                CurrentLicense = null;
                status = LicenseErrorCodes.UnknownError;
                Logger.Information(string.Format("License validation failed."));
                return false;
            }

            switch (CurrentLicense.Type)
            {
                case LicenseType.Demo:
                    // A Demo license is reported as invalid, but unlike the other failures it is
                    // kept in CurrentLicense.
                    status = LicenseErrorCodes.MissingSerial;
                    Logger.Information(string.Format("Demo license found, running in demo mode."));
                    return false;
                case LicenseType.Full:
                case LicenseType.Horicatcher:
                    status = LicenseErrorCodes.Ok;
                    Logger.Information(string.Format("Valid license found."));
                    return true;
                case LicenseType.Tutorial:
                    // Uses local time and is inclusive: the exact ExpirationDate instant still
                    // counts as valid.
                    if (DateTime.Now <= CurrentLicense.ExpirationDate)
                    {
                        status = LicenseErrorCodes.Ok;
                        Logger.Information(string.Format("Valid tutorial license found."));
                        return true;
                    }
                    CurrentLicense = null;
                    status = LicenseErrorCodes.LicenseExpired;
                    Logger.Information(string.Format("Tutorial license expired."));
                    return false;
                // Any other enum value clears the license.
                default:
                    CurrentLicense = null;
                    status = LicenseErrorCodes.UnknownError;
                    Logger.Information(string.Format("Licensing error."));
                    return false;
            }
        }

        public bool HasOption(LicenseOptions option)
        {
            return CurrentLicense != null && CurrentLicense.HasOption(option);
        }

        /// <summary>
        /// Only Full and Tutorial may save output. Horicatcher passes LicenseIsValid but still gets
        /// false here.
        /// </summary>
        public bool IsAllowedToSaveOutputData()
        {
            if (CurrentLicense == null)
            {
                return false;
            }

            switch (CurrentLicense.Type)
            {
                case LicenseType.Full: return true;
                case LicenseType.Tutorial: return true;
                default: return false;
            }
        }

        public bool IsAllowedToSaveOutputDataForLocation(Location l)
        {
            if (IsAllowedToSaveOutputData())
            {
                return true;
            }
            // l is only dereferenced when the license check fails, so a null l throws only in that
            // case.
            return l.type == meteonorm7DllAccess.LocationTypes.City && _alwaysAllowedIDs.Contains(l.id);
        }

        public bool IsInDemoMode()
        {
            return CurrentLicense == null || CurrentLicense.Type == LicenseType.Demo;
        }

        public int GetMaximumNumberOfLocationsFromOption()
        {
            // Without the SelratorInternal option the limit comes from settings. With it, the
            // fixed 1000000 acts as an effectively unlimited cap.
            if (CurrentLicense == null || !CurrentLicense.HasOption(LicenseOptions.SelratorInternal))
            {
                return Properties.Settings.Default.locationsSelectionLimit;
            }
            return 1000000;
        }

        public bool IsAllowedToUseWebservices()
        {
            if (IsInDemoMode())
            {
                //Demo mode, check whether the demoModeWebservicesDayLimit is used up
                return Properties.Settings.Default.firstLaunch.AddDays(Properties.Settings.Default.demoModeWebservicesDayLimit) >= DateTime.Now;
            }

            //In normal mode, you can always use webservices
            return true;
        }
    }

    public class License
    {
        public License()
        {
            // PCident is filled when the object is created. A later property assignment, such as
            // one made by an importer, replaces it.
            PCident = PC.ID();
        }

        public LicenseType Type { get; set; }
        public string Name { get; set; }
        public string PreName { get; set; }
        public string Email { get; set; }
        public string Serial { get; set; }
        public string PCident { get; set; }
        public string ClientId { get; set; }
        public List<LicenseOptions> Options { get; set; }
        public DateTime RegistrationDate { get; set; }
        public DateTime ExpirationDate { get; set; }
        public string Channel { get; set; }

        public string RawLicenseString { get; set; }
        public string Signature { get; set; }

        /// <summary>
        /// Gives "-" in place of a null ClientId.
        /// </summary>
        public string ClientIdAsString { get { return ClientId ?? "-"; } }

        public bool HasOption(LicenseOptions option)
        {
            // A null Options list means no options rather than an exception.
            return Options != null && Options.Contains(option);
        }
    }
}
