/*
 * Exposes MicroStation installation settings read from the local machine registry under one fixed
 * product key, with one value name per static field.
 */
using System;
using PELTELIN.CADD.Common;


namespace PELTELIN.CADD.Bentley.Connect
{
    public class ConnectEnvironment
    {
        /// <summary>
        /// Holds no instance state; every value lives in a static field.
        /// </summary>
        public ConnectEnvironment()
        {
        }

        /// <summary>
        /// These static initializers run once, when the class is first used. Each field then keeps
        /// the value read at that moment, and this class does not read the registry again.
        /// </summary>
        public static string ApplicationPath = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ApplicationPath");
        public static string ConfigurationPath = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ConfigurationPath");
        public static string ConfigurationRootPath = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ConfigurationRootPath");
        public static string InstallDir = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "InstallDir");
        public static string ProductName = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ProductName");
        public static string ProgramPath = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "ProgramPath");
        public static string Version = Utilities.ReadFromLocalMachineRegistry(@"SOFTWARE\Bentley\MicroStation\{39949BF5-7E21-4A7B-A640-6E7199B7D588}", "Version");
    }
}
