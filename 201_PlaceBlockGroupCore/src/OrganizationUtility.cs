/*
 * Looks up two folder paths for the workspace and organization settings. Each method tries a
 * process environment variable first and then a named value under one key in the local-machine
 * registry hive. When neither source has a value, the method returns an empty string, so callers
 * test for empty rather than null.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using System;
using Microsoft.Win32;

namespace PlaceBlockGroupCore
{
    class OrganizationUtility
    {
        /// <summary>
        /// An environment variable that is set is returned as is, with no check for whitespace. The
        /// `is string` test fails only when the variable is unset.
        /// </summary>
        public static string PELTELINWorkspacePath()
        {
            // First check environment variable.
            if (System.Environment.GetEnvironmentVariable("PELTELIN2026.C3D.LOCAL") is string environmentVariablePath)
            {
                return environmentVariablePath;
            }

            // Next check for Registry Key.
            RegistryKey rkey = Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN2026.C3D");
            if (rkey == null)
                return string.Empty;
            // `as string` turns a missing value, or one stored as a non-string registry type, into
            // null, and the next check maps that to empty.
            environmentVariablePath = rkey.GetValue("PELTELIN2026.C3D.LOCAL") as string;
            if (string.IsNullOrWhiteSpace(environmentVariablePath))
                return string.Empty;
            else
                return environmentVariablePath;
        }

        public static string PELTELINOrganization()
        {
            // First check environment variable.
            if (System.Environment.GetEnvironmentVariable("PELTELIN2026.C3D.PROJECTS") is string environmentVariablePath)
            {
                return environmentVariablePath;
            }

            // Next check for Registry Key.
            RegistryKey rkey = Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN2026.C3D");
            if (rkey == null)
                return string.Empty;

            environmentVariablePath = rkey.GetValue("PELTELIN2026.C3D.PROJECTS") as string;

            // This uses IsNullOrEmpty, so a whitespace-only registry value is returned here, while
            // the workspace path above turns the same value into empty.
            if (string.IsNullOrEmpty(environmentVariablePath))
                return string.Empty;
            else
                return environmentVariablePath;
        }
    }
}
