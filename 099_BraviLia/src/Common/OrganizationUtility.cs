/*
 * Finds the organization folder setting. The process environment variable wins, then a same-named
 * value under a local-machine registry key, and an empty string is returned when neither is set.
 * PayItemDBUtility combines the result with relative paths to find default databases.
 */
using Bentley.MstnPlatformNET.InteropServices;
using Microsoft.Win32;
using System;

namespace Common
{
    public static class OrganizationUtility
    {
        /// <summary>
        /// Returns PELTELIN_ORGANIZATION_10.12 String
        /// </summary>
        /// <returns></returns>
        public static string PELTELINOrganization()
        {
            // An environment variable set to an empty string is returned as is, since only null
            // falls through to the registry.
            string org = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_10.12");
            if (org != null)
            {
                return org;
            }

            RegistryKey key = Registry.LocalMachine.OpenSubKey("Software\\PELTELIN\\PELTELIN_ORGANIZATION_10.12");
            if (key == null)
            {
                return string.Empty;
            }

            org = key.GetValue("PELTELIN_ORGANIZATION_10.12") as string;
            // A missing or non-string registry value also yields an empty string rather than null.
            if (string.IsNullOrEmpty(org))
            {
                return string.Empty;
            }

            return org;
        }

    }
}
