/*
 * Collects installation paths, product flags and version strings from the local machine registry,
 * and process, OS and runtime facts from System.Environment, into static fields that callers read
 * directly. Every value is produced by a static field initializer, so each class does all of its
 * reads once, when that class is first used, and later changes to the registry, environment
 * variables or current directory are not seen. Several directories are read twice, once from the
 * registry and once from an environment variable, so that callers can compare or choose between
 * the two sources.
 */
using System;


using System.Xml.XPath;
using Microsoft.Win32;

namespace PELTELIN.CADD.Common
{
  /// <summary>
  /// Reads from two keys: the product key for platform, directory and version values, and its
  /// AutoCAD subkey for the data path, ProgID and the Civil 3D flag.
  /// </summary>
  public static class PELTELIN2027C3DEnvironment
  {
    public static string CADDPlatform                  = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D", "CADDPlatform");
    public static string LocalDirectoryReg             = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D", "PELTELIN2027.C3D.LOCAL");
    public static string ServerDirectoryReg            = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D", "PELTELIN2027.C3D.SERVER");
    public static string ProjectsDirectoryReg          = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D", "PELTELIN2027.C3D.PROJECTS");
    public static string ReleaseVersionReg             = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D", "ProductVersion");
    public static string InstallationDirectory         = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D\\AutoCAD", "DataPath");
    public static string ProgID                        = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D\\AutoCAD", "ProgID");
    
    /// <summary>
    /// These variables share their names with the registry value names above.
    /// GetEnvironmentVariable returns null for an unset variable, and the value is taken from this
    /// process's environment as it stood at type initialization.
    /// </summary>
    public static string LocalDirectoryEnv             = Environment.GetEnvironmentVariable("PELTELIN2027.C3D.LOCAL");
    public static string ServerDirectoryEnv            = Environment.GetEnvironmentVariable("PELTELIN2027.C3D.SERVER");
    public static string ProjectsDirectoryEnv          = Environment.GetEnvironmentVariable("PELTELIN2027.C3D.PROJECTS");
    /// <summary>
    /// Kept as the raw registry string. Nothing here turns it into a boolean, so callers decide
    /// which text counts as installed.
    /// </summary>
    public static string Civil3DInstalled              = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN2027.C3D\\AutoCAD", "C3D_INSTALLED");
  }

