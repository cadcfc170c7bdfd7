/*
 * Finds the workspace folder. The environment variable is used whenever it is defined. Otherwise
 * the value of the same name under a LocalMachine software key is used. An empty string is
 * returned when the key or its value is missing or empty.
 */
using Microsoft.Win32;
using System;

namespace PlaceBlockGroup
{
    internal class OrganizationUtility
    {
        public static string PELTELINWorkspacePath()
        {
            //Get the PELTELIN Workspace
            string wsPath = Environment.GetEnvironmentVariable("PELTELIN2024.C3D.LOCAL");

            // A variable that is defined but empty is still returned as it is; the registry is
            // never consulted.
            if (wsPath != null)
            {
                return wsPath;
            }

            RegistryKey localKey;

            localKey = Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN2024.C3D"); ;

            if (localKey == null)
            {
                return string.Empty;
            }

            wsPath = localKey.GetValue("PELTELIN2024.C3D.LOCAL") as string;

            if (string.IsNullOrEmpty(wsPath))
            {
                return string.Empty;
            }

            return wsPath;
        }
    }
}
