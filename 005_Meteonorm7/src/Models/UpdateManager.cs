/*
 * Decides whether an update exists. It fetches the published update info, from the beta or the
 * regular feed depending on the BetaChannel application property, and compares its version with
 * the executing assembly's version.
 */
using System;
using System.Reflection;
using System.Windows;

namespace Meteonorm7.Models
{
    public class UpdateManager
    {
        /// <summary>
        /// Returns true only for a strictly newer version, but the out parameter is set to the
        /// fetched info in every case.
        /// </summary>
        public bool CheckForUpdate(out UpdateInfo currentVersion)
        {
            currentVersion = GetCurrentVersion();

            return currentVersion.Version > GetApplicationVersion();
        }

        public static UpdateInfo GetCurrentVersion()
        {
            // Properties["BetaChannel"] must hold a bool. A missing entry or another type makes
            // this cast throw.
            if (!(bool)Application.Current.Properties["BetaChannel"])
            {
                return WebserviceLayer.FetchCurrentUpdateInformation();
            }

            return WebserviceLayer.FetchCurrentBetaUpdateInformation();
        }

        public static Version GetApplicationVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version;
        }

        public static string GetApplicationVersionStringShort()
        {
            // ToString(3) keeps major.minor.build, so 7.3.2.1234 becomes "7.3.2".
            return Assembly.GetExecutingAssembly().GetName().Version.ToString(3);
        }
    }
}
