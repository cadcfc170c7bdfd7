/*
 * Resolves folders and file specs for the add-in: the assembly's own folder and its resources
 * subfolder, and MicroStation workspace configuration variables expanded through the active
 * workspace. oMSApp must be set before any workspace-based property is read, since each of them
 * dereferences it.
 */
using System;
using System.IO;

namespace KeyMapPdf
{
    public static class ApplicationFolders
    {
        internal static Bentley.Interop.MicroStationDGN.Application oMSApp { get; set; }

        internal static String AppResources
        {
            get { return AppExecutable + @"\resources"; }
        }

        internal static String AppExecutable
        {
            get
            {
                string CodeBase = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase;
                int pos = CodeBase.ToLower().IndexOf(@"file:///");
                if (pos >= 0)
                {
                    CodeBase = new Uri(CodeBase.Substring(pos)).LocalPath;
                }
                return Path.GetDirectoryName(CodeBase);
            }
        }
        internal static string StdSeedFileSpec
        {
            get
            {
                // The seed-file value is appended directly to StdSeedDir with no separator added,
                // so the configured values must supply one between them.
                return StdSeedDir + oMSApp.ActiveWorkspace.ExpandConfigurationVariable(oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_SEEDFILE"));
            }
        }

        internal static string StdSeedDir
        {
            get
            {
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable(oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_SEEDIR"));
            }
        }

        internal static string CellLibs
        {
            get 
            {
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable(oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_LIBDIR"));
            }
        }

        internal static string KeymapSeed
        {
            get
            {
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable(oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_KEYMAP_SEEDFILE"));
            }
        }
        internal static string PeltelinWS
        {
            get
            {
                 // Expands the _USTN_SITE variable reference directly instead of first reading a
                 // named variable's value.
                 return oMSApp.ActiveWorkspace.ExpandConfigurationVariable("$(_USTN_SITE)");
            }
        }
    }
}
