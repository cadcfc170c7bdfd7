/*
 * Resolves a local folder setting. The process environment variable PELTELIN2026.C3D.LOCAL is
 * checked first. Only when that variable is absent does the code read the value of the same name
 * under a key in HKEY_LOCAL_MACHINE, and it returns an empty string when the key or the value is
 * missing. Both methods use this order.
 */
using System;
using Microsoft.Win32;

namespace Common
{
    class OrganizationUtility
    {
        public static string PELTELINWorkspacePath()
        {
            string localFolder = Environment.GetEnvironmentVariable("PELTELIN2026.C3D.LOCAL");
            // A variable that is set but empty still wins here, because only null falls through to
            // the registry.
            if (localFolder != null)
                return localFolder;

            var ldmKey = Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN2026.C3D");
            if (ldmKey == null)
                return string.Empty;
            localFolder = ldmKey.GetValue("PELTELIN2026.C3D.LOCAL") as string;
            // A value made only of whitespace, such as "  ", counts as missing and gives an empty
            // string.
            if (string.IsNullOrWhiteSpace(localFolder))
                return string.Empty;
            return localFolder;
        }
        /// <summary>
        /// Same lookup as PELTELINWorkspacePath, except that only null or empty is rejected, so a
        /// whitespace registry value is returned as is.
        /// </summary>
        public static string PELTELINOrganization()
        {
            string localFolder = Environment.GetEnvironmentVariable("PELTELIN2026.C3D.LOCAL");
            if (localFolder != null)
                return localFolder;

            var ldmKey = Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN2026.C3D");
            if (ldmKey == null)
                return string.Empty;
            localFolder = ldmKey.GetValue("PELTELIN2026.C3D.LOCAL") as string;
            if (string.IsNullOrEmpty(localFolder))
                return string.Empty;
            return localFolder;
        }
    }

}
