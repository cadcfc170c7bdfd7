/*
 * Checks drawing file names against a CADD standards catalogue. It answers which mask a name
 * matches, whether the file is critical, whether it sits in its discipline's folder, what its
 * description is and which rule lists its mask. Most questions first resolve the name to a mask
 * with GetFileMask, then read other fields from a catalogue entry carrying that exact mask.
 * Several methods come in pairs: one form loads the lookup XML (or the standards XML for rules)
 * from the path given by Utilities on every call, and the other reads already-parsed
 * CADDStandardsLookupXmlData or CADDStandardsXmlData. No state is kept between calls;
 * ValidateFiles is the only method that writes results, into the FileStatus objects it is handed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;
using PELTELIN.CADD.Standards.Xml.Data;

namespace PELTELIN.CADD.Standards
{
    /// <summary>
    /// Holds only static methods and no fields, so each call works from whatever the catalogue
    /// files or the passed-in data contain at that moment.
    /// </summary>
    public class Files
    {

        /// <summary>
        /// Builds one FileData per Files/File entry of the lookup catalogue, in document order,
        /// with no filtering on Inactive or CriticalFile. Every entry must carry the FileMask
        /// attribute and each child element read below. XmlConvert.ToBoolean accepts only "true",
        /// "false", "1" or "0" (surrounding whitespace allowed), so any other CriticalFile or
        /// Inactive text raises a FormatException and no list is returned.
        /// </summary>
        public static List<FileData> GetFiles()
        {
            // The catalogue is reread from disk on each call; XElement.Load returns the root
            // element, so the query below walks root/Files/File.
            string xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            // Load the Standards Lookup XML document
            XElement xDocument = XElement.Load(xmlFilePath);

            // Query the XML document for files
            var files = xDocument.Elements("Files").Elements("File").Select(xElement1 => new FileData
                {
                    FileMask = xElement1.Attribute("FileMask").Value,
                    FileType = xElement1.Element("FileType").Value,
                    Description = xElement1.Element("Description").Value,
                    Discipline = xElement1.Element("Discipline").Value,
                    ModelName = xElement1.Element("ModelName").Value,
                    CriticalFile = System.Xml.XmlConvert.ToBoolean(xElement1.Element("CriticalFile").Value),
                    ControlFile = xElement1.Element("ControlFile").Value,
                    FileGroup = xElement1.Element("FileGroup").Value,
                    TemplateFile = xElement1.Element("TemplateFile").Value,
                    SeedFile = xElement1.Element("SeedFile").Value,
                    Action = xElement1.Element("Action").Value,
                    SheetOrder = xElement1.Element("SheetOrder").Value,
                    SheetPrefix = xElement1.Element("SheetPrefix").Value,
                    DrawingPrefix = xElement1.Element("DrawingPrefix").Value,
                    Inactive = System.Xml.XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                })
                .ToList();

            return files;
        }

        /// <summary>
        /// Matches the name to a mask, then reports true only when an entry with that exact mask
        /// has a CriticalFile element that reads as true the way GetFiles reads it ("true" or "1").
        /// The catalogue file is loaded twice, once inside GetFileMask and once below.
        /// </summary>
        public static bool IsCriticalFile(string fileName)
        {
            // Prepare the wildcard search string
            string fileMask = GetFileMask(fileName);

            // The conditions in the Where clause run left to right with &&, so CriticalFile text
            // is converted only for entries whose mask equals the resolved one, and FirstOrDefault
            // stops at the first such entry flagged true.
            string xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            // Load the Standards Lookup XML document
            XElement xDocument = XElement.Load(xmlFilePath);

            // Find the value of the Criticial File element for the specified file
            var value = xDocument.Elements("Files").Elements("File")
                                 .Select(xElement1 => new {
                                                              xElement1,
                                                              xAttribute = xElement1.Attribute("FileMask")
                                                          })
                                 .Select(s => new
                                         {
                                             s, 
                                             xElement2 = s.xElement1.Element("CriticalFile")
                                         })
                                 .Where(s => s.s.xAttribute != null && 
                                             s.xElement2 != null && 
                                             s.s.xAttribute.Value == fileMask && 
                                             System.Xml.XmlConvert.ToBoolean(s.xElement2.Value))
                                 .Select(s => s.s.xElement1)
                                 .FirstOrDefault();

            // value is the first qualifying File element or null; only its presence matters, so
            // with several entries sharing the mask, any one flagged critical makes the result
            // true.
            return value != null;
        }

        /// <summary>
        /// Same test as the overload above but against catalogue data already in memory, so nothing
        /// is read from disk. The mask comes from the matching GetFileMask overload, and
        /// CriticalFile is already a bool, so no text conversion can fail. An entry counts only
        /// when its FileMask equals the resolved mask exactly.
        /// </summary>
        public static bool IsCriticalFile(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            // Prepare the wildcard search string
            string fileMask = GetFileMask(fileName, standardsLookupXmlData);

            // Find the value of the Criticial File element for the specified file
            var value = standardsLookupXmlData.Files.FilesList
                                              .Select(files => new
                                                               {
                                                                  files,
                                                                   mask = files.FileMask
                                                               })
                                              .Select(s => new
                                                           {
                                                               s,
                                                               criticalFile = s.files.CriticalFile
                                                           })
                                              .Where(s => s.s.mask != null && s.s.mask == fileMask && s.criticalFile)
                                              .Select(s => s.s.files)
                                              .FirstOrDefault();
            
            return value != null;
        }

        /// <summary>
        /// Fills in each FileStatus held in the dictionary, keyed by file path, from one load of
        /// the lookup catalogue. Names that match no mask are skipped and their status is left as
        /// it was. For a matched name, ValidFileName and CorrectFolder are only ever set to true,
        /// never cleared, while CriticalFile is always overwritten. The FileStatus objects are
        /// changed in place, so the caller sees the results without a return value.
        /// </summary>
        public static void ValidateFiles(Dictionary<string, FileStatus> filesDictionary)
        {
            string xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            // Load the Standards Lookup XML document
            XElement xmlElementDocument = XElement.Load(xmlFilePath);

            // Setting properties on pair.Value during enumeration changes only the FileStatus
            // objects, not the dictionary; adding or removing keys inside this loop would make the
            // enumerator throw.
            foreach (KeyValuePair<string, FileStatus> pair in filesDictionary)
            {
                string fileName = pair.Key;
                // Only the file name part is matched against masks; the directory is used later
                // for the folder test. Unlike GetFileMask, the mask chosen below is the first
                // match in document order, with no descending sort, so where several masks match
                // one name, this method and GetFileMask can settle on different masks.
                string fileTitle = Path.GetFileName( fileName );

                // Prepare the wildcard search string
                string fileMask = xmlElementDocument.Elements("Files").Elements("File")
                                                    .Select(element => new
                                                                       {
                                                                          element,
                                                                           xAttribute = element.Attribute("FileMask")
                                                                       })
                                                    .Where(s => s.xAttribute != null && Utilities.NamesMatch(s.xAttribute.Value, fileTitle))
                                                    .Select(s => s.xAttribute.Value)
                                                    .FirstOrDefault();

                // A null or empty mask means no catalogue entry matches, so none of the three
                // flags is touched for this file.
                if (string.IsNullOrEmpty( fileMask ))
                {
                    continue;
                }

                // The file name is valid.
                pair.Value.ValidFileName = true;

                // Find a matching Discipline for this file
                string discipline = xmlElementDocument.Elements("Files").Elements("File")
                                                      .Select(element => new
                                                                         {
                                                                            element,
                                                                             xAttribute = element.Attribute("FileMask")
                                                                         })
                                                      .Select(s => new
                                                                   {
                                                                       s,
                                                                       xAttribute = s.element.Element("Discipline")
                                                                   })
                                                      .Where(s => s.s.xAttribute != null && s.xAttribute != null && s.s.xAttribute.Value == fileMask)
                                                      .Select(s => s.xAttribute.Value)
                                                      .FirstOrDefault();

                // The discipline comes from the first entry whose FileMask equals the mask exactly
                // and that has a Discipline element; it stays null if none does, and then
                // CorrectFolder is left alone. GetDirectoryName returns null for a root path,
                // which the null check below also covers.
                string filePath = Path.GetDirectoryName( fileName );

                // As in IsFileInCorrectDirectory, this check is case-insensitive and also accepts
                // the short alias from GetAlternateDisciplineFolder, so a folder such as "arch"
                // counts here for "Architectural".
                if ( discipline != null && filePath != null &&
                     ( filePath.ToLower().Contains( discipline.ToLower() ) ||
                       filePath.ToLower().Contains( GetAlternateDisciplineFolder( discipline.ToLower() ) ) ) )
                {
                    // The file is in the accurate folder.
                    pair.Value.CorrectFolder = true;
                }

                // Find the value of the Criticial File element for the specified file
                XElement value = xmlElementDocument.Elements("Files").Elements("File")
                                                   .Select(xElement1 => new {
                                                                                xElement1,
                                                                                 xAttribute = xElement1.Attribute("FileMask")
                                                                            })
                                                   .Select(s => new
                                                                {
                                                                    s, 
                                                                    xElement2 = s.xElement1.Element("CriticalFile")
                                                                })
                                                   .Where(s => s.s.xAttribute != null && 
                                                               s.xElement2 != null && 
                                                               s.s.xAttribute.Value == fileMask && 
                                                               System.Xml.XmlConvert.ToBoolean(s.xElement2.Value))
                                                   .Select(s => s.s.xElement1)
                                                   .FirstOrDefault();

                // Becomes true only when an entry with this exact mask has CriticalFile text that
                // XmlConvert reads as true; otherwise it is set to false, even if it was true
                // before.
                pair.Value.CriticalFile = (value != null);

            }

        }

        /// <summary>
        /// Passes the name as given, path and all, to GetFileMask, which loads the catalogue
        /// itself; true means some mask matched, since GetFileMask returns an empty string, not
        /// null, when none does.
        /// </summary>
        public static bool IsValidFileName(string fileName)
        {
            // Find a matching file mask
            string fileMask = GetFileMask(fileName);

            // Check if any mask was returned
            if (string.IsNullOrEmpty(fileMask))
            {
                // The file name is invalid.
                return false;
            }
            // The file name is valid.
            return true;
        }

        /// <summary>
        /// Answers whether the file sits under a folder named for its discipline. The name part is
        /// resolved to a mask, and the discipline is read from the first entry with that exact mask
        /// and a Discipline element. The lowered directory path is then searched for the lowered
        /// discipline or its short alias. The catalogue is loaded twice, once inside GetFileMask
        /// and once below.
        /// </summary>
        public static bool IsFileInCorrectDirectory(string filePath)
        {
            string fileTitle = Path.GetFileName(filePath);
            // Only the name part goes to GetFileMask here, whereas IsValidFileName passes its
            // argument unchanged.
            string fileMask = GetFileMask(fileTitle);
            
            if (string.IsNullOrEmpty(fileMask))
            {
                return false;
            }

            string xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            // Load the Standards Lookup XML document
            XElement xDocument = XElement.Load(xmlFilePath);

            // Find a matching discipline setting
            string discipline = xDocument.Elements("Files").Elements("File")
                                         .Select(element => new
                                                            {
                                                               element,
                                                                xAttribute = element.Attribute("FileMask")
                                                            })
                                         .Select(s => new
                                                      {
                                                          s,
                                                          xAttribute = s.element.Element("Discipline")
                                                      })
                                         .Where(s => s.s.xAttribute != null && s.xAttribute != null && s.s.xAttribute.Value == fileMask)
                                         .Select(s => s.xAttribute.Value)
                                         .FirstOrDefault();

            // A missing or empty discipline means the folder cannot be checked, so the method
            // answers false.
            if (string.IsNullOrEmpty(discipline))
            {
                // The file name is invalid.
                return false;
            }

            string checkFilePath = Path.GetDirectoryName(filePath).ToLower();
            
            // Both tests are plain substring searches over the whole lowered directory path, so
            // the text can appear in any segment. For example, with discipline "Structures", the
            // path "c:\job\struct\sheets" passes through the alias "struct", and
            // "c:\job\structures" passes through the full name.
            if (checkFilePath != null && ( checkFilePath.Contains(discipline.ToLower()) ||
                                           checkFilePath.Contains(GetAlternateDisciplineFolder(discipline.ToLower()))))
            {
                // The file is in the correct folder.
                return true;
            }

            // The file is not in the correct folder.
            return false;
        }

        /// <summary>
        /// In-memory counterpart of the method above, with the same mask, discipline and folder
        /// steps. The mask comes from the data-based GetFileMask, and the discipline from the first
        /// entry in FilesList with that exact mask and a non-null Discipline, so no file is loaded.
        /// </summary>
        public static bool IsFileInCorrectDirectory(string filePath, CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            string fileTitle = Path.GetFileName(filePath);
            string fileMask = GetFileMask(fileTitle, standardsLookupXmlData);

            if (string.IsNullOrEmpty(fileMask))
            {
                return false;
            }

            // Find a matching discipline setting
            string discipline = standardsLookupXmlData.Files.FilesList
                                                              .Select(files => new
                                                                               {
                                                                                  files,
                                                                                   mask = files.FileMask
                                                                               })
                                                              .Select(s => new
                                                                           {
                                                                               s,
                                                                               discipline = s.files.Discipline
                                                                           })
                                                              .Where(s => s.s.mask != null &&
                                                                          s.s.mask == fileMask &&
                                                                          s.discipline != null)
                                                              .Select(s => s.discipline)
                                                              .FirstOrDefault();

            if (string.IsNullOrEmpty(discipline))
            {
                // The file name is invalid.
                return false;
            }

            string checkFilePath = Path.GetDirectoryName(filePath).ToLower();

            if (checkFilePath != null && (checkFilePath.Contains(discipline.ToLower()) ||
                                          checkFilePath.Contains(GetAlternateDisciplineFolder(discipline.ToLower()))))
            {
                // The file is in the correct folder.
                return true;
            }

            // The file is not in the correct folder.
            return false;
        }

        /// <summary>
        /// Maps a discipline name, compared without regard to case, to a shorter folder name that
        /// the folder checks accept in place of the full name. For example, "Structures" or
        /// "STRUCTURES" gives "struct", and "Pre-Estimates" gives "preestim". The argument must not
        /// be null, since ToLower is called on it.
        /// </summary>
        public static string GetAlternateDisciplineFolder(string discipline)
        {
            switch (discipline.ToLower())
            {
                case "administrative":
                    return "admin";
                case "architectural":
                    return "arch";
                case "bridgeinspection":
                    return "brininspect";
                case "construction":
                    return "const";
                case "environmentalmanagement":
                    return "emo";
                case "geotechnical":
                    return "geotech";
                case "landscape":
                    return "landscp";
                case "maintenance":
                    return "maint";
                case "materials":
                    return "material";
                case "pre-estimates":
                    return "preestim";
                case "rowmap":
                    return "rwmap";
                case "signalization":
                    return "signals";
                case "signingandmarking":
                    return "signing";
                case "specifications":
                    return "specs";
                case "structures":
                    return "struct";
                case "symbology":
                    return "symb";
                case "trafficoperations":
                    return "trafops";
                case "utilities":
                    return "utils";
                default:
                    // An unlisted discipline comes back exactly as passed, not lowered; callers
                    // here pass a lowered name, so for such a discipline the alias test in the
                    // folder checks repeats the full-name test.
                    return discipline;
            }
        }

        /// <summary>
        /// Returns the Name attribute of the first rule, in document order, whose own Files/File
        /// list holds an entry with a FileMask equal to the resolved mask. Rules live in the
        /// standards XML, a different file from the lookup catalogue that GetFileMask reads, so two
        /// files are loaded per call. The result is null when no rule lists the mask or the
        /// matching rule has no Name attribute, unlike the data overload, which returns an empty
        /// string.
        /// </summary>
        public static string GetRuleName(string fileName)
        {
            // Find a matching file mask
            string fileMask = GetFileMask(fileName);

            string xmlFilePath = Utilities.GetStandardsXmlFilePath();

            // Load the Standards XML document
            XElement xDocument = XElement.Load(xmlFilePath);

            // Casting the XAttribute to string yields null for a File without a FileMask attribute
            // instead of throwing, so such entries simply do not match.
            XElement rule = xDocument.Elements("Rules").Elements("Rule")
                                     .Where(xElement => xElement.Elements("Files").Elements("File")
                                                                .Where(xElement2 => (string) xElement2.Attribute("FileMask") == fileMask).Any()).FirstOrDefault();

            var nameAttribute = rule?.Attribute("Name");
            var name = nameAttribute?.Value;

            return name;
        }

        /// <summary>
        /// Same lookup as above over parsed standards data. Every rule is expected to have a
        /// non-null Files.FilesList, and RuleName is returned as stored, or an empty string when no
        /// rule lists the mask.
        /// </summary>
        public static string GetRuleName(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData, CADDStandardsXmlData standardsXmlData)
        {
            // Find a matching file mask
            string fileMask = GetFileMask(fileName, standardsLookupXmlData);

            var rule = standardsXmlData.Rules.RulesList.Where(rules => rules.Files.FilesList.Where(
                                                                          files => files.FileMask == fileMask).Any()).FirstOrDefault();

            return rule != null ? rule.RuleName : "";
        }

        /// <summary>
        /// Resolves a file name to the catalogue mask it matches, using Utilities.NamesMatch for
        /// the comparison and ignoring entries without a FileMask attribute. When several masks
        /// match, they are sorted in descending order with the default string comparer and the
        /// highest one wins, so the choice does not depend on their order in the file. The lookup
        /// catalogue is loaded on every call.
        /// </summary>
        public static string GetFileMask(string fileName)
        {
            string xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            // Get the roor of the Standards Lookup XML document
            XElement xDocument = XElement.Load(xmlFilePath);

            // Find the file mask that matches the file name
            string fileMask = xDocument.Elements("Files").Elements("File")
                                       .Select(element => new
                                                          {
                                                             element,
                                                             xAttribute = element.Attribute("FileMask")
                                                          })
                                       .Where(s => s.xAttribute != null && Utilities.NamesMatch(s.xAttribute.Value, fileName))
                                       .OrderByDescending(s => s.xAttribute.Value)
                                       .Select(s => s.xAttribute.Value)
                                       .FirstOrDefault();

            // No match gives an empty string rather than null, which callers test with
            // IsNullOrEmpty.
            return fileMask != null ? fileMask : "";
        }

        /// <summary>
        /// Same selection as the overload above, including the descending sort, over FilesList in
        /// memory; entries with a null FileMask are skipped, and no match yields an empty string.
        /// </summary>
        public static string GetFileMask(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            // Get the file mask from the XML Data
            string fileMask = standardsLookupXmlData.Files.FilesList
                                                     .Select(files => new
                                                                      {
                                                                         files,
                                                                          mask = files.FileMask
                                                                      })
                                                     .Where(s => s.mask != null && Utilities.NamesMatch(s.mask, fileName))
                                                     .OrderByDescending(s => s.mask)
                                                     .Select(s => s.mask)
                                                     .FirstOrDefault();

            return fileMask != null ? fileMask : "";
        }

        /// <summary>
        /// Takes a full path, resolves the mask from its file name only, then returns the
        /// Description element text of the first entry with that exact mask. An empty string comes
        /// back when no mask matches, but null when a mask matches and no entry with it has a
        /// Description element, so both values can reach the caller.
        /// </summary>
        public static string GetFileDescription(string filePath)
        {
            // Starts empty so that a name with no matching mask returns an empty string without
            // loading the catalogue a second time.
            string sDescription = string.Empty;
            string fileTitle = Path.GetFileName(filePath);
            // Find a matching file mask
            string fileMask = GetFileMask(fileTitle);
            if (string.IsNullOrEmpty(fileMask))
            {
                return sDescription;
            }

            string xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            // Load the Standards Lookup XML document
            XElement xDocument = XElement.Load(xmlFilePath);

            // Get the Description attribute from the XML Document
            sDescription = xDocument.Elements("Files").Elements("File")
                                    .Select(element => new
                                                      {
                                                          element,
                                                          xAttribute = element.Attribute("FileMask")
                                                       })
                                    .Select(s => new
                                                 {
                                                     s,
                                                    xAttribute = s.element.Element("Description")
                                                 })
                                    .Where(s => s.s.xAttribute != null && s.xAttribute != null && s.s.xAttribute.Value == fileMask)
                                    .Select(s => s.xAttribute.Value)
                                    .FirstOrDefault();
            return sDescription;
        }

        /// <summary>
        /// In-memory version of GetFileDescription: an empty string when no mask matches, and null
        /// when no entry with the mask has a non-null Description.
        /// </summary>
        public static string GetFileDescription(string filePath, CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            string sDescription = string.Empty;
            string fileTitle = Path.GetFileName(filePath);
            // Find a matching file mask
            string fileMask = GetFileMask(fileTitle, standardsLookupXmlData);
            if (string.IsNullOrEmpty(fileMask))
            {
                return sDescription;
            }

            // Get the Description attribute from the XML Data
            sDescription = standardsLookupXmlData.Files.FilesList
                                                      .Select(files => new
                                                                       {
                                                                           files,
                                                                           mask = files.FileMask
                                                                       })
                                                      .Select(s => new
                                                                   {
                                                                       s,
                                                                       description = s.files.Description
                                                                   })
                                                      .Where(s => s.s.mask != null && s.description != null && s.s.mask == fileMask)
                                                      .Select(s => s.description)
                                                      .FirstOrDefault();
            return sDescription;
        }

    }
}
