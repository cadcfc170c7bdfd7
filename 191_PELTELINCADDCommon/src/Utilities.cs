using System;
using System.IO;
using System.Security.Cryptography;
using Microsoft.Win32;

namespace PELTELIN.CADD.Common
{
    /// <summary>
    /// Registry, log-file and hashing helpers shared by the PELTELIN CADD parts.
    /// </summary>
    public static class Utilities
    {
        /// <summary>
        /// Reads a value under HKEY_LOCAL_MACHINE; an absent key or value reads as an empty string.
        /// </summary>
        public static string ReadFromLocalMachineRegistry(string keyPath, string valueName)
        {
            return ReadRegistryValue(Registry.LocalMachine, keyPath, valueName);
        }

        /// <summary>
        /// Reads a value under HKEY_CURRENT_USER; an absent key or value reads as an empty string.
        /// </summary>
        public static string ReadFromUserRegistry(string keyPath, string valueName)
        {
            return ReadRegistryValue(Registry.CurrentUser, keyPath, valueName);
        }

        /// <summary>
        /// Writes a string value under HKEY_CURRENT_USER, creating the key where it is absent.
        /// </summary>
        public static void WriteToUserRegistry(string keyPath, string valueName, string value)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(keyPath))
            {
                key.SetValue(valueName, value ?? string.Empty);
            }
        }

        private static string ReadRegistryValue(RegistryKey root, string keyPath, string valueName)
        {
            using (RegistryKey key = root.OpenSubKey(keyPath))
            {
                object value = key?.GetValue(valueName);
                return value == null ? string.Empty : value.ToString();
            }
        }

        /// <summary>
        /// Appends a time-stamped message (and the exception, when one is given) to the log file,
        /// creating the file and its folder where they are absent.
        /// </summary>
        public static void WriteToLogFile(string logFilePath, string message, Exception ex = null)
        {
            string folder = Path.GetDirectoryName(logFilePath);
            if (!string.IsNullOrEmpty(folder))
                Directory.CreateDirectory(folder);

            using (StreamWriter sw = new StreamWriter(logFilePath, true))
            {
                sw.WriteLine(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + message);
                if (ex != null)
                    sw.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// The sheet components (sheet-set subsets) a project's sheets are filed under, with the reference ids their
        /// plot file names begin with.
        /// </summary>
        public static ComponentsXMLData GetDefaultSheetComponents()
        {
            string[,] components =
            {
                { "0", "Primary Component" }, { "1", "Roadway Plans" }, { "2", "Signing and Pavement Marking Plans" },
                { "3", "Signalization Plans" }, { "4", "Intelligent Transportation System (ITS) Plans" }, { "5", "Lighting Plans" },
                { "6", "Landscape Plans" }, { "7", "Architectural Plans" }, { "8", "Structures Plans" },
                { "9", "Utility Joint Participation Agreement Plans" }, { "10", "Right of Way Maps" }, { "99", "Unknown" },
            };
            ComponentsXMLData data = new ComponentsXMLData();
            for (int i = 0; i < components.GetLength(0); i++)
                data.ComponentsList.Add(new ComponentsXMLData.ComponentData { ReferrenceId = components[i, 0], ComponentName = components[i, 1], DefaultPrefix = "" });
            return data;
        }

        /// <summary>
        /// A project folder holds, in its _meta_info folder, projectId.xml and manifest.xml, or a
        /// ProjectProperties*.xml file.
        /// </summary>
        public static bool IsValidProjectStructure(string projectRoot)
        {
            string metaInfo = Path.Combine(projectRoot, "_meta_info");
            if (!Directory.Exists(metaInfo))
                return false;
            if (File.Exists(Path.Combine(metaInfo, "projectId.xml")) && File.Exists(Path.Combine(metaInfo, "manifest.xml")))
                return true;
            return Directory.GetFiles(metaInfo, "ProjectProperties*.xml").Length > 0;
        }

        /// <summary>
        /// SHA-1 of the file's bytes, as upper-case hex pairs joined by dashes.
        /// </summary>
        public static string GetFormattedSHA1HashCode(string filePath)
        {
            using (FileStream fs = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (SHA1 sha1 = SHA1.Create())
            {
                return BitConverter.ToString(sha1.ComputeHash(fs));
            }
        }
    }
}
