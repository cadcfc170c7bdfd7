/*
 * Reads MicroStation installation settings from one local machine registry subkey when the class's
 * static fields are first initialized, and exposes each as a public static string. Every field
 * goes through ReadFromLocalMachineRegistry, which yields an empty string whenever a value cannot
 * be read.
 */
using System;
using Microsoft.Win32;

namespace PELTELIN.Bentley.MicroStation.Connect.Environment
{
    /// <summary>
    /// PELTELIN Target Environment settings
    /// </summary>
    public class PELTELINEnvironment
    {
        public static string ApplicationPath = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}","ApplicationPath");
        public static string ConfigurationPath = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ConfigurationPath");
        public static string ConfigurationRootPath = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ConfigurationRootPath");
        public static string InstallDir = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "InstallDir");
        public static string ProductName = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ProductName");
        public static string ProgramPath = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ProgramPath");
        public static string Version = ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "Version");

        private static string ReadFromLocalMachineRegistry(string regPath, string keyName)
        {
            // Starting empty makes empty the result for a missing subkey, an unhandled value kind
            // or a failed read.
            string strUniSearchPath = "";
            try
            {
                RegistryKey rk = Registry.LocalMachine.OpenSubKey(regPath);

                if (rk != null)
                {
                    // GetValueKind throws for a value name that is not present, which the catch
                    // turns into an empty result; other kinds, such as ExpandString or
                    // MultiString, match no case and stay empty.
                    switch (rk.GetValueKind(keyName))
                    {
                        case RegistryValueKind.DWord:
                            // A DWord comes back boxed as an int, so a stored 1 becomes "1".
                            strUniSearchPath = ((int)rk.GetValue(keyName)).ToString();
                            break;
                        case RegistryValueKind.String:
                            strUniSearchPath = (string)rk.GetValue(keyName);
                            break;
                    }
                }
            }
            catch (System.Exception)
            {
                return strUniSearchPath;
            }
            return strUniSearchPath;
        }

    }
}
