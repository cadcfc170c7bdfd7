using Bentley.DgnPlatformNET;
using Microsoft.Win32;
using System;

namespace Common
{
    /// <summary>
    /// Tries to find the microstation organization root
    /// </summary>
    public static class OrganizationUtility
    {
        /// <summary>
        /// The CIVIL_ORGANIZATION_ROOT variable wins; if it is undefined or reading it throws, the
        /// environment and registry are used.
        /// </summary>
        public static string PELTELINOrganization()
        {
            var peltelinOrg = string.Empty;

            try
            {
                if (ConfigurationManager.IsVariableDefined("CIVIL_ORGANIZATION_ROOT"))
                {
                    peltelinOrg = ConfigurationManager.GetVariable("CIVIL_ORGANIZATION_ROOT");
                }
                else
                {
                    peltelinOrg = PELTELINOrganizationFromEnv();
                }
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);
                peltelinOrg = PELTELINOrganizationFromEnv();
            }
            return peltelinOrg;
        }

        /// <summary>
        /// Checks the environment variable first, then the HKLM key; empty text when neither gives
        /// a value.
        /// </summary>
        public static string PELTELINOrganizationFromEnv()
        {
            //There is a case where the msapi is not able to read the civil org root.
            // This method tries to read the environment and the registry as a backup

            string orgPelteLinRegistryKey = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024");

            // An environment variable set to empty text is still returned as is.
            if (orgPelteLinRegistryKey != null)
            {
                return orgPelteLinRegistryKey;
            }

            // The registry key is not disposed after reading.
            RegistryKey peltelinOrganizationRegistry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN_ORGANIZATION_2024");
            if (peltelinOrganizationRegistry == null)
            {
                return string.Empty;
            }

            // A value that is not a string comes back as null and is treated as missing.
            string PELTELIN_ORGANIZATION_2024 = peltelinOrganizationRegistry.GetValue("PELTELIN_ORGANIZATION_2024") as string;

            if (string.IsNullOrWhiteSpace(PELTELIN_ORGANIZATION_2024))
            {
                return string.Empty;
            }

            return PELTELIN_ORGANIZATION_2024;
        }
    }
}
