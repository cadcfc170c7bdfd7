namespace PELTELIN.CADD.Standards
{
    using System;
    using System.IO;
    using System.Reflection;

    /// <summary>
    /// This routine is a CADD library Utilities class.
    /// </summary>
    public class Utilities
    {
        /// <summary>
        /// Master File Naming check.
        /// </summary>
        internal static bool NamesMatch(string fileMask, string fileName)
        {
            // Both strings are lowered so that the prefix checks below ignore case.
            fileMask = fileMask.ToLower();
            fileName = fileName.ToLower();

            // Everything from the last "*" onward is dropped, so a mask matches as a prefix. A "*"
            // at index 0 is kept, because the test is greater than zero.
            int difference = fileMask.LastIndexOf("*");

            if (difference > 0)
            {
                fileMask = fileMask.Substring(0, difference);
            }

            // A "%" marks the point where digits must begin in the file name. For example, mask
            // "ab%" matches "ab12.dgn" but not "abc12.dgn".
            difference = fileMask.IndexOf("%");

            if (difference > 0)
            {
                fileMask = fileMask.Substring(0, difference);

                difference = fileName.IndexOfAny(new[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' });

                // The first digit in the file name must sit exactly where the "%" was; a name with
                // no digits gives -1 and fails.
                if (difference == fileMask.Length)
                {
                    if (fileName.StartsWith(fileMask, true, null))
                    {
                        return true;
                    }
                }
            }
            else
            {
                // Only the text after the last "#" is kept as the prefix, for example "x#ab"
                // becomes "ab".
                difference = fileMask.LastIndexOf("#");

                if (difference > 0)
                {
                    fileMask = fileMask.Substring(difference + 1);
                }

                if (fileName.StartsWith(fileMask, true, null))
                {
                    return true;
                }
                else
                {
                    // If the prefix does not match, a leading "b" or "w" and any digits after it
                    // are skipped, and the test is tried again. For example, "b12ab.dgn" matches
                    // mask "ab".
                    if (fileName.StartsWith("b", true, null) || fileName.StartsWith("w", true, null))
                    {
                        fileName = fileName.Substring(1).TrimStart(new[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' });

                        if (fileName.StartsWith(fileMask, true, null))
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// This method determines the full path location where the CADD Standards Extractor
        /// and its supporting library libraries are loading from and running from.
        /// </summary>
        /// <returns> Returns the  full executable path.</returns>
        public static string GetExecutionPath()
        {
            // Location is the full path of this assembly's file, including the file name.
            var executingPath = Assembly.GetExecutingAssembly().Location;

            return executingPath;
        }

        /// <summary>
        /// This method determines the path of the CADD Standards Signing Utility or CADD Standards Anaylsis
        /// Utility, based on the assemblies' loading location.
        /// </summary>
        /// <returns> Return the CADDStandards.XML file path.</returns>
        public static string GetStandardsXmlFilePath()
        {
            string strExecPath = GetExecutionPath();
            // This is the first "apps" anywhere in the lowered path, not necessarily a folder
            // name. If "apps" is absent, IndexOf gives -1 and Remove throws.
            var appsFolderLocation = strExecPath.ToLower().IndexOf("apps");
            // The separator before "apps" and everything after it are cut off. For example,
            // "C:\T\Apps\x.dll" becomes "C:\T".
            string executionPath = strExecPath.Remove(appsFolderLocation - 1, strExecPath.Length - appsFolderLocation + 1);
            // The standardsdata folder is expected as a sibling of the apps folder.
            string standardsXmlFilePath = executionPath + "\\standardsdata\\CADDStandards.xml";
            return standardsXmlFilePath;
        }

        /// <summary>
        /// This method determines the path of the CADD Standards XML file as determined from the
        /// assemblies loading location.
        /// </summary>
        /// <returns> Returns the CADDStandards XML file path.</returns>
        public static string GetStandardsLookupXmlFilePath()
        {
            string strExecPath = GetExecutionPath();
            // This uses the same "apps" cut as GetStandardsXmlFilePath and has the same failure
            // when "apps" is absent.
            var appsFolderLocation = strExecPath.ToLower().IndexOf("apps");
            string executionPath = strExecPath.Remove(appsFolderLocation - 1, strExecPath.Length - appsFolderLocation + 1);
            // Only the file name differs from GetStandardsXmlFilePath.
            string standardsLookupXmlFilePath = executionPath + "\\standardsdata\\CADDStandardsLookup.xml";
            return standardsLookupXmlFilePath;
        }
    }
}
