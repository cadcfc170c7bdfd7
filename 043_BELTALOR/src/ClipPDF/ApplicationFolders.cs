/*
 * Resolves folder paths for the add-in: the assembly's own directory and its resources subfolder,
 * plus workspace folders read from MicroStation configuration variables and expanded through the
 * active workspace. oMSApp must be assigned before any configuration-based property is read. Only
 * KeymapTextDir catches a failure and falls back to C:\.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Diagnostics;
using System.Reflection;

using Bentley.Interop.MicroStationDGN;


namespace ClipPDF
{
    public static class ApplicationFolders
    {
        #region Static Properties

        internal static Bentley.Interop.MicroStationDGN.Application oMSApp { get; set; }

        #endregion

        #region Contructed Properties

        // Returns the location of the assembly within
        // <config.AddinProductName>\\resources
        internal static string AppResources
        {
            // Appends resources to AppExecutable's directory. Nothing checks that the folder
            // exists.
            get { return AppExecutable + "\\resources"; }
        }

        // Wherever the assembly file is
        internal static string AppExecutable
        {
            get
            {
                string s = Assembly.GetExecutingAssembly().GetName().CodeBase;
                int xIdx = s.ToLower().IndexOf(@"file:///");
                if (xIdx >= 0)
                    s = new Uri(s.Substring(xIdx)).LocalPath;
                return Path.GetDirectoryName(s);

            }
        }

        internal static string KeymapTextDir
        {
            get
            {
                try
                {
                    return oMSApp.ActiveWorkspace.ExpandConfigurationVariable
                        (oMSApp.ActiveWorkspace.ConfigurationVariableValue("PELTELIN_KEYMAP_TXT", false));

                }
                catch (Exception Ex)
                {
                    // Any failure, such as an undefined variable or a null oMSApp, is printed to
                    // debug output before falling back to C:\.
                    Debug.Print("EXCEPTION - KeymapTextDir: " + Ex.Message);
                }
                return @"C:\";
            }
        }

        internal static string StdSeedFileSpec
        {
            get
            {
                // Joined without a separator, so the path is valid only if MX_SEEDIR ends with one
                // or MX_SEEDFILE begins with one.
                return StdSeedDir + oMSApp.ActiveWorkspace.ExpandConfigurationVariable
                    (oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_SEEDFILE", false));
            }
        }

        internal static string StdSeedDir
        {
            get
            {
                // Unlike KeymapTextDir, this property and the ones after it let workspace
                // exceptions reach the caller.
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable
                    (oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_SEEDIR", false));
            }
        }

        internal static string CellLibs
        {
            get
            {
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable
                    (oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_LIBDIR", false));
            }
        }

        internal static string KeymapSeed
        {
            get
            {
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable
                    (oMSApp.ActiveWorkspace.ConfigurationVariableValue("MX_KEYMAP_SEEDFILE", false));
            }
        }

        // Workspace location
        internal static string PeltelinWS
        {
            get
            {
                return oMSApp.ActiveWorkspace.ExpandConfigurationVariable("$(_USTN_SITE)");
            }
        }

        #endregion
    }
}
