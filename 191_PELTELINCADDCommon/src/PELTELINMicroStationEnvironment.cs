/*
 * Resolves the MicroStation-related paths used by the PELTELIN CADD tools. A release name from
 * settings picks the local-machine registry keys and the environment variable names to read. The
 * server directory from the environment is the root for the apps, utility, template and
 * Ghostscript paths. Every value is set by a static field initializer when the class is first
 * used, so later registry or environment changes are not seen. Initializers run top to bottom, so
 * each path can only build on fields declared above it.
 */
using System;
using System.Windows.Forms;
namespace PELTELIN.CADD.Common
{
    public static class PELTELINMicroStationEnvironment
    {
        /// <summary>
        /// Must stay first: every registry key and environment variable name below is built from
        /// this value.
        /// </summary>
        private static String releaseVersion = Settings.Default.MicrostationReleaseVersion;
        public static String ReleaseVersion { get { return releaseVersion; } }
        private static String progID = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + releaseVersion + "\\MicroStation", "ProgID");
        public static String ProgID { get { return progID; } }
        private static String installDirectory = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + releaseVersion + "\\MicroStation", "DataPath");
        public static String InstallDirectory { get { return installDirectory; } }
        private static String localDirectoryReg = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + releaseVersion, "FDOTSS4_LOCAL");
        public static String LocalDirectoryReg { get { return localDirectoryReg; } }
        private static String projectsDirectoryReg = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + releaseVersion, "FDOTSS4_PROJECTS");
        public static String ProjectsDirectoryReg { get { return projectsDirectoryReg; } }
        private static String serverDirectoryReg = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\" + releaseVersion, "FDOTSS4_SERVER");
        public static String ServerDirectoryReg { get { return serverDirectoryReg; } }
        /// <summary>
        /// Variable names are the release name plus a suffix, so release R1 reads R1_LOCAL.
        /// </summary>
        private static String localDirectoryEnv = Environment.GetEnvironmentVariable(releaseVersion + "_LOCAL");
        public static String LocalDirectoryEnv { get { return localDirectoryEnv; } }
        private static String projectsDirectoryEnv = Environment.GetEnvironmentVariable(releaseVersion + "_PROJECTS");
        public static String ProjectsDirectoryEnv { get { return projectsDirectoryEnv; } }
        private static String serverDirectoryEnv = Environment.GetEnvironmentVariable(releaseVersion + "_SERVER");
        public static String ServerDirectoryEnv { get { return serverDirectoryEnv; } }
        /// <summary>
        /// The server variable is used as-is, so it needs a trailing backslash: S:\Std\ gives
        /// S:\Std\APPS\. If the variable is unset, null concatenates as empty and the result is the
        /// relative path APPS\.
        /// </summary>
        private static String appsDirectory = serverDirectoryEnv + "APPS\\";
        public static String AppsDirectory { get { return appsDirectory; } }
        private static String appsUtlDirectory = appsDirectory + "UTL\\";
        public static String AppsUtlDirectory { get { return appsUtlDirectory; } }
        private static String projectTemplateDirectory = serverDirectoryEnv + "PROJECT_TEMPLATE\\";
        public static String ProjectTemplateDirectory { get { return projectTemplateDirectory; } }
        private static String ghostScriptFilePath = (appsUtlDirectory + @"gs\gs8.51\bin\gswin32c.exe");
        public static String GhostScriptFilePath { get { return ghostScriptFilePath; } }
        /// <summary>
        /// Two directories joined by a semicolon, forming a search-path list rather than one
        /// folder.
        /// </summary>
        private static String gsLibDirectory = (appsUtlDirectory + @"gs\lib\;" + appsUtlDirectory + @"gs\fnt\");
        /// <summary>
        /// Per-user location under the application's local data folder, independent of the server
        /// path.
        /// </summary>
        private static String gsTempDirectory = (Application.LocalUserAppDataPath + @"\PEDDS\GSTemp\");
        public static String GSTempDirectory { get { return gsTempDirectory; } }
        public static String GSLibDirectory { get { return gsLibDirectory; } }
        private static String gsCommandString = (appsUtlDirectory + @"gs\gswin32c.exe");
        public static String GSCommandString { get { return gsCommandString; } }
        /// <summary>
        /// Wraps the executable path in quotes so a path containing spaces stays one command-line
        /// argument.
        /// </summary>
        private static String gsCommandDebug = "\"" + gsCommandString + "\"";
        public static String GSCommandDebug { get { return gsCommandDebug; } }
    }
}
