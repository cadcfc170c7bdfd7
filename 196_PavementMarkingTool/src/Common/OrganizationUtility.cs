/*
 * Finds the workspace folder by checking an environment variable first and then a same-named value
 * under a local-machine registry key. It returns an empty string when neither gives a value.
 */
using System;
using Microsoft.Win32;

namespace Common
{
    class OrganizationUtility
    {
        public static string PELTELINWorkspacePath()
        {
            // Only null falls through to the registry, so an environment variable set to an empty
            // string is returned as is.
            string workspacePath = System.Environment.GetEnvironmentVariable("PELTELIN2024.C3D.LOCAL");

            if (workspacePath != null)
            {
                return workspacePath;
            }

            RegistryKey rkey = Registry.LocalMachine.OpenSubKey(@"Software\PELTELIN\PELTELIN2024.C3D");
            if (rkey == null)
            {
                return string.Empty;
            }

            workspacePath = rkey.GetValue("PELTELIN2024.C3D.LOCAL") as string;
            if (string.IsNullOrEmpty(workspacePath))
            {
                return string.Empty;
            }

            return workspacePath;
        }
    }
}
