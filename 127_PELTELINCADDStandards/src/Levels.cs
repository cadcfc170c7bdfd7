/*
 * Reads CAD level definitions from two XML standards files and turns them into LevelData,
 * MsLevelData and ConnectLevelData records, or into yes/no answers. Methods with no file-name
 * argument read the flat Levels/Level list of the file from
 * Utilities.GetStandardsLookupXmlFilePath. File-name methods first turn the name into a mask with
 * Files.GetFileMask. They then load the file from Utilities.GetStandardsXmlFilePath, or a path the
 * caller passes, take the first Rules/Rule whose Files/File list holds that mask, and read only
 * that rule's Levels/Level children. Overloads taking CADDStandardsLookupXmlData or
 * CADDStandardsXmlData query those objects instead of reading a file, while the other methods load
 * the XML from disk again on every call.
 */
using PELTELIN.CADD.Standards.Domain;
using PELTELIN.CADD.Standards.Xml.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace PELTELIN.CADD.Standards
{
    /// <summary>
    /// Static-only class with no fields, so calls share no state and may be made in any order. The
    /// cost is one full XML load per file-based call.
    /// </summary>
    public class Levels
    {
        /// <summary>
        /// Returns the LevelName attribute of each Level in document order, keeping duplicates.
        /// This is the one full-list method that checks for nulls, so malformed Level entries are
        /// skipped rather than throwing.
        /// </summary>
        public static List<string> GetLevelNames(bool includeInactive = true)
        {
            string caddLevelStandardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            // XElement.Load reads the whole file and throws if the path is missing or the XML is
            // malformed. Nothing is cached, so changes on disk show up on the next call.
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<string> levels;

            if (includeInactive)
            {
                // A Level without a LevelName attribute is dropped. The Inactive element is
                // neither read nor required on this path.
                levels = (from xElement1 in root.Elements("Levels").Elements("Level")
                          let xAttribute = xElement1.Attribute("LevelName")
                          where xAttribute != null
                          select xAttribute.Value).ToList();
            }
            else
            {
                // Here a Level must have both an Inactive element and a LevelName, so a Level with
                // no Inactive element is dropped rather than treated as active.
                // XmlConvert.ToBoolean accepts only "true", "false", "1" or "0" (surrounding
                // whitespace allowed) and throws FormatException on text such as "True" or "yes".
                levels = (from xElement1 in root.Elements("Levels").Elements("Level")
                          let xElement = xElement1.Element("Inactive")
                          let xAttribute = xElement1.Attribute("LevelName")
                          where xElement != null && xAttribute != null && !XmlConvert.ToBoolean(xElement.Value)
                          select xAttribute.Value).ToList();
            }

            return levels;
        }


        /// <summary>
        /// Builds full LevelData records from the lookup file's Levels/Level list. Unlike
        /// GetLevelNames there are no null guards, so a Level missing the LevelName attribute or
        /// any of the eight child elements read below throws NullReferenceException.
        /// </summary>
        public static List<LevelData> GetLevels(bool includeInactive = true)
        {
            string caddLevelStandardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<LevelData> levels;

            if (includeInactive)
            {
                // ToList runs the whole query at once, so any missing element or bad value raises
                // its exception here and no partial list is returned.
                levels = (from xElement1 in root.Elements("Levels").Elements("Level")
                          select new LevelData
                          {
                              // Booleans go through XmlConvert.ToBoolean and Transparency through
                              // XmlConvert.ToInt32. For example "1" gives true and "40" gives 40,
                              // while "40%" or an empty Transparency element throws
                              // FormatException.
                              LevelName = xElement1.Attribute("LevelName").Value,
                              Description = xElement1.Element("Description").Value,
                              SubGroup = xElement1.Element("SubGroup").Value,
                              IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                              IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                              IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                              Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                              Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                              Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                          }).ToList();
            }
            else
            {
                // The where clause reads Inactive before the projection runs, so inactive entries
                // are dropped early. Every kept entry must still carry all the child elements the
                // projection reads.
                levels = (from xElement1 in root.Elements("Levels").Elements("Level")
                          where XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false
                          select new LevelData
                          {
                              LevelName = xElement1.Attribute("LevelName").Value,
                              Description = xElement1.Element("Description").Value,
                              SubGroup = xElement1.Element("SubGroup").Value,
                              IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                              IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                              IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                              Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                              Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                              Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                          }).ToList();
            }

            return levels;
        }


        /// <summary>
        /// Forwards to GetLevelsByFileName with the same flag. Despite sharing its name with the
        /// parameterless-file GetLevels, it reads the rule-based standards file, not the lookup
        /// file.
        /// </summary>
        public static List<LevelData> GetLevels(string fileName, bool includeInactive = true)
        {
            List<LevelData> levels = GetLevelsByFileName(fileName, includeInactive);
            return levels;
        }


        /// <summary>
        /// Finds the levels that apply to one drawing file. The file name becomes a mask, the first
        /// rule that lists that mask is chosen, and that rule's Level entries become LevelData in
        /// document order. Returns an empty list, never null, when no rule matches.
        /// </summary>
        public static List<LevelData> GetLevelsByFileName(string fileName, bool includeInactive = true)
        {
            List<LevelData> levels = new List<LevelData>();
            // Masks are matched with ordinary string equality, so case and spelling must agree
            // exactly with the FileMask attributes in the XML.
            string fileMask = Files.GetFileMask(fileName);

            // This is the standards file, not the lookup file read by GetLevels(bool). The two
            // files can hold different Level sets.
            string caddLevelStandardsFilePath = Utilities.GetStandardsXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            // The (string) cast gives null for a File with no FileMask attribute, so such entries
            // do not match a non-null mask. FirstOrDefault keeps only the first matching rule: if
            // two rules list the same mask, the later one is ignored. A matching rule with no
            // Levels section yields an empty list rather than null.
            List<XElement> rules = root.Elements("Rules").Elements("Rule")
                                     .Where(xElement =>
                                            xElement.Elements("Files").Elements("File")
                                                .Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                     .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                     .FirstOrDefault();

            // Null means no rule listed the mask. The method then returns the empty list created
            // at the top.
            if (rules != null)
            {
                foreach (var rule in rules)
                {
                    // With includeInactive every entry is added. Otherwise an entry is added only
                    // when its Inactive text parses to false, and a missing Inactive element
                    // throws.
                    if (includeInactive)
                    {
                        // Same field mapping as GetLevels. Every Level in the chosen rule needs
                        // the LevelName attribute and all eight child elements, or this throws.
                        LevelData level = new LevelData
                        {
                            LevelName = rule.Attribute("LevelName").Value,
                            Description = rule.Element("Description").Value,
                            SubGroup = rule.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                        };

                        levels.Add(level);
                    }
                    else if (XmlConvert.ToBoolean(rule.Element("Inactive").Value) == false)
                    {
                        // Identical projection to the branch above. Any change to the field
                        // mapping has to be made in both places, and in the overload that takes an
                        // explicit path.
                        LevelData level = new LevelData
                        {
                            LevelName = rule.Attribute("LevelName").Value,
                            Description = rule.Element("Description").Value,
                            SubGroup = rule.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                        };

                        levels.Add(level);
                    }
                }
            }

            return levels;

        }


        /// <summary>
        /// Same rule lookup and mapping as GetLevelsByFileName(string, bool), but the caller
        /// supplies the standards file path. The inactive filter is written as an early continue,
        /// which selects the same entries as the two-branch form.
        /// </summary>
        public static List<LevelData> GetLevelsByFileName(string fileName, string standardsXmlFilePath, bool includeInactive = true)
        {
            List<LevelData> levels = new List<LevelData>();
            string fileMask = Files.GetFileMask(fileName);

            // The path is used as given, with no call to Utilities. A missing or malformed file
            // throws from XElement.Load.
            XElement root = XElement.Load(standardsXmlFilePath);

            List<XElement> rules = root.Elements("Rules").Elements("Rule")
                                     .Where(xElement =>
                                            xElement.Elements("Files").Elements("File")
                                                .Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                     .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                     .FirstOrDefault();

            if (rules != null)
            {
                foreach (var rule in rules)
                {
                    // Inactive is only checked when inactive entries are excluded. When
                    // includeInactive is true, the projection below still parses Inactive, so a
                    // bad value throws there instead.
                    if (!includeInactive && XmlConvert.ToBoolean(rule.Element("Inactive").Value))
                        continue;
                    LevelData level = new LevelData
                    {
                        LevelName = rule.Attribute("LevelName").Value,
                        Description = rule.Element("Description").Value,
                        SubGroup = rule.Element("SubGroup").Value,
                        IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                        IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                        IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                        Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                        Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                        Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                    };

                    levels.Add(level);
                }
            }

            return levels;
        }


        /// <summary>
        /// Looks up one Level in the lookup file by name without regard to case, returning the
        /// first match or null if none exists. For example, "road-edge" finds a Level named
        /// "ROAD-EDGE".
        /// </summary>
        public static LevelData GetLevel(string levelName)
        {
            string caddLevelStandardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            // ToLower uses the current culture and is applied to both sides for each element.
            // Every Level scanned must have a LevelName attribute, and a null levelName throws
            // once at least one Level exists.
            LevelData level = (from xElement1 in root.Elements("Levels").Elements("Level")
                               where xElement1.Attribute("LevelName").Value.ToLower() == levelName.ToLower()
                               select new LevelData
                               {
                                   // The returned LevelName is the spelling stored in the XML, not
                                   // the caller's casing.
                                   LevelName = xElement1.Attribute("LevelName").Value,
                                   Description = xElement1.Element("Description").Value,
                                   SubGroup = xElement1.Element("SubGroup").Value,
                                   IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                   IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                   IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                   Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                   Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                   Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                               }).FirstOrDefault();

            return level;
        }


        /// <summary>
        /// In-memory form of GetLevel: it searches the already-loaded lookup data with the same
        /// case-insensitive first-match rule and copies each field into a new LevelData. Changing
        /// the result does not alter the entry in standardsLookupXmlData.
        /// </summary>
        public static LevelData GetLevel(string levelName, CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            // An entry whose LevelName is null throws at ToLower, as does a null levelName when
            // the list is not empty.
            LevelData level = (from levels in standardsLookupXmlData.Levels.LevelsList
                               where levels.LevelName.ToLower() == levelName.ToLower()
                               select new LevelData
                               {
                                   LevelName = levels.LevelName,
                                   Description = levels.Description,
                                   SubGroup = levels.SubGroup,
                                   IsByLevelColor = levels.IsByLevelColor,
                                   IsByLevelWeight = levels.IsByLevelWeight,
                                   IsByLevelLineStyle = levels.IsByLevelLineStyle,
                                   Transparency = levels.Transparency,
                                   Plot = levels.Plot,
                                   Inactive = levels.Inactive
                               }).FirstOrDefault();

            return level;
        }


        /// <summary>
        /// Lists the MS level mapping for each lookup-file Level whose MsLevel child has a
        /// non-empty LevelName. The name and LevelNumber come from the MsLevel element, while the
        /// other fields come from the parent Level. LevelNumber stays a string exactly as written
        /// in the XML.
        /// </summary>
        public static List<MsLevelData> GetMsLevels(bool includeInactive = true)
        {
            string caddLevelStandardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<MsLevelData> msLevels;

            if (includeInactive)
            {
                // Every Level must have an MsLevel element with a LevelName attribute, or the
                // query throws. An empty name only filters the entry out.
                msLevels = (from xElement1 in root.Elements("Levels").Elements("Level")
                            where xElement1.Element("MsLevel").Attribute("LevelName").Value != ""
                            select new MsLevelData
                            {
                                // The LevelName returned is the MsLevel name, not the parent
                                // Level's own LevelName attribute.
                                LevelName = xElement1.Element("MsLevel").Attribute("LevelName").Value,
                                LevelNumber = xElement1.Element("MsLevel").Element("LevelNumber").Value,
                                Description = xElement1.Element("Description").Value,
                                SubGroup = xElement1.Element("SubGroup").Value,
                                IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                            }).ToList();
            }
            else
            {
                // && evaluates left to right, so an inactive Level is rejected before MsLevel is
                // read. An inactive entry lacking MsLevel therefore does not throw here, although
                // it would with includeInactive true.
                msLevels = (from xElement1 in root.Elements("Levels").Elements("Level")
                            where XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false && xElement1.Element("MsLevel").Attribute("LevelName").Value != ""
                            select new MsLevelData
                            {
                                LevelName = xElement1.Element("MsLevel").Attribute("LevelName").Value,
                                LevelNumber = xElement1.Element("MsLevel").Element("LevelNumber").Value,
                                Description = xElement1.Element("Description").Value,
                                SubGroup = xElement1.Element("SubGroup").Value,
                                IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                            }).ToList();
            }

            return msLevels;
        }


        /// <summary>
        /// Rule-based form of GetMsLevels: it uses the first rule whose Files list holds the mask
        /// of fileName, and returns an empty list when no rule matches.
        /// </summary>
        public static List<MsLevelData> GetMsLevelsByFileName(string fileName, bool includeInactive = true)
        {
            List<MsLevelData> msLevels = new List<MsLevelData>();
            string fileMask = Files.GetFileMask(fileName);

            string caddLevelStandardsFilePath = Utilities.GetStandardsXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            // Same first-match rule selection as GetLevelsByFileName. Only the first rule listing
            // the mask contributes.
            List<XElement> rules = root.Elements("Rules").Elements("Rule")
                                     .Where(xElement =>
                                            xElement.Elements("Files").Elements("File")
                                                .Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                     .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                     .FirstOrDefault();

            if (rules != null)
            {
                foreach (var rule in rules)
                {
                    // An entry with an empty MsLevel name fails this test and also the else-if
                    // below, so it is dropped whatever includeInactive is. With includeInactive
                    // false only the else-if runs, and it also requires Inactive to parse to
                    // false.
                    if (includeInactive && rule.Element("MsLevel").Attribute("LevelName").Value != "")
                    {
                        MsLevelData msLevel = new MsLevelData
                        {
                            LevelName = rule.Element("MsLevel").Attribute("LevelName").Value,
                            LevelNumber = rule.Element("MsLevel").Element("LevelNumber").Value,
                            Description = rule.Element("Description").Value,
                            SubGroup = rule.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                        };

                        msLevels.Add(msLevel);
                    }
                    else if (XmlConvert.ToBoolean(rule.Element("Inactive").Value) == false && rule.Element("MsLevel").Attribute("LevelName").Value != "")
                    {
                        // The else-if branch builds the same record as the branch above. The two
                        // must be changed together.
                        MsLevelData msLevel = new MsLevelData
                        {
                            LevelName = rule.Element("MsLevel").Attribute("LevelName").Value,
                            LevelNumber = rule.Element("MsLevel").Element("LevelNumber").Value,
                            Description = rule.Element("Description").Value,
                            SubGroup = rule.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                        };

                        msLevels.Add(msLevel);
                    }
                }
            }

            return msLevels;
        }


        /// <summary>
        /// Same pattern as GetMsLevels, but keyed on the ConnectLevel child: only Levels whose
        /// ConnectLevel LevelName is non-empty are returned. The name and LevelNumber come from
        /// ConnectLevel and the other fields from the parent Level.
        /// </summary>
        public static List<ConnectLevelData> GetConnectLevels(bool includeInactive = true)
        {
            string caddLevelStandardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<ConnectLevelData> connectLevels;

            if (includeInactive)
            {
                // Every Level needs a ConnectLevel element with a LevelName attribute, or the
                // query throws.
                connectLevels = (from xElement1 in root.Elements("Levels").Elements("Level")
                                 where xElement1.Element("ConnectLevel").Attribute("LevelName").Value != ""
                                 select new ConnectLevelData
                                 {
                                     LevelName = xElement1.Element("ConnectLevel").Attribute("LevelName").Value,
                                     LevelNumber = xElement1.Element("ConnectLevel").Element("LevelNumber").Value,
                                     Description = xElement1.Element("Description").Value,
                                     SubGroup = xElement1.Element("SubGroup").Value,
                                     IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                     IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                     IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                     Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                     Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                     Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                 }).ToList();
            }
            else
            {
                // Inactive is tested first, so inactive entries are rejected before ConnectLevel
                // is read.
                connectLevels = (from xElement1 in root.Elements("Levels").Elements("Level")
                                 where XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false && xElement1.Element("ConnectLevel").Attribute("LevelName").Value != ""
                                 select new ConnectLevelData
                                 {
                                     LevelName = xElement1.Element("ConnectLevel").Attribute("LevelName").Value,
                                     LevelNumber = xElement1.Element("ConnectLevel").Element("LevelNumber").Value,
                                     Description = xElement1.Element("Description").Value,
                                     SubGroup = xElement1.Element("SubGroup").Value,
                                     IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                     IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                     IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                     Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                     Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                     Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                 }).ToList();
            }

            return connectLevels;
        }


        /// <summary>
        /// Rule-based form of GetConnectLevels: it takes the first rule whose Files list contains
        /// the file's mask and maps its Level entries that have a non-empty ConnectLevel name.
        /// </summary>
        public static List<ConnectLevelData> GetConnectLevelsByFileName(string fileName, bool includeInactive = true)
        {
            List<ConnectLevelData> connectLevels = new List<ConnectLevelData>();
            string fileMask = Files.GetFileMask(fileName);

            string caddLevelStandardsFilePath = Utilities.GetStandardsXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<XElement> rules = root.Elements("Rules").Elements("Rule")
                                     .Where(xElement =>
                                            xElement.Elements("Files").Elements("File")
                                                .Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                     .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                     .FirstOrDefault();

            if (rules != null)
            {
                foreach (var rule in rules)
                {
                    // An empty ConnectLevel name drops the entry in both branches. For example,
                    // with includeInactive true and an empty name, the first test fails and the
                    // else-if fails on the same condition.
                    if (includeInactive && rule.Element("ConnectLevel").Attribute("LevelName").Value != "")
                    {
                        ConnectLevelData connectLevel = new ConnectLevelData
                        {
                            LevelName = rule.Element("ConnectLevel").Attribute("LevelName").Value,
                            LevelNumber = rule.Element("ConnectLevel").Element("LevelNumber").Value,
                            Description = rule.Element("Description").Value,
                            SubGroup = rule.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                        };

                        connectLevels.Add(connectLevel);
                    }
                    else if (XmlConvert.ToBoolean(rule.Element("Inactive").Value) == false && rule.Element("ConnectLevel").Attribute("LevelName").Value != "")
                    {
                        ConnectLevelData connectLevel = new ConnectLevelData
                        {
                            LevelName = rule.Element("ConnectLevel").Attribute("LevelName").Value,
                            LevelNumber = rule.Element("ConnectLevel").Element("LevelNumber").Value,
                            Description = rule.Element("Description").Value,
                            SubGroup = rule.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(rule.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(rule.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(rule.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(rule.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(rule.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(rule.Element("Inactive").Value)
                        };

                        connectLevels.Add(connectLevel);
                    }
                }
            }

            return connectLevels;
        }


        /// <summary>
        /// In-memory twin of GetConnectLevelsByFileName: it reads the rule list from
        /// standardsXmlData and derives the mask through the lookup data, so no file is opened and
        /// nothing is reloaded between calls.
        /// </summary>
        public static List<ConnectLevelData> GetConnectLevelsByFileName(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData, CADDStandardsXmlData standardsXmlData, bool includeInactive = true)
        {
            List<ConnectLevelData> connectLevels = new List<ConnectLevelData>();
            // This GetFileMask overload takes the lookup data object. Its result must match the
            // FileMask values in standardsXmlData for any rule to be found.
            string fileMask = Files.GetFileMask(fileName, standardsLookupXmlData);

            // The first rule whose FilesList contains the mask supplies its LevelsList. With no
            // match the result is null, and an empty list is returned.
            List<CADDStandardsXmlData.LevelXmlData> rules = (from ruleData in standardsXmlData.Rules.RulesList
                                                             where ruleData.Files.FilesList.Any(files => files.FileMask == fileMask)
                                                             select ruleData.Levels.LevelsList).FirstOrDefault();

            if (rules != null)
            {
                foreach (CADDStandardsXmlData.LevelXmlData rule in rules)
                {
                    // The branch tests mirror the XML version: includeInactive true keeps every
                    // entry with a non-empty ConnectLevel name, and false also requires Inactive
                    // to be false.
                    if (includeInactive && rule.ConnectLevel.LevelName != "")
                    {
                        ConnectLevelData connectLevel = new ConnectLevelData
                        {
                            LevelName = rule.ConnectLevel.LevelName,
                            LevelNumber = rule.ConnectLevel.LevelNumber.ToString(),
                            Description = rule.Description,
                            SubGroup = rule.SubGroup,
                            IsByLevelColor = rule.IsByLevelColor,
                            IsByLevelWeight = rule.IsByLevelWeight,
                            IsByLevelLineStyle = rule.IsByLevelLineStyle,
                            Transparency = rule.Transparency,
                            Plot = rule.Plot,
                            Inactive = rule.Inactive
                        };

                        connectLevels.Add(connectLevel);
                    }
                    else if (rule.Inactive == false && rule.ConnectLevel.LevelName != "")
                    {
                        ConnectLevelData connectLevel = new ConnectLevelData
                        {
                            LevelName = rule.ConnectLevel.LevelName,
                            LevelNumber = rule.ConnectLevel.LevelNumber.ToString(),
                            Description = rule.Description,
                            SubGroup = rule.SubGroup,
                            IsByLevelColor = rule.IsByLevelColor,
                            IsByLevelWeight = rule.IsByLevelWeight,
                            IsByLevelLineStyle = rule.IsByLevelLineStyle,
                            Transparency = rule.Transparency,
                            Plot = rule.Plot,
                            Inactive = rule.Inactive
                        };

                        connectLevels.Add(connectLevel);
                    }
                }
            }

            return connectLevels;
        }


        /// <summary>
        /// Answers whether the first rule matching the file's mask has a Level named exactly
        /// levelName whose MsLevel name is non-empty. The name test is case-sensitive, unlike
        /// GetLevel, and Inactive is ignored, so an inactive Level still counts.
        /// </summary>
        public static bool IsMsLevelValid(string fileName, string levelName)
        {
            // If no rule lists this mask, the answer below is false, with no error.
            string fileMask = Files.GetFileMask(fileName);

            string caddLevelStandardsFilePath = Utilities.GetStandardsXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<XElement> rules = root.Elements("Rules").Elements("Rule")
                                     .Where(xElement =>
                                            xElement.Elements("Files").Elements("File")
                                                .Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                     .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                     .FirstOrDefault();

            // No matching rule means no allowed levels for this file, so the answer is false.
            if (rules == null)
                return false;

            // The loop stops at the first hit. Entries after it are never read, so a malformed
            // entry only throws if it comes before the match.
            foreach (var rule in rules)
            {
                // Both the Level's LevelName attribute and its MsLevel LevelName attribute must
                // exist on every entry scanned, or a NullReferenceException is raised.
                string ruleLevelName = rule.Attribute("LevelName").Value;
                string msLevelName = rule.Element("MsLevel").Attribute("LevelName").Value;
                // A name match with an empty MsLevel name does not return; the loop keeps going.
                // For example, with entries ("A", "") and ("A", "A-MS"), the second one makes the
                // result true.
                if (ruleLevelName == levelName && !string.IsNullOrEmpty(msLevelName))
                    return true;
            }

            return false;
        }


        /// <summary>
        /// Same check as IsMsLevelValid, but on the ConnectLevel name. It is case-sensitive,
        /// ignores Inactive, and returns false when no rule matches the mask.
        /// </summary>
        public static bool IsConnectLevelValid(string fileName, string levelName)
        {
            string fileMask = Files.GetFileMask(fileName);

            string caddLevelStandardsFilePath = Utilities.GetStandardsXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            List<XElement> rules = root.Elements("Rules").Elements("Rule")
                                     .Where(xElement =>
                                            xElement.Elements("Files").Elements("File")
                                                .Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                     .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                     .FirstOrDefault();

            if (rules == null)
                return false;

            foreach (var rule in rules)
            {
                string ruleLevelName = rule.Attribute("LevelName").Value;
                string connectLevelName = rule.Element("ConnectLevel").Attribute("LevelName").Value;
                // The name must match exactly and the ConnectLevel name must be non-empty. A match
                // with an empty ConnectLevel name keeps the scan going instead of returning false.
                if (ruleLevelName == levelName && !string.IsNullOrEmpty(connectLevelName))
                    return true;
            }

            return false;
        }


        /// <summary>
        /// In-memory form of IsConnectLevelValid: the mask comes from the lookup data and the rules
        /// from standardsXmlData, with the same first-rule and exact-name semantics as the XML
        /// version.
        /// </summary>
        public static bool IsConnectLevelValid(string fileName, string levelName, CADDStandardsLookupXmlData standardsLookupXmlData, CADDStandardsXmlData standardsXmlData)
        {
            // This mask must equal a FileMask in standardsXmlData exactly; otherwise the result is
            // false.
            string fileMask = Files.GetFileMask(fileName, standardsLookupXmlData);

            List<CADDStandardsXmlData.LevelXmlData> rules = (from ruleData in standardsXmlData.Rules.RulesList
                                                             where ruleData.Files.FilesList.Any(files => files.FileMask == fileMask)
                                                             select ruleData.Levels.LevelsList).FirstOrDefault();

            if (rules == null)
                return false;

            foreach (CADDStandardsXmlData.LevelXmlData rule in rules)
            {
                // The comparison uses the Level's own name, not the ConnectLevel name, so callers
                // pass the standard level name.
                string ruleLevelName = rule.LevelName;
                string connectLevelName = rule.ConnectLevel.LevelName;
                if (ruleLevelName == levelName && !string.IsNullOrEmpty(connectLevelName))
                    return true;
            }

            return false;
        }


        /// <summary>
        /// Returns true when the lookup file has a Level named exactly levelName with at least one
        /// of IsByLevelColor, IsByLevelWeight or IsByLevelLineStyle set. For example, colour
        /// "false" and weight "true" make the level count as critical.
        /// </summary>
        public static bool IsCriticalLevel(string levelName)
        {
            string caddLevelStandardsFilePath = Utilities.GetStandardsLookupXmlFilePath();
            XElement root = XElement.Load(caddLevelStandardsFilePath);

            // These flags are compared as raw text equal to "true". Unlike the XmlConvert parsing
            // elsewhere, "1" or " true " does not count. Levels missing any of the three elements
            // or the name are skipped instead of throwing.
            XElement level = (from xElement1 in root.Elements("Levels").Elements("Level")
                              let xAttribute = xElement1.Attribute("LevelName")
                              let xElement2 = xElement1.Element("IsByLevelColor")
                              let xElement3 = xElement1.Element("IsByLevelWeight")
                              let xElement4 = xElement1.Element("IsByLevelLineStyle")
                              where
                                  xElement2 != null
                                  && xElement3 != null
                                  && xElement4 != null
                                  && xAttribute != null
                                  && (xElement2.Value == "true"
                                      || xElement3.Value == "true"
                                      || xElement4.Value == "true")
                                  && xAttribute.Value == levelName
                              select xElement1).FirstOrDefault();

            // Only the existence of a match matters. A missing name, or a level with all three
            // flags off, returns false.
            return level != null;
        }
    }
}
