namespace PELTELIN.CADD.Standards
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml;

    using PELTELIN.CADD.Standards.Data;
    using Xml;

    using XmlData = Xml.Data;

    /// <summary>
    /// Level name manipulating class.
    /// </summary>
    public class Levels
    {
        /// <summary>
        /// Gets a list of all level names.
        /// </summary>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all level names.</returns>
        public static List<string> GetLevelNames(bool includeInactive = true)
        {
            // The lookup file is read from disk on every call, so edits to it show up on the next
            // call without any caching.
            string xmlPath = Utilities.GetStandardsLookupXmlFilePath();
            List<string> value;

            //  Check if the inactive level needs to be included or not.
            if (includeInactive == true)
            {
                // Level elements without a LevelName attribute are skipped rather than throwing,
                // so the result can be shorter than the number of Level elements.
                var xDocument =
                    from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                    let xAttribute = xElement1.Attribute("LevelName")
                    where xAttribute != null
                    select xAttribute.Value;

                // The names keep document order, and duplicates in the file stay duplicated.
                value = xDocument.ToList();
            }
            else
            {
                // A level with no Inactive element is left out here. The includeInactive path
                // keeps it, so the two paths can differ by more than the inactive levels.
                var xDocument =
                    from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                    let xElement2 = xElement1.Element("Inactive")
                    let xAttribute = xElement1.Attribute("LevelName")
                    where xElement2 != null && xAttribute != null && !XmlConvert.ToBoolean(xElement2.Value)
                    select xAttribute.Value;

                // XmlConvert.ToBoolean accepts only "true", "false", "1" and "0" after trimming.
                // Any other Inactive text throws a FormatException when the list is built.
                value = xDocument.ToList();
            }

            return value;
        }

        /// <summary>
        /// Gets a list of all levels from CADD Standards Lookup XML file.
        /// </summary>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels.</returns>
        public static List<LevelData> GetLevels(bool includeInactive = true)
        {
            // Unlike GetLevelNames, this reads every child without null checks. A Level missing
            // any of the read elements or the LevelName attribute throws a NullReferenceException
            // for the whole call.
            string xmlPath = Utilities.GetStandardsLookupXmlFilePath();

            List<LevelData> value;
            var xDocument = System.Xml.Linq.XElement.Load(xmlPath);

            //  Check if the inactive level needs to be included or not.
            if (includeInactive == true)
            {
                // Transparency goes through XmlConvert.ToInt32, so a non-integer or out-of-range
                // value throws instead of defaulting.
                var levelsList =
                    (from xElement1 in xDocument.Elements("Levels").Elements("Level")
                     select xElement1).Select(xElement1 =>
                                new LevelData()
                                {
                                    LevelName = xElement1.Attribute("LevelName").Value,
                                    Description = xElement1.Element("Description").Value,
                                    SubGroup = xElement1.Element("SubGroup").Value,
                                    IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                    IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                    IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                    Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                    Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                    Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) })
                                .ToList();

                // The list is copied a second time here, and callers get a fresh list they may
                // change.
                value = levelsList.ToList();
            }
            else
            {
                // The Inactive filter runs before the projection, so inactive levels are never
                // mapped. Their other fields may therefore be malformed without throwing on this
                // path.
                var levelsList =
                    (from xElement1 in xDocument.Elements("Levels").Elements("Level")
                     where !XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                     select xElement1).Select(xElement1 =>
                                new LevelData()
                                {
                                    // LevelName keeps the case written in the file, and no
                                    // trimming is done.
                                    LevelName = xElement1.Attribute("LevelName").Value,
                                    Description = xElement1.Element("Description").Value,
                                    SubGroup = xElement1.Element("SubGroup").Value,
                                    IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                    IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                    IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                    Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                    Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                    Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                })
                                .ToList();

                value = levelsList.ToList();
            }

            return value;
        }

        /// <summary>
        /// Gets a list of all levels from CADD Standards XML file using file name.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels.</returns>
        public static List<LevelData> GetLevels(string fileName, bool includeInactive = true)
        {
            // This overload forwards to the rules file by drawing file name, not to the lookup
            // file used by the parameterless overload.
            return GetLevelsByFileName(fileName, includeInactive);
        }

        /// <summary>
        /// Gets a list of all levels from CADD Standards XML file using file name.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels.</returns>
        public static List<LevelData> GetLevelsByFileName(string fileName, bool includeInactive = true)
        {
            // An empty list is returned when no rule matches the file mask. It is also returned
            // when the matching rule has no levels.
            var levelList = new List<LevelData>();

            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName);

            //  Get the CADD Standards XML file.
            string xmlPath = Utilities.GetStandardsXmlFilePath();

            //  Parse & get the XML document.
            var xDocument = System.Xml.Linq.XElement.Load(xmlPath);

            //  Get the XML element of the matching level.
            var xElementsList =
                (from xElement in xDocument.Elements("Rules").Elements("Rule")
                 where xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                 select xElement)
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            //  Check if the inactive level needs to be included or not.
            if (xElementsList != null)
            {
                // Only the Levels of the first Rule whose Files list holds the exact mask are
                // used. Later rules with the same mask are ignored. The mask compare is ordinal
                // and case-sensitive.
                foreach (var xElement1 in xElementsList)
                {
                    // The flag is tested per element. With includeInactive true, every level of
                    // the rule is mapped, so any malformed element throws.
                    if (includeInactive == true)
                    {
                        // The fields are mapped the same way as in GetLevels, so the same
                        // missing-element and format rules apply to the rules file.
                        var xDocument1 = new LevelData()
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
                        };

                        // The order follows the Level elements inside the matched rule.
                        levelList.Add(xDocument1);
                    }
                    else
                    {
                        // An inactive level is skipped before its other fields are read.
                        if (XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false)
                        {
                            var xDocument1 = new LevelData()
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
                            };

                            levelList.Add(xDocument1);
                        }
                    }
                }
            }

            return levelList;
        }

        /// <summary>
        /// Gets a list of all levels matching the file name. (Batch approach)
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="standardsXmlFilePath">Supplies the CADD Standards XML file path.</param>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels matching the file name.</returns>
        public static List<LevelData> GetLevelsByFileName(string fileName, string standardsXmlFilePath, bool includeInactive = true)
        {
            // This overload takes the rules file path from the caller, so batch work can point at
            // a file other than the configured one. The file is still loaded on every call.
            var levelList = new List<LevelData>();

            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName);

            //  Parse & get the XML document.
            var xDocument = System.Xml.Linq.XElement.Load(standardsXmlFilePath);

            //  Get the XML element of the matching level.
            var xElementsList =
                (from xElement in xDocument.Elements("Rules").Elements("Rule")
                 where xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                 select xElement)
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            // A null list means no rule listed the mask, and the method then returns an empty
            // list.
            if (xElementsList != null)
            {
                // This is the same result as the two-branch loop in the other overload, written as
                // one early skip.
                foreach (var xElement1 in xElementsList)
                {
                    //  Check if the inactive level needs to be included or not.
                    if (includeInactive == false && XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == true)
                    {
                        // The skip happens before mapping, so malformed fields on inactive levels
                        // are not parsed when they are excluded.
                        continue;
                    }

                    // A missing element still throws here for any level that is kept.
                    var xDocument1 = new LevelData()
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
                    };

                    // Levels are added in rule order, and duplicates are kept.
                    levelList.Add(xDocument1);
                }
            }

            return levelList;
        }

        /// <summary>
        /// Gets the level details of the given level name.
        /// </summary>
        /// <param name="levelName">Supplies the level name.</param>
        /// <returns>Supplies the level details of the level name.</returns>
        public static LevelData GetLevel(string levelName)
        {
            // The lookup file is loaded and scanned on every lookup. The overload that takes
            // preloaded data avoids this in loops.
            string xmlPath = Utilities.GetStandardsLookupXmlFilePath();
            // The name match lowercases both sides with the current culture, so "ROAD" finds
            // "road". A null levelName throws. A Level without a LevelName attribute throws during
            // the scan, even if it comes after the match.
            var xDocument =
                (from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                 where xElement1.Attribute("LevelName").Value.ToLower() == levelName.ToLower()
                 select xElement1).Select(xElement1 => new LevelData()
                                                            {
                                                                // LevelName is returned with its case from the file,
                                                                // not the caller's case.
                                                                LevelName = xElement1.Attribute("LevelName").Value,
                                                                Description = xElement1.Element("Description").Value,
                                                                SubGroup = xElement1.Element("SubGroup").Value,
                                                                IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                                                IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                                                IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                                                Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                                                Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                                                Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                                            })
                                                            .FirstOrDefault();
            // Null is returned when no level matches. When names differ only by case, the first
            // one in the document wins.
            return xDocument;
        }

        /// <summary>
        /// Gets the level details of the given level name.
        /// </summary>
        /// <param name="levelName">Supplies the level name.</param>
        /// <param name="standardsLookupXmlData">Supplies the CADD Standards Lookup XML data.</param>
        /// <returns>Supplies the level details of the level name.</returns>
        public static LevelData GetLevel(string levelName, XmlData.CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            // This works on the preloaded lookup data and matches case-insensitively the same way
            // as the file-based overload. A null LevelName in the data throws.
            var value =
                standardsLookupXmlData.Levels.LevelsList
                      .Where(levels => levels.LevelName.ToLower() == levelName.ToLower())
                      .Select(levels => new LevelData()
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
                                            })
                                            .FirstOrDefault();

            // Null is returned when nothing matches. The result is a new LevelData, so changing it
            // leaves the preloaded data as it was.
            return value;
        }

        /// <summary>
        /// Gets a list of all MicroStation levels.
        /// </summary>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all MicroStation levels.</returns>
        public static List<MsLevelData> GetMsLevels(bool includeInactive = true)
        {
            // A level is listed here only when its MsLevel child has a non-empty LevelName. That
            // name, not the top-level LevelName, becomes the result's LevelName.
            string xmlPath = Utilities.GetStandardsLookupXmlFilePath();

            List<MsLevelData> value;

            //  Check if the inactive level needs to be included or not.
            if (includeInactive == true)
            {
                // Every Level must have an MsLevel element with a LevelName attribute, or the
                // filter throws a NullReferenceException.
                var xDocument =
                    (from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                     where xElement1.Element("MsLevel").Attribute("LevelName").Value != ""
                     select xElement1).Select(xElement1 =>
                                new MsLevelData()
                                {
                                    // LevelNumber is copied as raw text and never parsed, so
                                    // non-numeric values pass through.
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
                                })
                                .ToList();

                // The list is copied again here, and callers own the result.
                value = xDocument.ToList();
            }
            else
            {
                // The Inactive test comes first, so inactive levels are skipped before their
                // MsLevel name is checked.
                var xDocument =
                    (from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                     where !XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) && xElement1.Element("MsLevel").Attribute("LevelName").Value != ""
                     select xElement1).Select(xElement1 =>
                                new MsLevelData()
                                {
                                    // Like the other path, a blank MsLevel name removes the level
                                    // from this list even when it is active.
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
                                })
                                .ToList();

                // The order follows the lookup file.
                value = xDocument.ToList();
            }

            return value;
        }

        /// <summary>
        /// Gets a list of all levels from CADD Standards XML file using file name.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels.</returns>
        public static List<MsLevelData> GetMsLevelsByFileName(string fileName, bool includeInactive = true)
        {
            // An empty list is returned when no rule matches the file mask.
            var levelList = new List<MsLevelData>();

            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName);

            //  Get the CADD Standards XML file.
            string xmlPath = Utilities.GetStandardsXmlFilePath();

            //  Parse & get the XML document.
            var xDocument = System.Xml.Linq.XElement.Load(xmlPath);

            //  Get the XML element of the matching level.
            var xElementsList =
                (from xElement in xDocument.Elements("Rules").Elements("Rule")
                 where xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                 select xElement)
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            //  Check if the inactive level needs to be included or not.
            if (xElementsList != null)
            {
                // Only the first rule that lists the mask is used.
                foreach (var xElement1 in xElementsList)
                {
                    // With includeInactive true, a level whose MsLevel name is blank falls through
                    // to the else branch. That branch also needs a non-empty name, so blank
                    // entries are never added.
                    if (includeInactive == true && xElement1.Element("MsLevel").Attribute("LevelName").Value != "")
                    {
                        // Every kept level must have all the read elements, or the call throws.
                        var xDocument1 = new MsLevelData()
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
                        };

                        // Levels are added in rule order.
                        levelList.Add(xDocument1);
                    }
                    else
                    {
                        // This branch handles both the excluded-inactive case and the blank-name
                        // fall-through from above.
                        if (XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false && xElement1.Element("MsLevel").Attribute("LevelName").Value != "")
                        {
                            var xDocument1 = new MsLevelData()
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
                            };

                            // An active level with an MsLevel name is added once, whichever branch
                            // reaches it.
                            levelList.Add(xDocument1);
                        }
                    }
                }
            }

            // The result holds MsLevel names, not the rule's own LevelName values.
            return levelList;
        }

        /// <summary>
        /// Gets a list of all civil connect levels.
        /// </summary>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all civil connect levels.</returns>
        public static List<ConnectLevelData> GetConnectLevels(bool includeInactive = true)
        {
            // The ConnectLevel mapping mirrors GetMsLevels. A level is listed only when its
            // ConnectLevel LevelName is non-empty.
            string xmlPath = Utilities.GetStandardsLookupXmlFilePath();

            List<ConnectLevelData> value;

            //  Check if the inactive level needs to be included or not.
            if (includeInactive == true)
            {
                // Every Level needs a ConnectLevel element with a LevelName attribute, or the
                // filter throws.
                var xDocument =
                (from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                 where xElement1.Element("ConnectLevel").Attribute("LevelName").Value != ""
                 select xElement1).Select(xElement1 =>
                            new ConnectLevelData()
                            {
                                // The result's LevelName comes from ConnectLevel, so it can differ
                                // from the standards name.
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
                            })
                            .ToList();

                // The list is copied again here, and callers own the result.
                value = xDocument.ToList();
            }
            else
            {
                // Inactive levels are dropped before the ConnectLevel name is read.
                var xDocument =
                (from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                 where !XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) && xElement1.Element("ConnectLevel").Attribute("LevelName").Value != ""
                 select xElement1).Select(xElement1 =>
                            new ConnectLevelData()
                            {
                                // LevelNumber is kept as text from the file.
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
                            })
                            .ToList();

                // The order follows the lookup file.
                value = xDocument.ToList();
            }

            return value;
        }

        /// <summary>
        /// Gets a list of all levels from CADD Standards XML file using file name.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels.</returns>
        public static List<ConnectLevelData> GetConnectLevelsByFileName(string fileName, bool includeInactive = true)
        {
            // An empty list is returned when no rule lists the file mask.
            var connectLevelsList = new List<ConnectLevelData>();

            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName);

            //  Get the CADD Standards XML file.
            string xmlPath = Utilities.GetStandardsXmlFilePath();

            //  Parse & get the XML document.
            var xDocument = System.Xml.Linq.XElement.Load(xmlPath);

            //  Get the XML element of the matching level.
            var xElementsList =
                (from xElement in xDocument.Elements("Rules").Elements("Rule")
                 where xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                 select xElement)
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            //  Check if the inactive level needs to be included or not.
            if (xElementsList != null)
            {
                // Only the Levels of the first matching rule are read.
                foreach (var xElement1 in xElementsList)
                {
                    // A blank ConnectLevel name sends the level to the else branch, which rejects
                    // it too, so it is never added.
                    if (includeInactive == true && xElement1.Element("ConnectLevel").Attribute("LevelName").Value != "")
                    {
                        // Every kept level must carry all the read elements, or the call throws.
                        var xDocument1 = new ConnectLevelData()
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
                        };

                        // Levels are added in rule order.
                        connectLevelsList.Add(xDocument1);
                    }
                    else
                    {
                        // This branch covers excluded inactive levels and blank-name fall-through
                        // alike.
                        if (XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false && xElement1.Element("ConnectLevel").Attribute("LevelName").Value != "")
                        {
                            var xDocument1 = new ConnectLevelData()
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
                            };

                            // An active level with a ConnectLevel name is added once.
                            connectLevelsList.Add(xDocument1);
                        }
                    }
                }
            }

            // The names returned are ConnectLevel names.
            return connectLevelsList;
        }

        /// <summary>
        /// Gets a list of all levels matching the file name. (Batch approach)
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="standardsLookupXmlData">Supplies the CADD Standards Lookup XML data.</param>
        /// <param name="standardsXmlData">Supplies the CADD Standards XML data.</param>
        /// <param name="includeInactive">True to include inactive levels.</param>
        /// <returns>Supplies a list of all levels matching the file name.</returns>
        public static List<ConnectLevelData> GetConnectLevelsByFileName(string fileName, XmlData.CADDStandardsLookupXmlData standardsLookupXmlData, XmlData.CADDStandardsXmlData standardsXmlData, bool includeInactive = true)
        {
            // This batch overload reads from preloaded data and touches no files, so it suits
            // repeated calls.
            var connectLevelsList = new List<ConnectLevelData>();

            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName, standardsLookupXmlData);

            //  Get the XML element of the matching level.
            var xElementsList =
                standardsXmlData.Rules.RulesList
                                .Where(rules => rules.Files.FilesList.Any(files => files.FileMask == fileMask))
                                .Select(rules => rules.Levels.LevelsList)
                                .FirstOrDefault();

            //  Check if the inactive level needs to be included or not.
            if (xElementsList != null)
            {
                // The mask is built from the preloaded lookup data, and the first rule holding it
                // wins. No matching rule gives an empty list.
                foreach (var levelsXmlData in xElementsList)
                {
                    // The LevelName check uses != "" here, so a null ConnectLevel name counts as
                    // non-empty on this path. Elsewhere string.IsNullOrEmpty is used.
                    if (includeInactive == true && levelsXmlData.ConnectLevel.LevelName != "")
                    {
                        // LevelNumber is stored as typed data and turned into text with ToString,
                        // so its format depends on that type.
                        var xDocument1 = new ConnectLevelData()
                        {
                            LevelName = levelsXmlData.ConnectLevel.LevelName,
                            LevelNumber = levelsXmlData.ConnectLevel.LevelNumber.ToString(),
                            Description = levelsXmlData.Description,
                            SubGroup = levelsXmlData.SubGroup,
                            IsByLevelColor = levelsXmlData.IsByLevelColor,
                            IsByLevelWeight = levelsXmlData.IsByLevelWeight,
                            IsByLevelLineStyle = levelsXmlData.IsByLevelLineStyle,
                            Transparency = levelsXmlData.Transparency,
                            Plot = levelsXmlData.Plot,
                            Inactive = levelsXmlData.Inactive
                        };

                        // Levels are added in rule order.
                        connectLevelsList.Add(xDocument1);
                    }
                    else
                    {
                        // This mirrors the file-based overload: inactive levels or levels with an
                        // empty ConnectLevel name are skipped.
                        if (levelsXmlData.Inactive == false && levelsXmlData.ConnectLevel.LevelName != "")
                        {
                            var xDocument1 = new ConnectLevelData()
                            {
                                LevelName = levelsXmlData.ConnectLevel.LevelName,
                                LevelNumber = levelsXmlData.ConnectLevel.LevelNumber.ToString(),
                                Description = levelsXmlData.Description,
                                SubGroup = levelsXmlData.SubGroup,
                                IsByLevelColor = levelsXmlData.IsByLevelColor,
                                IsByLevelWeight = levelsXmlData.IsByLevelWeight,
                                IsByLevelLineStyle = levelsXmlData.IsByLevelLineStyle,
                                Transparency = levelsXmlData.Transparency,
                                Plot = levelsXmlData.Plot,
                                Inactive = levelsXmlData.Inactive
                            };

                            // An active level with a ConnectLevel name is added once.
                            connectLevelsList.Add(xDocument1);
                        }
                    }
                }
            }

            // The result is a new list of new objects. The preloaded data is left as it was.
            return connectLevelsList;
        }

        /// <summary>
        /// Validates if the given level is a MicroStation level or not.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="levelName">Supplies the level name.</param>
        /// <returns>True if the given level name exists in the MicroStation levels list, else false.</returns>
        public static bool IsMsLevelValid(string fileName, string levelName)
        {
            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName);

            //  Get the CADD Standards XML file.
            string xmlPath = Utilities.GetStandardsXmlFilePath();

            //  Parse & get the XML document.
            var xDocument = System.Xml.Linq.XElement.Load(xmlPath);

            //  Get the XML element of the matching level.
            var xElementsList =
                (from xElement in xDocument.Elements("Rules").Elements("Rule")
                 where xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                 select xElement)
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            // No rule for the mask means the level is not valid for this file.
            if (xElementsList == null)
            {
                return false;
            }

            // The loop stops at the first level in rule order that matches.
            foreach (var xElement1 in xElementsList)
            {
                // A Level without a LevelName attribute throws here, even before the match is
                // found.
                string levelName1 = xElement1.Attribute("LevelName").Value;
                // Each Level scanned must have an MsLevel element with a LevelName attribute, or
                // the call throws.
                string levelName2 = xElement1.Element("MsLevel").Attribute("LevelName").Value;

                // The name compare is exact and case-sensitive, unlike GetLevel. The level is
                // valid only if it also has a non-empty MsLevel name. Inactive levels still count
                // as valid.
                if (levelName1 == levelName && string.IsNullOrEmpty(levelName2) == false)
                {
                    return true;
                }
            }

            // The result is false when the name is absent or only present with a blank MsLevel
            // name.
            return false;
        }

        /// <summary>
        /// Validates if the given level is a civil connect level or not.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="levelName">Supplies the level name.</param>
        /// <returns>True if the given level name exists in the civil connect levels list, else false.</returns>
        public static bool IsConnectLevelValid(string fileName, string levelName)
        {
            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName);

            //  Get the CADD Standards XML file.
            string xmlPath = Utilities.GetStandardsXmlFilePath();

            //  Parse & get the XML document.
            var xDocument = System.Xml.Linq.XElement.Load(xmlPath);

            //  Get the XML element of the matching level.
            var xElementsList =
                (from xElement in xDocument.Elements("Rules").Elements("Rule")
                 where xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                 select xElement)
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            // No rule for the mask means the level is not valid for this file.
            if (xElementsList == null)
            {
                return false;
            }

            // The loop stops at the first match in rule order.
            foreach (var xElement1 in xElementsList)
            {
                string levelName1 = xElement1.Attribute("LevelName").Value;
                // Each Level scanned must have a ConnectLevel element with a LevelName attribute,
                // or the call throws.
                string levelName2 = xElement1.Element("ConnectLevel").Attribute("LevelName").Value;

                // The compare is exact and case-sensitive, and inactive levels are not excluded.
                if (levelName1 == levelName && string.IsNullOrEmpty(levelName2) == false)
                {
                    return true;
                }
            }

            // The result is false when the name is absent or has a blank ConnectLevel name.
            return false;
        }

        /// <summary>
        /// Validates if the given level is a civil connect level or not.
        /// </summary>
        /// <param name="fileName">Supplies the file name.</param>
        /// <param name="levelName">Supplies the level name.</param>
        /// <param name="standardsLookupXmlData">Supplies the CADD Standards Lookup XML data.</param>
        /// <param name="standardsXmlData">Supplies the CADD Standards XML data.</param>
        /// <returns>True if the given level name exists in the civil connect levels list, else false.</returns>
        public static bool IsConnectLevelValid(string fileName, string levelName, XmlData.CADDStandardsLookupXmlData standardsLookupXmlData, XmlData.CADDStandardsXmlData standardsXmlData)
        {
            //  Get the file mask of the file name.
            string fileMask = Files.GetFileMask(fileName, standardsLookupXmlData);

            //  Get the XML element of the matching level.
            var xElementsList =
                standardsXmlData.Rules.RulesList
                                .Where(rules => rules.Files.FilesList.Any(files => files.FileMask == fileMask))
                                .Select(rules => rules.Levels.LevelsList)
                                .FirstOrDefault();

            // This uses the same first-matching-rule rule as the file-based overload, but with
            // preloaded data.
            if (xElementsList == null)
            {
                return false;
            }

            // Matching stops at the first hit in rule order.
            foreach (var levelsXmlData in xElementsList)
            {
                var levelName1 = levelsXmlData.LevelName;
                // A null ConnectLevel object throws here.
                var levelName2 = levelsXmlData.ConnectLevel.LevelName;

                // The rule-level name is compared with ordinal case. A null or empty ConnectLevel
                // name makes the level invalid.
                if (levelName1 == levelName && string.IsNullOrEmpty(levelName2) == false)
                {
                    return true;
                }
            }

            // The result is false when the name is absent or has no ConnectLevel name.
            return false;
        }

        /// <summary>
        /// Determines if the given level name is a critical level.
        /// </summary>
        /// <param name="levelName">Supplies the level name to find.</param>
        /// <returns>True if the given level is a critical level, else false.</returns>
        public static bool IsCriticalLevel(string levelName)
        {
            // The lookup file is reloaded on every check.
            string xmlPath = Utilities.GetStandardsLookupXmlFilePath();
            // A level is critical when any of its three by-level flags is set. Entries missing any
            // flag element or the LevelName attribute are skipped rather than throwing.
            var xDocument =
                (from xElement1 in System.Xml.Linq.XElement.Load(xmlPath).Elements("Levels").Elements("Level")
                 let xAttribute = xElement1.Attribute("LevelName")
                 let xElement2 = xElement1.Element("IsByLevelColor")
                 let xElement3 = xElement1.Element("IsByLevelWeight")
                 let xElement4 = xElement1.Element("IsByLevelLineStyle")
                 where (xElement2 != null && xElement3 != null && xElement4 != null && xAttribute != null) &&
                       (xElement2.Value == "true" || xElement3.Value == "true" || xElement4.Value == "true") &&
                       xAttribute.Value == levelName
                 select xElement1)
                 .FirstOrDefault();

            // The level name compare is case-sensitive. An unknown name gives false, as does a
            // name with all three flags unset.
            return (xDocument != null);
        }
    }
}
