using System;
using Microsoft.Win32;

namespace Meteonorm7.Helpers.Misc
{
    public static class PC
    {
        /// <summary>
        /// Identifies this computer: the hash of the Windows installation's machine GUID,
        /// or of the machine name where that GUID cannot be read
        /// </summary>
        public static string ID()
        {
            string machine = null;
            try
            {
                using (var hive = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                using (var key = hive.OpenSubKey(@"SOFTWARE\Microsoft\Cryptography"))
                {
                    machine = key?.GetValue("MachineGuid") as string;
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return Strings.Hash(machine ?? Environment.MachineName).Substring(0, 32).ToUpperInvariant();
        }
    }
}
