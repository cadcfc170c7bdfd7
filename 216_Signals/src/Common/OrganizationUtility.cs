/*
 * Finds the organization root path. The CIVIL_ORGANIZATION_ROOT configuration variable wins when
 * it is defined; otherwise an environment variable is tried, then a value under a local-machine
 * registry key. An empty string is returned when none of them gives a value. A failure while
 * reading the configuration is logged and falls through to the same environment and registry
 * lookup.
 */
using System;
using Bentley.DgnPlatformNET;
using Microsoft.Win32;

namespace Common
{
    /// <summary>
    /// Class to get PELTELIN Organization from
    /// </summary>
    public static class OrganizationUtility
    {
        public static string PELTELINOrganization()
        {
            var organizationPath = string.Empty;
            try
            {
                if (ConfigurationManager.IsVariableDefined("CIVIL_ORGANIZATION_ROOT"))
                {
                    organizationPath = ConfigurationManager.GetVariable("CIVIL_ORGANIZATION_ROOT");
                    return organizationPath;
                }

                organizationPath = PELTELINOrganizationFromEnv();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);

                organizationPath = PELTELINOrganizationFromEnv();
            }
            return organizationPath;
        }

        public static string PELTELINOrganizationFromEnv()
        {
            var organization = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2024");
            // A set environment variable is returned as is and the registry is not read.
            if (organization != null) return organization;
            var localKey = Registry.LocalMachine;
            var rs = localKey.OpenSubKey(@"Software\PELTELIN\PELTELIN_ORGANIZATION_2024");
            // A missing registry key and a blank or non-string value both give an empty string
            // rather than null.
            if (rs == null) return string.Empty;
            return string.IsNullOrWhiteSpace(organization = rs.GetValue("PELTELIN_ORGANIZATION_2024") as string) ? string.Empty : organization;
        }
    }
}
