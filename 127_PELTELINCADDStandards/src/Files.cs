/*
 * Looks up CADD file names against the FileMask entries of the standards lookup XML and answers
 * questions about them: whether a name is valid, whether it is critical, which discipline folder
 * it belongs in, its description and its rule name. Most methods come in pairs. One overload
 * reloads the XML from the path given by Utilities on every call, and the other reads an already
 * loaded CADDStandardsLookupXmlData (and CADDStandardsXmlData for rules). Nearly every query first
 * resolves a mask with GetFileMask, then reads the File entry whose FileMask equals that mask
 * exactly. ValidateFiles writes its results into the caller's FileStatus objects instead of
 * returning them.
 */
using PELTELIN.CADD.Standards.Domain;
using PELTELIN.CADD.Standards.Xml.Data;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace PELTELIN.CADD.Standards {
    public class Files {
        /// <summary>
        /// Builds one FileData per File element in document order, or an empty list if there are
        /// none. Every child element and the FileMask attribute must be present, because .Value on
        /// a missing one throws NullReferenceException. CriticalFile and Inactive go through
        /// XmlConvert.ToBoolean, which accepts "true", "false", "1" or "0" and throws
        /// FormatException on anything else.
        /// </summary>
        public static List<FileData> GetFiles() {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement xDocument = XElement.Load(standardsLookupXmlFilePath);
            List<FileData> files = (from xElement1 in xDocument.Elements("Files").Elements("File")
                                    select new FileData {
                                        FileMask = xElement1.Attribute("FileMask").Value,
                                        FileType = xElement1.Element("FileType").Value,
                                        Description = xElement1.Element("Description").Value,
                                        Discipline = xElement1.Element("Discipline").Value,
                                        ModelName = xElement1.Element("ModelName").Value,
                                        CriticalFile = XmlConvert.ToBoolean(xElement1.Element("CriticalFile").Value),
                                        ControlFile = xElement1.Element("ControlFile").Value,
                                        FileGroup = xElement1.Element("FileGroup").Value,
                                        TemplateFile = xElement1.Element("TemplateFile").Value,
                                        SeedFile = xElement1.Element("SeedFile").Value,
                                        Action = xElement1.Element("Action").Value,
                                        SheetOrder = xElement1.Element("SheetOrder").Value,
                                        SheetPrefix = xElement1.Element("SheetPrefix").Value,
                                        DrawingPrefix = xElement1.Element("DrawingPrefix").Value,
                                        Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                    }).ToList();
            return files;
        }

        /// <summary>
        /// This method checks the criticality flag of a file
        /// </summary>
        /// <param name="fileName">File neme</param>
        /// <returns>True is the file is critical. False if it is not</returns>
        public static bool IsCriticalFile(string fileName) {
            // The lookup XML is loaded twice per call, once inside GetFileMask and again here.
            string fileMask = GetFileMask(fileName);
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement xDocument = XElement.Load(standardsLookupXmlFilePath);
            // Entries missing the FileMask attribute or the CriticalFile element are skipped here
            // instead of throwing as in GetFiles. A matching entry whose CriticalFile text is not
            // a valid XML boolean still throws FormatException.
            var Results = xDocument.Elements("Files").Elements("File")
                .Select(xElement1 => new { xElement1, attribute = xElement1.Attribute("FileMask") })
                .Select(a => new { a, xElement2 = a.xElement1.Element("CriticalFile") })
                .Where(a => a.a.attribute != null && a.xElement2 != null && a.a.attribute.Value == fileMask && XmlConvert.ToBoolean(a.xElement2.Value)).Select(a => a.a.xElement1).FirstOrDefault();
            // A file counts as critical when at least one entry with its mask is flagged true.
            // With no such entry, FirstOrDefault yields null and the result is false.
            bool isCritical = Results != null;
            return isCritical;
        }

        /// <summary>
        /// Same test as the overload above, but over preloaded data with no disk reads. Here
        /// CriticalFile is already a bool, so no parsing can fail. The data object, its Files and
        /// FilesList must not be null.
        /// </summary>
        public static bool IsCriticalFile(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData) {
            string fileMask = GetFileMask(fileName, standardsLookupXmlData);
            CADDStandardsLookupXmlData.FileXmlData filesXmlData = standardsLookupXmlData.Files.FilesList.Select(files => new { files, mask = files.FileMask })
                                                                   .Select(a => new { a, a.files.CriticalFile })
                                                                   .Where(a => a.a.mask != null && a.a.mask == fileMask && a.CriticalFile).Select(a => a.a.files).FirstOrDefault();
            bool isCritical = filesXmlData != null;
            return isCritical;
        }

        /// <summary>
        /// The lookup XML is loaded once and reused for every path in the dictionary. ValidFileName
        /// and CorrectFolder are only ever set to true, never reset, so their starting values come
        /// from the caller. Changing properties of the values does not alter the dictionary itself,
        /// so enumerating it stays valid.
        /// </summary>
        public static void ValidateFiles(Dictionary<string, FileStatus> filesDictionary) {
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement lookupXml = XElement.Load(standardsLookupXmlFilePath);
            foreach (KeyValuePair<string, FileStatus> file in filesDictionary) {
                string filePath = file.Key;
                string lookupXmlFileName = Path.GetFileName(filePath);
                // Here the mask is the first match in document order, with no OrderByDescending.
                // When several masks match a name, this can pick a different mask than GetFileMask
                // does for IsValidFileName or IsFileInCorrectDirectory.
                var lookupXmlFileAttribute = lookupXml.Elements("Files").Elements("File")
                    .Select(element => new { element, attribute = element.Attribute("FileMask") })
                    .Where(a => a.attribute != null && Utilities.NamesMatch(a.attribute.Value, lookupXmlFileName));
                string fileMask = lookupXmlFileAttribute.Select(a => a.attribute.Value).FirstOrDefault();
                // Names that match no mask leave all three flags untouched, including
                // CriticalFile.
                if (string.IsNullOrEmpty(fileMask)) {
                    continue;
                }
                file.Value.ValidFileName = true;

                var dnQuery = lookupXml.Elements("Files").Elements("File")
                    .Select(element => new { element, attribute = element.Attribute("FileMask") })
                .Select(a => new { a, element = a.element.Element("Discipline") })
                .Where(a => a.a.attribute != null && a.element != null && a.a.attribute.Value == fileMask);
                var disciplineName = dnQuery.Select(a => a.element.Value).FirstOrDefault();
                // Path.GetDirectoryName returns null for a root path such as "C:\", and the null
                // test below stops ToLower being called on it.
                var directory = Path.GetDirectoryName(filePath);
                // As in IsFileInCorrectDirectory, case is ignored and the short folder name counts too.
                if (disciplineName != null && directory != null && (directory.ToLower().Contains(disciplineName.ToLower()) || directory.ToLower().Contains(GetAlternateDisciplineFolder(disciplineName.ToLower())))) {
                    // For example, discipline "Structures" with directory "C:\Proj\Struct\Dgn"
                    // fails the full-name test. It then passes because
                    // GetAlternateDisciplineFolder("structures") returns "struct", which
                    // "c:\proj\struct\dgn" contains.
                    file.Value.CorrectFolder = true;
                }

                // This is the same critical lookup as IsCriticalFile, reusing the loaded XML.
                // Unlike the two flags above, CriticalFile is assigned false as well as true for
                // every file that has a mask.
                var x = lookupXml.Elements("Files").Elements("File")
                    .Select(xElement1 => new { xElement1, attribute = xElement1.Attribute("FileMask") })
                    .Select(a => new { a, element = a.xElement1.Element("CriticalFile") })
                    .Where(a => a.a.attribute != null && a.element != null && a.a.attribute.Value == fileMask && XmlConvert.ToBoolean(a.element.Value))
                    .Select(a => a.a.xElement1).FirstOrDefault();
                file.Value.CriticalFile = x != null;
            }
        }

        /// <summary>
        /// A name is valid when GetFileMask finds any matching mask, since GetFileMask returns ""
        /// when none matches.
        /// </summary>
        public static bool IsValidFileName(string fileName) {
            bool isMatch = !string.IsNullOrEmpty(GetFileMask(fileName));
            return isMatch;
        }

        /// <summary>
        /// The match is a substring test on the whole lowercased directory, so a discipline name in
        /// any folder of the path counts. For example, "C:\Jobs\Structures\a.dgn" with discipline
        /// "Structures" gives "c:\jobs\structures", which contains "structures", so the result is
        /// true.
        /// </summary>
        public static bool IsFileInCorrectDirectory(string filePath) {
            string filename = Path.GetFileName(filePath);
            string fileMask = GetFileMask(filename);
            if (string.IsNullOrEmpty(fileMask)) {
                return false;
            }

            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement lookupXml = XElement.Load(standardsLookupXmlFilePath);
            string discipline = lookupXml.Elements("Files").Elements("File")
                .Select(element => new { element, attribute = element.Attribute("FileMask") })
                .Select(a => new { a, element = a.element.Element("Discipline") })
                .Where(a => a.a.attribute != null && a.element != null && a.a.attribute.Value == fileMask)
                .Select(a => a.element.Value).FirstOrDefault();
            // The first entry with the mask that has a Discipline element supplies the name. An
            // empty Discipline text returns false, not a match on every path.
            if (string.IsNullOrEmpty(discipline)) {
                return false;
            }
            string fileDirectory = Path.GetDirectoryName(filePath).ToLower();
            if (fileDirectory != null && (fileDirectory.Contains(discipline.ToLower()) || fileDirectory.Contains(GetAlternateDisciplineFolder(discipline.ToLower())))) {
                return true;
            }
            else {
                return false;
            }
        }

        /// <summary>
        /// Works the same as the overload above, but over preloaded lookup data. Entries whose
        /// Discipline is null are skipped, and the next entry with the same mask is tried.
        /// </summary>
        public static bool IsFileInCorrectDirectory(string filePath, CADDStandardsLookupXmlData standardsLookupXmlData) {
            string filename = Path.GetFileName(filePath);
            string fileMask = GetFileMask(filename, standardsLookupXmlData);
            if (string.IsNullOrEmpty(fileMask)) {
                return false;
            }

            string discipline = standardsLookupXmlData.Files.FilesList.Select(files => new { files, mask = files.FileMask })
                                 .Select(a => new { a, a.files.Discipline })
                                 .Where(a => a.a.mask != null && a.a.mask == fileMask && a.Discipline != null).Select(a => a.Discipline).FirstOrDefault();

            if (string.IsNullOrEmpty(discipline)) {
                return false;
            }
            string fileDirectory = Path.GetDirectoryName(filePath).ToLower();
            if (fileDirectory != null && (fileDirectory.Contains(discipline.ToLower()) || fileDirectory.Contains(GetAlternateDisciplineFolder(discipline.ToLower())))) {
                return true;
            }
            else {
                return false;
            }
        }

        /// <summary>
        /// Gets the abbreviated folder name of a discipline
        /// </summary>
        /// <param name="discipline">discipline to abbreviate</param>
        /// <returns>abbreviated discipline</returns>
        public static string GetAlternateDisciplineFolder(string discipline) {
            // Maps a lowercased full discipline name to its short folder name, and every mapped
            // value is lowercase. Unknown names fall through to the default and come back
            // unchanged, in their original case. Both callers pass an already lowercased name, so
            // the returned text can be compared directly against a lowercased directory.
            string expandedDiscipline;
            switch (discipline.ToLower()) {
                case "construction":
                    expandedDiscipline = "const";
                    break;
                case "geotechnical":
                    expandedDiscipline = "geotech";
                    break;
                case "structures":
                    expandedDiscipline = "struct";
                    break;
                case "architectural":
                    expandedDiscipline = "arch";
                    break;
                case "administrative":
                    expandedDiscipline = "admin";
                    break;
                case "signalization":
                    expandedDiscipline = "signals";
                    break;
                case "specifications":
                    expandedDiscipline = "specs";
                    break;
                case "maintenance":
                    expandedDiscipline = "maint";
                    break;
                case "rowmap":
                    expandedDiscipline = "rwmap";
                    break;
                case "symbology":
                    expandedDiscipline = "symb";
                    break;
                case "utilities":
                    expandedDiscipline = "utils";
                    break;
                case "signingandmarking":
                    expandedDiscipline = "signing";
                    break;
                case "materials":
                    expandedDiscipline = "material";
                    break;
                case "trafficoperations":
                    expandedDiscipline = "trafops";
                    break;
                case "landscape":
                    expandedDiscipline = "landscp";
                    break;
                case "bridgeinspection":
                    expandedDiscipline = "brininspect";
                    break;
                case "environmentalmanagement":
                    expandedDiscipline = "emo";
                    break;
                case "pre-estimates":
                    expandedDiscipline = "preestim";
                    break;
                default:
                    expandedDiscipline = discipline;
                    break;
            }
            return expandedDiscipline;
        }

        /// <summary>
        /// Reads the standards XML, not the lookup XML, and takes the first Rule that lists a File
        /// with exactly this mask. The (string) cast turns a missing FileMask attribute into null
        /// instead of throwing. The result is null when no rule matches or the rule has no Name.
        /// </summary>
        public static string GetRuleName(string fileName) {
            string fileMask = GetFileMask(fileName);
            string standardsXmlFilePath = Utilities.GetStandardsXmlFilePath();
            XElement xElement = XElement.Load(standardsXmlFilePath);
            XElement ruleElement = xElement.Elements("Rules").Elements("Rule")
                .Where(xElement1 => xElement1.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)).FirstOrDefault();
            XAttribute ruleNameAttribute = ruleElement?.Attribute("Name");
            string ruleName = ruleNameAttribute?.Value;
            return ruleName;
        }

        /// <summary>
        /// Returns "" when no rule lists the mask, where the file-reading overload returns null.
        /// </summary>
        public static string GetRuleName(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData, CADDStandardsXmlData standardsXmlData) {
            string fileMask = GetFileMask(fileName, standardsLookupXmlData);
            CADDStandardsXmlData.RuleXmlData ruleElement = standardsXmlData.Rules.RulesList.Where(rules => rules.Files.FilesList.Any(files => files.FileMask == fileMask)).FirstOrDefault();
            string ruleName = ruleElement != null ? ruleElement.RuleName : "";
            return ruleName;
        }

        /// <summary>
        /// This method will return file mask of input file name
        /// </summary>
        /// <param name="fileName">Input file name</param>
        /// <returns>file mask</returns>
        public static string GetFileMask(string fileName) {
            // Utilities.NamesMatch decides which masks fit the name. Among several matches, the
            // greatest mask under the default string comparer is chosen. For example, if masks "A"
            // and "B" both match, "B" is returned.
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement xDocument = XElement.Load(standardsLookupXmlFilePath);
            string mask = xDocument.Elements("Files").Elements("File")
                .Select(element => new { element, attribute = element.Attribute("FileMask") })
                .Where(a => a.attribute != null && Utilities.NamesMatch(a.attribute.Value, fileName))
                .OrderByDescending(a => a.attribute.Value).Select(a => a.attribute.Value).FirstOrDefault();

            // An unmatched name yields "" rather than null, which is why callers test the mask
            // with string.IsNullOrEmpty.
            string fileMask = mask != null ? mask : "";

            return fileMask;
        }

        /// <summary>
        /// Applies the same matching and descending-order rule as the overload above to the
        /// preloaded FilesList. Entries with a null FileMask are skipped.
        /// </summary>
        public static string GetFileMask(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData) {
            string fileMask = standardsLookupXmlData.Files.FilesList.Select(files => new { files, mask = files.FileMask })
                              .Where(a => a.mask != null && Utilities.NamesMatch(a.mask, fileName)).OrderByDescending(a => a.mask).Select(a => a.mask)
                              .FirstOrDefault();
            return fileMask != null ? fileMask : "";
        }

        /// <summary>
        /// This method returns file description
        /// </summary>
        /// <param name="filePath">File's full path</param>
        /// <returns>returns file's description which is stored in StandardsLookup xml file</returns>
        public static string GetFileDescription(string filePath) {
            // The result is "" when the name matches no mask. It is null when a mask is found but
            // no entry with it has a Description element, so callers may see either.
            string description = string.Empty;
            string filename = Path.GetFileName(filePath);
            string fileMask = GetFileMask(filename);
            if (string.IsNullOrEmpty(fileMask)) {
                return description;
            }
            string standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement lookupXml = XElement.Load(standardsLookupXmlFilePath);
            description = lookupXml.Elements("Files").Elements("File")
                .Select(element => new { element, attribute = element.Attribute("FileMask") })
                .Select(a => new { a, element = a.element.Element("Description") })
                .Where(a => a.a.attribute != null && a.element != null && a.a.attribute.Value == fileMask)
                .Select(a => a.element.Value).FirstOrDefault();
            return description;
        }

        /// <summary>
        /// Follows the same flow as the overload above over preloaded data. Entries with a null
        /// Description are skipped, and the result is null when none remain.
        /// </summary>
        public static string GetFileDescription(string filePath, CADDStandardsLookupXmlData standardsLookupXmlData) {
            string description = string.Empty;
            string filename = Path.GetFileName(filePath);
            string fileMask = GetFileMask(filename, standardsLookupXmlData);
            if (string.IsNullOrEmpty(fileMask)) {
                return description;
            }

            description =
                standardsLookupXmlData.Files.FilesList.Select(files => new { files, mask = files.FileMask })
                 .Select(a => new { a, a.files.Description })
                 .Where(a => a.a.mask != null && a.Description != null && a.a.mask == fileMask)
                 .Select(a => a.Description).FirstOrDefault();
            return description;
        }
    }
}
