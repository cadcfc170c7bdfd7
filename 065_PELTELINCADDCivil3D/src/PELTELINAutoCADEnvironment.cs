/*
 * Exposes fixed plot and profile settings, plus machine-specific locations for the Civil 3D
 * environment, as read-only static strings. Some values are literals. Others are read once from
 * the local machine registry or from environment variables, and the rest are directory paths built
 * by appending folder names to the registry's LOCAL directory. Every value comes from a static
 * field initializer, so all of them are computed together when the class is first initialized and
 * stay fixed for the life of the process.
 */
using System;
using PELTELIN.CADD.Common;

namespace PELTELIN.CADD.Civil3D
{
    public static class PELTELINAutoCADEnvironment
    {
        public static string ReleaseVersion
        {
            get { return releaseVersion; }
        }

        public static string Civil3DProfileName
        {
            get { return civil3DProfileName; }
        }

        public static string AutoCADProfileName
        {
            get { return autoCADProfileName; }
        }

        public static string PlotFileExtension
        {
            get { return plotFileExtension; }
        }

        public static string PlotDeviceName
        {
            get { return plotDeviceName; }
        }

        public static string MediaName
        {
            get { return mediaName; }
        }

        public static string CADDPlatform
        {
            get { return caddPlatform; }
        }

        public static string InstallationDirectory
        {
            get { return installationDirectory; }
        }

        public static string ProgID
        {
            get { return progID; }
        }

        /// <summary>
        /// The three Reg properties and the three Env properties below hold the same logical
        /// directories from two independent sources; neither falls back to the other.
        /// </summary>
        public static string LocalDirectoryReg
        {
            get { return localDirectoryReg; }
        }

        public static string ProjectsDirectoryReg
        {
            get { return projectsDirectoryReg; }
        }

        public static string ServerDirectoryReg
        {
            get { return serverDirectoryReg; }
        }

        public static string LocalDirectoryEnv
        {
            get { return localDirectoryEnv; }
        }

        public static string ProjectsDirectoryEnv
        {
            get { return projectsDirectoryEnv; }
        }

        public static string ServerDirectoryEnv
        {
            get { return serverDirectoryEnv; }
        }

        public static string AppsDirectory
        {
            get { return appsDirectory; }
        }

        public static string DataDirectory
        {
            get { return dataDirectory; }
        }

        public static string ProjectTemplateDirectory
        {
            get { return projectTemplateDirectory; }
        }

        public static string SupportDirectory
        {
            get { return supportDirectory; }
        }

        public static string TempDirectory
        {
            get { return tempDirectory; }
        }

        public static string AppsUtlDirectory
        {
            get { return appsUtlDirectory; }
        }

        public static string PlotDirectory
        {
            get { return plotDirectory; }
        }

        public static string ProfilesDirectory
        {
            get { return profilesDirectory; }
        }

        public static string TemplatesDirectory
        {
            get { return templatesDirectory; }
        }

        public static string GSRootDirectory
        {
            get { return gsRootDirectory; }
        }

        public static string GSLibDirectory
        {
            get { return gsLibDirectory; }
        }

        public static string GSCommandString
        {
            get { return gsCommandString; }
        }

        public static string GSCommandDebug
        {
            get { return gsCommandDebug; }
        }

        public static string GSTempDirectory
        {
            get { return gsTempDirectory; }
        }

        public static string ShowTabsRegistryPath
        {
            get { return showTabsRegistryPath; }
        }


        /// <summary>
        /// The plot settings are fixed literals that do not depend on the machine or the registry.
        /// </summary>
        private static readonly string plotFileExtension = ".PDF";
        private static readonly string plotDeviceName = "FDOTPDF.pc3";
        private static readonly string mediaName = "ANSI_B_(11.00_x_17.00_Inches)";