  public static class PELTELINConnect2026Environment
  {
    /// <summary>
    /// The directory values from this key are used as string prefixes by the fields below, so their
    /// trailing separators decide the shape of the derived paths.
    /// </summary>
    public static string InstallDirectoryReg          = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026", "PELTELIN_CONNECT_INSTALL_DIR_2026");
    public static string OrganizationDirectoryReg     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026", "PELTELIN_ORGANIZATION_2026");
    /// <summary>
    /// This initializer depends on OrganizationDirectoryReg, declared above it. Static field
    /// initializers run in textual order, so moving this line above that field would make it read
    /// null, and the result would be just "PELTELIN\APPS\". The registry value is expected to end
    /// with a backslash, because nothing is inserted before "PELTELIN".
    /// </summary>
    public static string AppsDirectory                = OrganizationDirectoryReg + "PELTELIN\\APPS\\";
    /// <summary>
    /// Replace is an ordinal, case-sensitive substitution. For example,
    /// "D:\Cfg\Organization-Civil\" becomes
    /// "D:\Cfg\Workspaces\PELTELIN\WorkSets\0_WORKSET_TEMPLATE\". If the segment is absent, the
    /// string comes back unchanged. This needs OrganizationDirectoryReg to be non-null. A null
    /// value would throw inside the type initializer, and every field of this class would then be
    /// unusable.
    /// </summary>
    public static string WorksetsTemplateDirectory    = OrganizationDirectoryReg.Replace(@"Organization-Civil\", @"Workspaces\PELTELIN\WorkSets\0_WORKSET_TEMPLATE\");
    /// <summary>
    /// The "PELTELIN\" suffix is appended without a separator, so the stored worksets path must end
    /// with a backslash.
    /// </summary>
    public static string WorksetsDirectoryReg         = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026", "PELTELIN_WORKSETS_2026") + "PELTELIN\\" ;
    public static string ReleaseVersionReg            = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026", "RELEASE_VERSION");
    
    /// <summary>
    /// Environment counterparts of the registry directories. Only the worksets value gets a suffix
    /// here, and nothing is derived from OrganizationDirectoryEnv the way AppsDirectory and the
    /// template path are derived from the registry value.
    /// </summary>
    public static string InstallDirectoryEnv          = Environment.GetEnvironmentVariable("PELTELIN_CONNECT_INSTALL_DIR_2026");
    public static string OrganizationDirectoryEnv     = Environment.GetEnvironmentVariable("PELTELIN_ORGANIZATION_2026");
    /// <summary>
    /// C# string concatenation treats null as empty. If the variable is unset, this yields just
    /// "PELTELIN\" rather than null, so a null check will not detect a missing variable.
    /// </summary>
    public static string WorksetsDirectoryEnv         = Environment.GetEnvironmentVariable("PELTELIN_WORKSETS_2026") + "PELTELIN\\";
            
    /// <summary>
    /// The install flags come from the Platform subkey, not the main key, and are left as strings
    /// for callers to interpret.
    /// </summary>
    public static string Connect_Installed            = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026\\Platform", "CONNECT_INSTALLED");
    public static string OBD_Installed                = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026\\Platform", "OBD_INSTALLED");
    public static string MELTARA_Installed                = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026\\Platform", "MELTARA_INSTALLED");
    public static string ORD_Installed                = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026\\Platform", "ORD_INSTALLED");
    public static string PRO_Installed                = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\PELTELIN\\PELTELIN_CONNECT_2026\\Platform", "PRO_INSTALLED");

    /// <summary>
    /// Each product is looked up under a key path that includes a fixed GUID subkey. The path must
    /// match the installed product's key exactly, or the read will not find the value.
    /// </summary>
    public static string Connect_Install_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\MicroStation\\{476B32FB-11D3-348C-9863-F29C81F78312}", "InstallDir");
    public static string Connect_Configuration_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\MicroStation\\{476B32FB-11D3-348C-9863-F29C81F78312}", "ConfigurationPath");
    public static string Connect_Version    = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\MicroStation\\{476B32FB-11D3-348C-9863-F29C81F78312}", "Version");

    public static string ORD_Install_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenRoadsDesigner\\{893C7A23-7DAE-3B8F-A807-278E417BDDC7}", "InstallDir");
    public static string ORD_Configuration_Location      = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenRoadsDesigner\\{893C7A23-7DAE-3B8F-A807-278E417BDDC7}", "ConfigurationPath");
    public static string ORD_Version      = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenRoadsDesigner\\{893C7A23-7DAE-3B8F-A807-278E417BDDC7}", "Version");

    public static string OBD_Install_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenBridgeDesigner\\{95085323-6EC6-3F50-A561-C142C83A2234}", "InstallDir");
    /// <summary>
    /// This reads ConfigurationPath from the OpenBridgeModelerOBD key with its own GUID, while the
    /// OBD install location and version come from the OpenBridgeDesigner key. Changing either key
    /// path therefore means editing these fields separately.
    /// </summary>
    public static string OBD_Configuration_Location      = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenBridgeModelerOBD\\{31D64549-7DF8-3ADB-9635-7ADC03B33642}", "ConfigurationPath");
    public static string OBD_Version      = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenBridgeDesigner\\{95085323-6EC6-3F50-A561-C142C83A2234}", "Version");

    public static string MELTARA_Install_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenBridgeModeler\\{025D2A34-9402-3BDD-A735-93CF76E8A547}", "InstallDir");
    public static string MELTARA_Configuration_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenBridgeModeler\\{025D2A34-9402-3BDD-A735-93CF76E8A547}", "ConfigurationPath");
    public static string MELTARA_Version     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\OpenBridgeModeler\\{025D2A34-9402-3BDD-A735-93CF76E8A547}", "Version");

    public static string Pro_Install_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\ProStructures\\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "InstallDir");
    public static string Pro_Configuration_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\ProStructures\\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "ConfigurationPath");
    public static string Pro_Version     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\ProStructures\\{E4E19DEB-7A34-4BAC-960F-D80DB7F8B6B3}", "Version");

