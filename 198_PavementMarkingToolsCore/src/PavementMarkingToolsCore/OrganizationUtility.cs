/*
 * Resolves two settings strings, each taken first from a process environment variable and
 * otherwise from a named value under one local-machine registry key; if the key or the value is
 * missing, or the value is not a string, the result is an empty string.
 */
using Common.Utilities;
using Microsoft.Win32;
using System;

namespace PavementMarkingToolsCore
{
    class OrganizationUtility
    {
        public static string PELTELINWorkspacePath()
        {
            string variable = Environment.GetEnvironmentVariable("PELTELIN2026.C3D.LOCAL");
            // An environment variable that is set, even to an empty string, is returned without
            // consulting the registry.
            if (variable != null)
                return variable;
            RegistryKey subKey = Registry.LocalMachine.OpenSubKey("Software\\PELTELIN\\PELTELIN2026.C3D");
            if (subKey == null)
                return string.Empty;
            variable = subKey.GetValue("PELTELIN2026.C3D.LOCAL") as string;
            return string.IsNullOrWhiteSpace(variable) ? string.Empty : variable;
        }

        public static string PELTELINOrganization()
        {
            string variable = Environment.GetEnvironmentVariable("PELTELIN2026.C3D.PROJECTS");
            if (variable != null)
                return variable;
            RegistryKey subKey = Registry.LocalMachine.OpenSubKey("Software\\PELTELIN\\PELTELIN2026.C3D");
            if (subKey == null)
                return string.Empty;
            variable = subKey.GetValue("PELTELIN2026.C3D.PROJECTS") as string;
            // Only null or empty counts as absent here, so a whitespace-only registry value is
            // returned unchanged.
            return string.IsNullOrEmpty(variable) ? string.Empty : variable;
        }
    }
}