        /// <summary>
        /// Static field initializers run in textual order, so releaseVersion must stay above every
        /// field that interpolates it. If it were moved below them, it would still be null when
        /// they run, and their registry keys would end in an empty segment.
        /// </summary>
        private static readonly string releaseVersion = "PELTELIN2025.C3D";
        private static readonly string civil3DProfileName = "PELTELIN2025C3D";
        private static readonly string autoCADProfileName = "PELTELIN2025cad";

        /// <summary>
        /// Each registry read happens only once, during type initialization, so changes made to the
        /// registry later are not seen until the process restarts.
        /// </summary>
        private static readonly string caddPlatform = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", "CADDPlatform");
        private static readonly string installationDirectory = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}\AutoCAD", "DataPath");
        private static readonly string progID = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}\AutoCAD", "ProgID");

        /// <summary>
        /// Value names are the release version plus a suffix, for example "PELTELIN2025.C3D.LOCAL"
        /// under the key SOFTWARE\PELTELIN\PELTELIN2025.C3D.
        /// </summary>
        private static readonly string localDirectoryReg = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", $"{releaseVersion}.LOCAL");
        private static readonly string projectsDirectoryReg = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", $"{releaseVersion}.PROJECTS");
        private static readonly string serverDirectoryReg = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", $"{releaseVersion}.SERVER");

        /// <summary>
        /// These use the same names as the registry values. GetEnvironmentVariable returns null
        /// when a variable is unset, and none of the derived paths below use these values.
        /// </summary>
        private static readonly string localDirectoryEnv = Environment.GetEnvironmentVariable($"{releaseVersion}.LOCAL");
        private static readonly string projectsDirectoryEnv = Environment.GetEnvironmentVariable($"{releaseVersion}.PROJECTS");
        private static readonly string serverDirectoryEnv = Environment.GetEnvironmentVariable($"{releaseVersion}.SERVER");

        /// <summary>
        /// Paths are built by plain concatenation, so localDirectoryReg is expected to end with a
        /// backslash. A null registry value interpolates as an empty string, which would leave
        /// relative paths such as "APPS\". Each field relies on the fields above it already being
        /// set.
        /// </summary>
        private static readonly string appsDirectory = $"{localDirectoryReg}APPS\\";
        private static readonly string appsUtlDirectory = $"{appsDirectory}UTL\\";
        private static readonly string dataDirectory = $"{localDirectoryReg}Data\\";
        private static readonly string templatesDirectory = $"{dataDirectory}templates\\";
        private static readonly string projectTemplateDirectory = $"{localDirectoryReg}PELTELIN Project Template\\";
        private static readonly string supportDirectory = $"{localDirectoryReg}Support\\";
        private static readonly string plotDirectory = $"{supportDirectory}Plot\\";
        private static readonly string profilesDirectory = $"{supportDirectory}Profiles\\";
        private static readonly string tempDirectory = $"{localDirectoryReg}Temp\\";

        /// <summary>
        /// Given a hypothetical LOCAL value of "C:\L\", this chain yields "C:\L\APPS\UTL\gs\" as
        /// the root, "C:\L\APPS\UTL\gs\lib\" as the library folder, and
        /// "C:\L\APPS\UTL\gs\gswin32c.exe" as the executable.
        /// </summary>
        private static readonly string gsRootDirectory = $"{appsUtlDirectory}gs\\";
        private static readonly string gsLibDirectory = $"{gsRootDirectory}lib\\";
        private static readonly string gsCommandString = $"{gsRootDirectory}gswin32c.exe";
        /// <summary>
        /// Wrapping the executable path in double quotes keeps it as a single argument on a command
        /// line even if the path contains spaces.
        /// </summary>
        private static readonly string gsCommandDebug = $"\"{gsCommandString}\"";
        /// <summary>
        /// Unlike the other directories, this one comes from the current user's local application
        /// data folder rather than from the registry's LOCAL directory.
        /// </summary>
        private static readonly string gsTempDirectory = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + @"\PEDDS\GSTemp\";

        private static readonly string showTabsRegistryPath = @"";

    }
}
