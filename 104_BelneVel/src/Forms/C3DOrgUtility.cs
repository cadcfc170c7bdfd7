using Microsoft.Win32;

using System;


namespace BelneVel.Forms
{
    public static class C3DOrgUtility
    {
        /// <summary>
        /// The organization is looked up in this order: the versioned environment variable, the
        /// plain one, the PELTELIN_CONNECT registry key, then the versioned key. Once a registry
        /// key exists, its value is returned even when it is missing, and that value may be null.
        /// </summary>
        public static string FDOTORDOrganizationForC3D()
        {
            string d = string.Empty;
            d = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_10.10");
            if (!string.IsNullOrEmpty(d))
            {
                return d;
            }

            d = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION");

            if (!string.IsNullOrEmpty(d))
            {
                return d;
            }

            RegistryKey registryKey = Registry.LocalMachine.OpenSubKey("Software\\PELTELIN\\PELTELIN_CONNECT");
            if (registryKey != null)
                return registryKey.GetValue("PELTELIN_ORGANIZATION") as string;
            // when no key then check the PELTELIN_CONNECT_10.10
            registryKey = Registry.LocalMachine.OpenSubKey("Software\\PELTELIN\\PELTELIN_CONNECT_10.10");
            if (registryKey != null)
                return registryKey.GetValue("PELTELIN_ORGANIZATION") as string;

            return string.Empty;
        }
    }
}