    /// <summary>
    /// Only the install directory and version are read for this client. No configuration path is
    /// read for it.
    /// </summary>
    public static string Connection_Client_Install_Location     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\CONNECTIONClient\\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "InstallDir");
    public static string Connection_Client_Version     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\CONNECTIONClient\\{FA95DCB2-7F5F-4B5C-AD0B-5E8B7E87A557}", "Version");

    

    public static string Bentley_View_Install_Location    = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\View\\{BDABFADC-46FA-3E99-B830-BB661C788225}", "InstallDir");
    public static string Bentley_View_Configuration_Location    = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\View\\{BDABFADC-46FA-3E99-B830-BB661C788225}", "ConfigurationPath");
    public static string Bentley_View_Version     = Utilities.ReadFromLocalMachineRegistry("SOFTWARE\\Bentley\\View\\{BDABFADC-46FA-3E99-B830-BB661C788225}", "Version");
  }


  /// <summary>
  /// Declared as a non-static class, but all of its members are static fields. They hold a snapshot
  /// of user, machine, process and runtime details taken at type initialization.
  /// </summary>
  public class PELTELINSystemEnvironment
  {
    public static string UserName              = Environment.UserName;
    public static string UserDomainName        = Environment.UserDomainName;
    public static string MachineName           = Environment.MachineName;
    /// <summary>
    /// IntPtr.Size is the pointer size of the running process: 4 bytes in a 32-bit process and 8 in
    /// a 64-bit one. The label therefore follows the bitness of this process.
    /// </summary>
    public static string SystemType            = IntPtr.Size == 4 ? "32-bit Operating System" : "64-bit Operating System";
    public static string SystemDirectory       = Environment.SystemDirectory;
    
    /// <summary>
    /// Captured once. If the process changes its current directory later, this field still holds
    /// the directory as it was at initialization.
    /// </summary>
    public static string WorkingDirectory      = Environment.CurrentDirectory;
    /// <summary>
    /// Environment.WorkingSet is this process's working set in bytes at the moment of
    /// initialization, not the machine's installed memory.
    /// </summary>
    public static long   PhysicalMemory        = Environment.WorkingSet;
    public static int    ProcessorCount        = Environment.ProcessorCount;

    /// <summary>
    /// Each OSVersion part is turned into text once, so these strings do not change while the
    /// process runs.
    /// </summary>
    public static string OsPlatform            = Environment.OSVersion.Platform.ToString();
    public static string OsServicePack         = Environment.OSVersion.ServicePack.ToString();
    public static string OsVersion             = Environment.OSVersion.Version.ToString();
    public static string OsVersionStr          = Environment.OSVersion.VersionString.ToString();

    /// <summary>
    /// Environment.Version is the version of the common language runtime running this code, split
    /// here into its separate numeric parts.
    /// </summary>
    public static int    ClrBuildNum                  = Environment.Version.Build;
    public static int    ClrMajorVersionNum           = Environment.Version.Major;
    public static int    ClrMinorVersionNum           = Environment.Version.Minor;
    public static int    ClrRevisionNum               = Environment.Version.Revision;
    /// <summary>
    /// MajorRevision and MinorRevision are the high and low 16 bits of Revision. For example, a
    /// Revision of 65538 gives MajorRevision 1 and MinorRevision 2.
    /// </summary>
    public static int    ClrMajorRevisionNum          = Environment.Version.MajorRevision;
    public static int    ClrMinorRevisionNum          = Environment.Version.MinorRevision;
  }
}
