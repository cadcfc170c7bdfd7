/*
 * Locates the standards XML files relative to the running assembly and tests file names against
 * masks, ignoring case. Both path methods keep the assembly path only up to its first occurrence
 * of apps.
 */
using System.Reflection;

namespace PELTELIN.CADD.Standards.Core
{
    public class Utilities
    {
        /// <summary>
        /// Both strings are lowercased, and the mask is cut before its last star unless that star
        /// is at position 0; if % then appears past position 0, the name must start with the text
        /// before it and its first digit must come right after (sht%.dgn matches sht01.dgn, not
        /// shtx01.dgn); otherwise only the text after a # past position 0 counts, and the name must
        /// start with it.
        /// </summary>
        internal static bool NamesMatch(string fileMask, string fileName)
        {
            fileMask = fileMask.ToLower();
            fileName = fileName.ToLower();
            var i = fileMask.LastIndexOf("*");
            if (i > 0)
            {
                fileMask = fileMask.Substring(0, i);
            }
            i = fileMask.IndexOf("%");
            if (i > 0)
            {
                fileMask = fileMask.Substring(0, i);
                i = fileName.IndexOfAny(new[]{'0', '1', '2', '3', '4', '5', '6', '7', '8', '9'});;
                if (i == fileMask.Length)
                {
                    if (fileName.StartsWith(fileMask, true, null))
                    {
                        return true;
                    }
                }
            }
            else
            {
                i = fileMask.LastIndexOf("#");
                if (i > 0)
                {
                    fileMask = fileMask.Substring(i + 1);
                }
                if (fileName.StartsWith(fileMask, true, null))
                {
                    return true;
                }

                if (fileName.StartsWith("b", true, null)
                    || fileName.StartsWith("w", true, null))
                {
                    // Fallback for names led by b or w: that letter and any digits after it are
                    // dropped and the test is retried, so mask abc matches b12abc.dgn through
                    // abc.dgn.
                    fileName = fileName.Substring(1).TrimStart(new[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' }); ;
                    if (fileName.StartsWith(fileMask, true, null))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public static string GetExecutionPath()
        {
            return Assembly.GetExecutingAssembly().Location;
        }

        public static string GetStandardsXmlFilePath()
        {
            var softwareFolderPath = GetExecutionPath();

            int sftwPos = softwareFolderPath.ToLower().IndexOf("apps");
            // Cuts from the character before apps to the end, so C:\Tools\Apps\Bin\x.dll becomes
            // C:\Tools; a path without apps gives -1, and Remove then throws
            // ArgumentOutOfRangeException.
            string peltelinCaddSoftwarePath = softwareFolderPath.Remove(sftwPos - 1, softwareFolderPath.Length - sftwPos + 1);

            string standardsXmlFilePath = peltelinCaddSoftwarePath + "\\standardsdata\\CADDStandards.xml";
            return standardsXmlFilePath;
        }

        public static string GetStandardsLookupXmlFilePath()
        {
            var softwareFolderPath = GetExecutionPath();

            int sftwPos = softwareFolderPath.ToLower().IndexOf("apps");
            string peltelinCaddSoftwarePath = softwareFolderPath.Remove(sftwPos - 1, softwareFolderPath.Length - sftwPos + 1);

            string standardsLookupXmlFilePath = peltelinCaddSoftwarePath + "\\standardsdata\\CADDStandardsLookup.xml";
            return standardsLookupXmlFilePath;
        }
    }
}
