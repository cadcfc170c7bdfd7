/*
 * Reads configuration variables to work out the merge file path and the workset root, then opens
 * the pay item editor form modally with both values.
 */
using System;
using System.IO;
using System.Windows.Forms;

using Bentley.DgnPlatformNET;
using PayItemEditor;


namespace PayItemEditorCE
{
    public sealed class Keyins
    {
        /// <summary>
        /// Default merge file path, built from the organization directory; the launch method
        /// replaces it when the asset manager variable is defined.
        /// </summary>
        internal static string AecMergeFilePath =
           PELTELIN.CADD.Common.PELTELINConnect2026Environment.OrganizationDirectoryReg + @"PELTELIN\Asset Manager\AECMERGE.xml";
        

        public static void LaunchPayItemEditor(string unparsed)
        {
            // Stays empty when the workset root variable is not defined.
            string wsRoot = String.Empty;
            if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
            {
                // Because the field is static, this replacement persists for later launches.
                AecMergeFilePath = Path.Combine(ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER"), "AECMERGE.XML");
            }

            if (Bentley.DgnPlatformNET.ConfigurationManager.IsVariableDefined("_USTN_WORKSETROOT")) 
            {
                wsRoot = ConfigurationManager.GetVariable("_USTN_WORKSETROOT");
            }
            

            var mainForm = new PayItemEditorForm(wsRoot, AecMergeFilePath);
            mainForm.ShowDialog();
        }

    }
}
