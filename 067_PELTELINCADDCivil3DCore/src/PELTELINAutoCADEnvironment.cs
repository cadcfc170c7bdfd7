/*
 * Gathers the fixed names and folder paths used for a PELTELIN Civil 3D/AutoCAD install. Plot
 * defaults and profile names are constants. The platform, data path, ProgID and the three root
 * folders are read from the local-machine registry or from environment variables, and most other
 * folders are built from the registry LOCAL root. All of these are static readonly fields set
 * once, when the type initializes, and read-only properties return those cached values.
 */
namespace PELTELIN.CADD.Civil3D.Core;

using System;
using PELTELIN.CADD.Common.Core;

public static class PELTELINAutoCADEnvironment
{
    #region Default extensions and names

    /// <summary>
    /// These plot defaults are constants and are exposed unchanged through PlotFileExtension,
    /// PlotDeviceName and MediaName.
    /// </summary>
    private static readonly string plotFileExtension = ".PDF";

    private static readonly string plotDeviceName    = "FDOTPDF.pc3";

    private static readonly string mediaName         = "ANSI_B_(11.00_x_17.00_Inches)";

    #endregion

    #region Civil3D details

    /// <summary>
    /// Static fields initialize in textual order, so this must stay above the registry and
    /// environment reads that build names from it; moved below them, they would see null and query
    /// "SOFTWARE\PELTELIN\" instead.
    /// </summary>
    private static readonly string releaseVersion       = "PELTELIN2026.C3D";

    private static readonly string civil3DProfileName   = "PELTELIN2026C3D";

    private static readonly string autoCADProfileName   = "PELTELIN2026cad";

    #endregion

    #region CADD Environment

    /// <summary>
    /// Each registry read looks under the key SOFTWARE\PELTELIN\ followed by releaseVersion; this
    /// one reads the value "CADDPlatform" from SOFTWARE\PELTELIN\PELTELIN2026.C3D.
    /// </summary>
    private static readonly string caddPlatform         = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", "CADDPlatform");

    private static readonly string installationDirectory = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}\AutoCAD", "DataPath");

    private static readonly string progID               = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}\AutoCAD", "ProgID");

    /// <summary>
    /// Here the value name is also derived from releaseVersion, giving "PELTELIN2026.C3D.LOCAL";
    /// the PROJECTS and SERVER reads below follow the same pattern.
    /// </summary>
    private static readonly string localDirectoryReg    = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", $"{releaseVersion}.LOCAL");

    private static readonly string projectsDirectoryReg = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", $"{releaseVersion}.PROJECTS");

    private static readonly string serverDirectoryReg   = Utilities.ReadFromLocalMachineRegistry($@"SOFTWARE\PELTELIN\{releaseVersion}", $"{releaseVersion}.SERVER");

    /// <summary>
    /// Environment variables use the same names as the registry values but are kept separately.
    /// Neither source falls back to the other, and no derived path below uses the Env values.
    /// </summary>
    private static readonly string localDirectoryEnv    = Environment.GetEnvironmentVariable($"{releaseVersion}.LOCAL");

    private static readonly string projectsDirectoryEnv = Environment.GetEnvironmentVariable($"{releaseVersion}.PROJECTS");

    private static readonly string serverDirectoryEnv   = Environment.GetEnvironmentVariable($"{releaseVersion}.SERVER");

    /// <summary>
    /// Paths are concatenated with no separator, so localDirectoryReg must end in a backslash:
    /// "C:\X\" gives "C:\X\APPS\", while "C:\X" would give "C:\XAPPS\". A null root interpolates as
    /// empty, leaving the relative path "APPS\".
    /// </summary>
    private static readonly string appsDirectory         = $@"{localDirectoryReg}APPS\";

    private static readonly string appsUtlDirectory      = $@"{appsDirectory}UTL\";

    private static readonly string dataDirectory         = $@"{localDirectoryReg}Data\";

    private static readonly string templatesDirectory    = $@"{dataDirectory}templates\";

    private static readonly string projectTemplateDirectory = $@"{localDirectoryReg}PELTELIN Project Template\";

    private static readonly string supportDirectory      = $@"{localDirectoryReg}Support\";

    private static readonly string plotDirectory         = $@"{supportDirectory}Plot\";

    private static readonly string profilesDirectory     = $@"{supportDirectory}Profiles\";

    private static readonly string tempDirectory         = $@"{localDirectoryReg}Temp\";

    /// <summary>
    /// This chain depends on field order: gsRootDirectory needs appsUtlDirectory above it, and
    /// gsLibDirectory and gsCommandString need gsRootDirectory.
    /// </summary>
    private static readonly string gsRootDirectory       = $@"{appsUtlDirectory}gs\";

    private static readonly string gsLibDirectory        = $@"{gsRootDirectory}lib\";

    private static readonly string gsCommandString       = $@"{gsRootDirectory}gswin32c.exe";

    /// <summary>
    /// The doubled quotes in the verbatim string wrap the executable path in literal quote
    /// characters, so a path containing spaces stays one command-line argument.
    /// </summary>
    private static readonly string gsCommandDebug        = $@"""{gsCommandString}""";

    /// <summary>
    /// This is the only derived folder not built from localDirectoryReg. It sits under the per-user
    /// local application data folder, so it does not depend on the registry reads.
    /// </summary>
    private static readonly string gsTempDirectory       = $@"{Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)}\PEDDS\GSTemp\";

    #endregion

    /// <summary>
    /// Registry and environment values are captured once, when the type initializes. Changes made
    /// later are not seen by these properties for the life of the process.
    /// </summary>
    public static string ReleaseVersion => releaseVersion;

    public static string Civil3DProfileName => civil3DProfileName;

    public static string AutoCADProfileName => autoCADProfileName;

    public static string PlotFileExtension => plotFileExtension;

    public static string PlotDeviceName => plotDeviceName;

    public static string MediaName => mediaName;

    public static string CADDPlatform => caddPlatform;

    public static string InstallationDirectory => installationDirectory;

    public static string ProgID => progID;

    public static string LocalDirectoryReg => localDirectoryReg;

    public static string ProjectsDirectoryReg => projectsDirectoryReg;

    public static string ServerDirectoryReg => serverDirectoryReg;

    public static string LocalDirectoryEnv => localDirectoryEnv;

    public static string ProjectsDirectoryEnv => projectsDirectoryEnv;

    public static string ServerDirectoryEnv => serverDirectoryEnv;

    public static string AppsDirectory => appsDirectory;

    public static string DataDirectory => dataDirectory;

    public static string ProjectTemplateDirectory => projectTemplateDirectory;

    public static string SupportDirectory => supportDirectory;

    public static string TempDirectory => tempDirectory;

    public static string AppsUtlDirectory => appsUtlDirectory;

    public static string PlotDirectory => plotDirectory;

    public static string ProfilesDirectory => profilesDirectory;

    public static string TemplatesDirectory => templatesDirectory;

    public static string GSRootDirectory => gsRootDirectory;

    public static string GSLibDirectory => gsLibDirectory;

    public static string GSCommandString => gsCommandString;

    public static string GSCommandDebug => gsCommandDebug;

    public static string GSTempDirectory => gsTempDirectory;

    private static readonly string showTabsRegistryPath = "";

    public static string ShowTabsRegistryPath => showTabsRegistryPath;
}
