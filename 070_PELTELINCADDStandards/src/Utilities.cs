/*
 * Builds the paths of the standards XML files from the location of the running assembly, and tests
 * file names against file masks. Both path methods cut the assembly path just before the first
 * "apps" and append the standardsdata folder; they differ only in the final file name.
 */
using System;
using System.Reflection;

namespace PELTELIN.CADD.Standards
{
    public class Utilities
    {
        /// <summary>
        /// Compares in lower case after trimming the mask. A '*' past the first character cuts the
        /// mask there, a '%' switches to a digit-position test, and otherwise the text after the
        /// last '#' is used as a prefix. For example, mask "sht%" matches "sht01.dgn" because its
        /// first digit sits at index 3, the mask's length.
        /// </summary>
        internal static bool NamesMatch(string fileMask, string fileName)
        {
            fileMask = fileMask.ToLower();
            fileName = fileName.ToLower();
            int indexOfStar = fileMask.LastIndexOf("*");
            if (indexOfStar > 0)
                fileMask = fileMask.Substring(0, indexOfStar);

            indexOfStar = fileMask.IndexOf("%");
            if (indexOfStar > 0)
            {
                fileMask = fileMask.Substring(0, indexOfStar);
                indexOfStar = fileName.IndexOfAny(new[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' });
                if (indexOfStar == fileMask.Length)
                {
                    if (fileName.StartsWith(fileMask, true, null))
                        return true;
                }
            }
            else
            {
                indexOfStar = fileMask.LastIndexOf("#");
                if (indexOfStar > 0)
                    fileMask = fileMask.Substring(indexOfStar + 1);

                if (fileName.StartsWith(fileMask, true, null))
                    return true;

                if (fileName.StartsWith("b", true, null) || fileName.StartsWith("w", true, null))
                {
                    // With mask "drn", "b12drn.dgn" loses the b and the digits 12, leaving
                    // "drn.dgn", which matches.
                    fileName = fileName.Substring(1).TrimStart(new[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' });
                    if (fileName.StartsWith(fileMask, true, null))
                        return true;
                }
            }
            return false;
        }

        public static string GetExecutionPath()
        {
            // Location is the full path of the assembly file, file name included.
            string executingAssemblyLocation = Assembly.GetExecutingAssembly().Location;
            return executingAssemblyLocation;
        }

        public static string GetStandardsXmlFilePath()
        {
            string executionPath = GetExecutionPath();

            //Strip off the trailing characters starting at \apps

            int pos = executionPath.ToLower().IndexOf("apps");
            // For "C:\Tools\Apps\Std.dll", "apps" is at 9, so removing from 8 leaves "C:\Tools".
            // "apps" also matches inside a longer folder name. With no "apps", or one at index 0,
            // pos - 1 is negative and Remove throws ArgumentOutOfRangeException.
            string rootFilePath = executionPath.Remove(pos - 1, executionPath.Length - pos + 1);

            string standardsFolderFilePath = rootFilePath + @"\standardsdata";
            string standardsXmlFilePath = standardsFolderFilePath + @"\CADDStandards.xml";

            return standardsXmlFilePath;
        }
        public static string GetStandardsLookupXmlFilePath()
        {
            string executionPath = GetExecutionPath();

            //Strip off the trailing characters starting at \apps

            int pos = executionPath.ToLower().IndexOf("apps");
            string rootFilePath = executionPath.Remove(pos - 1, executionPath.Length - pos + 1);

            string standardsFolderFilePath = rootFilePath + @"\standardsdata";
            string standardsLookupXmlFilePath = standardsFolderFilePath + @"\CADDStandardsLookup.xml";

            return standardsLookupXmlFilePath;
        }
    }
}
