/*
 * Collects machine, user, operating system and runtime details from Environment and either exposes
 * them as read-only properties or prints a broader live report to the console. The readonly fields
 * are filled once, when an instance is constructed, so each property returns that snapshot even
 * if, for example, the current directory changes later. WriteSystemInfoToConsole does not use the
 * snapshot: it queries Environment again for every line and also lists the command-line arguments,
 * all environment variables and the logical drives.
 */
using System;
using System.Linq;

namespace PELTELIN.CADD.Common
{
    /// <summary>
    /// Show some useful application/environment info
    /// </summary>
    public class SystemInfoUtilities
    {
        private readonly string userDomainName = Environment.UserDomainName;
        private readonly string userName = Environment.UserName;
        private readonly string machineName = Environment.MachineName;
        /// <summary>
        /// IntPtr.Size is the pointer size of the running process: 4 bytes selects the 32-bit text,
        /// and any other size selects the 64-bit text.
        /// </summary>
        private readonly string systemType = IntPtr.Size == 4 ? "32-bit Operating System" : "64-bit Operating System";
        /// <summary>
        /// Environment.WorkingSet is the physical memory mapped to this process, in bytes, read at
        /// construction.
        /// </summary>
        private readonly long physicalMemory = Environment.WorkingSet;
        private readonly int processorCount = Environment.ProcessorCount;
        private readonly string systemDirectory = Environment.SystemDirectory;
        private readonly string workingDirectory = Environment.CurrentDirectory;
        private readonly string osPlatform = Environment.OSVersion.Platform.ToString();
        private readonly string osServicePack = Environment.OSVersion.ServicePack.ToString();
        private readonly string osVersion = Environment.OSVersion.Version.ToString();
        private readonly string osVersionStr = Environment.OSVersion.VersionString.ToString();
        /// <summary>
        /// The CLR numbers come from Environment.Version; MajorRevision and MinorRevision are the
        /// high and low 16 bits of its Revision.
        /// </summary>
        private readonly int clrBuildNum = Environment.Version.Build;
        private readonly int clrMajorVersionNum = Environment.Version.Major;
        private readonly int clrMinorVersionNum = Environment.Version.Minor;
        private readonly int clrRevisionNum = Environment.Version.Revision;
        private readonly int clrMajorRevisionNum = Environment.Version.MajorRevision;
        private readonly int clrMinorRevisionNum = Environment.Version.MinorRevision;

        public string MachineName
        {
            get { return machineName; }
        }

        public string SystemType
        {
            get { return systemType; }
        }

        public long PhysicalMemory
        {
            get { return physicalMemory; }
        }

        public int ProcessorCount
        {
            get { return processorCount; }
        }

        public string SystemDirectory
        {
            get { return systemDirectory; }
        }

        public string WorkingDirectory
        {
            get { return workingDirectory; }
        }

        public string OsPlatform
        {
            get { return osPlatform; }
        }

        public string OsServicePack
        {
            get { return osServicePack; }
        }

        public string OsVersion
        {
            get { return osVersion; }
        }

        public string OsVersionStr
        {
            get { return osVersionStr; }
        }

        public int ClrBuildNum
        {
            get { return clrBuildNum; }
        }

        public int ClrMajorVersionNum
        {
            get { return clrMajorVersionNum; }
        }

        public int ClrMajorRevisionNum
        {
            get { return clrMajorRevisionNum; }
        }

        public int ClrMinorVersionNum
        {
            get { return clrMinorVersionNum; }
        }

        public int ClrMinorRevisionNum
        {
            get { return clrMinorRevisionNum; }
        }

        public int ClrRevisionNum
        {
            get { return clrRevisionNum; }
        }

        public string UserDomainName
        {
            get { return userDomainName; }
        }

        public string UserName
        {
            get { return userName; }
        }

        public void WriteSystemInfoToConsole()
        {
            string newline = Environment.NewLine;

            Console.WriteLine();
            Console.WriteLine("-- Environment members --");

            // The CommandLine property, with GetCommandLineArgs for comparison. 
            Console.WriteLine("CommandLine: {0}", Environment.CommandLine);
            // GetCommandLineArgs puts the program name first and then each argument; they are
            // joined with commas onto one line.
            string[] args = Environment.GetCommandLineArgs();
            Console.WriteLine("GetCommandLineArgs: {0}", String.Join(", ", args));

            Console.WriteLine("CurrentDirectory: {0}", Environment.CurrentDirectory );

            Console.WriteLine("ExitCode: {0}", Environment.ExitCode);

            Console.WriteLine("HasShutdownStarted: {0}", Environment.HasShutdownStarted);

            Console.WriteLine("MachineName: {0}", Environment.MachineName);

            // {0} is repeated, so the newline text is inserted three times to show three indented
            // lines.
            Console.WriteLine("NewLine: {0}  first line{0}  second line{0}  third line", Environment.NewLine);

            Console.WriteLine("OSVersion: {0}", Environment.OSVersion.ToString());

            // The stack trace is taken here, so it includes this method and its callers.
            string st = Environment.StackTrace;
            Console.WriteLine("StackTrace: '{0}'", st);

            Console.WriteLine("SystemDirectory: {0}", Environment.SystemDirectory);

            // TickCount is the milliseconds since system start, held in an int, so it turns
            // negative after about 24.9 days of uptime.
            Console.WriteLine("TickCount: {0}", Environment.TickCount);

            Console.WriteLine("UserDomainName: {0}", Environment.UserDomainName);

            Console.WriteLine("UserInteractive: {0}", Environment.UserInteractive);

            Console.WriteLine("UserName: {0}", Environment.UserName);

            Console.WriteLine("Version: {0}", Environment.Version.ToString());

            Console.WriteLine("WorkingSet: {0}", Environment.WorkingSet);

            // Each %NAME% is replaced by that variable's value; a name that is not defined stays
            // as written.
            string str = "My system drive is %SystemDrive% and my system root is %SystemRoot%";
            string expanded = Environment.ExpandEnvironmentVariables(str);
            Console.WriteLine("ExpandEnvironmentVariables: {0}  {1}", newline, expanded);

            // When TEMP is not set the result is null, which the format prints as empty text.
            Console.WriteLine("GetEnvironmentVariable: {0}  My temporary directory is {1}.", newline, Environment.GetEnvironmentVariable("TEMP"));

            Console.WriteLine("GetEnvironmentVariables: ");
            // The dictionary has no set order, so the variables print in whatever order it returns
            // them.
            System.Collections.IDictionary iDictionary = Environment.GetEnvironmentVariables();
            foreach (System.Collections.DictionaryEntry item in iDictionary)
            {
                Console.WriteLine("  {0} = {1}", item.Key, item.Value);
            }

            // The path to the system folder.
            Console.WriteLine("GetFolderPath: {0}", Environment.GetFolderPath(Environment.SpecialFolder.System));

            // GetLogicalDrives returns root names such as C:\, which are joined into one
            // comma-separated line.
            string[] drives = Environment.GetLogicalDrives();
            Console.WriteLine("GetLogicalDrives: {0}", String.Join(", ", drives));
        }
    }
}
