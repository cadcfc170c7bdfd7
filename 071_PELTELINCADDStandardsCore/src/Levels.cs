/*
 * Reads drawing-level definitions from two XML sources and maps each Level element into LevelData,
 * MsLevelData or ConnectLevelData objects. One source is the lookup file whose path comes from
 * Utilities.GetStandardsLookupXmlFilePath; the other is the standards file of Rule elements from
 * Utilities.GetStandardsXmlFilePath. Methods on the lookup file scan its top-level Levels/Level
 * list. The ByFileName and Is...Valid methods first turn a file name into a mask with
 * Files.GetFileMask, then use only the Levels of the first Rule whose Files list carries that
 * mask. Overloads taking CADDStandardsLookupXmlData or CADDStandardsXmlData work on already loaded
 * objects, while the rest load their file afresh on every call, so file edits show up on the next
 * call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Core.Domain;
using PELTELIN.CADD.Standards.Core.Xml.Data;

namespace PELTELIN.CADD.Standards.Core
{
    /// <summary>
    /// All members are static and the class has no fields, so nothing is cached between calls and
    /// each XML-reading call pays for a full load and parse.
    /// </summary>
    public class Levels
    {

        /// <summary>
        /// Returns level names from the lookup file in document order, with duplicates kept as they
        /// appear.
        /// </summary>
        public static List<string> GetLevelNames(bool includeInactive = true)
        {
            var standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            List<string> levelNames;
            var xElement = XElement.Load(standardsLookupXmlFilePath);
            if (includeInactive)
            {
                // Names come from the LevelName attribute of each Levels/Level element; a Level
                // without that attribute is filtered out here rather than causing an exception as
                // it would in GetLevels.
                levelNames = xElement.Elements("Levels").Elements("Level")
                    .Select(xElement1 => new
                    {
                        xElement1
                            ,
                        xAttribute = xElement1.Attribute("LevelName")
                    }).Where(s => s.xAttribute != null)
                    .Select(s => s.xAttribute.Value).ToList();
            }
            else
            {
                // A Level is kept only when it has an Inactive element whose value parses to
                // false, so a missing Inactive element drops the level instead of counting it as
                // active. The null tests come before XmlConvert.ToBoolean inside &&, so nothing is
                // parsed for a missing element. Example: Inactive "0" keeps the name, "1" or
                // "true" drops it, and "yes" throws FormatException.
                levelNames = xElement.Elements("Levels").Elements("Level")
                    .Select(xElement1 => new
                    {
                        xElement1
                            ,
                        xElement = xElement1.Element("Inactive")
                    })
                    .Select(s => new
                    {
                        s,
                        xAttribute = s.xElement1.Attribute("LevelName")
                    }).Where(s => s.s.xElement != null && s.xAttribute != null && XmlConvert.ToBoolean(s.s.xElement.Value) == false)
                    .Select(s => s.xAttribute.Value).ToList();
            }
            return levelNames;

        }

		/// <summary>
		/// Builds full LevelData records from the lookup file. There are no null checks: every
		/// Level must carry a LevelName attribute and Description, SubGroup, IsByLevelColor,
		/// IsByLevelWeight, IsByLevelLineStyle, Transparency, Plot and Inactive children, or a
		/// NullReferenceException ends the whole call and no partial list is returned.
		/// </summary>
		public static List<LevelData> GetLevels(bool includeInactive = true)
		{
			var standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

			List<LevelData> levels;
			var xElement = XElement.Load(standardsLookupXmlFilePath);
			if (includeInactive)
            {
                // Boolean fields go through XmlConvert.ToBoolean and Transparency through
                // XmlConvert.ToInt32, so text such as "True" or "50%" raises FormatException and
                // an integer outside the Int32 range raises OverflowException.
                levels =xElement.Elements("Levels").Elements("Level")
                .Select(xElement1 => new LevelData()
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
            else
            {
            
				// The Where runs before the Select, so every Level needs a parseable Inactive
				// element even if it ends up filtered out, and Inactive is parsed twice for each
				// level kept; the list keeps document order.
				levels = xElement.Elements("Levels").Elements("Level").Where(xElement1 => XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false)
				.Select(xElement1 => new LevelData()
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
		/// Although it shares GetLevels' name, this overload reads the standards file's Rule data
		/// for the given drawing file rather than the lookup file, forwarding unchanged to
		/// GetLevelsByFileName.
		/// </summary>
		public static List<LevelData> GetLevels(string fileName, bool includeInactive = true)
        {
            return GetLevelsByFileName(fileName, includeInactive);
        }

        /// <summary>
        /// Returns the levels the standards file lists for one drawing file: the file name is
        /// reduced to a mask, the first Rule with a matching File entry is chosen, and its Level
        /// children are mapped to LevelData in document order.
        /// </summary>
        public static List<LevelData> GetLevelsByFileName(string fileName, bool includeInactive = true)
        {
            var levels = new List<LevelData>();
            var fileMask = Files.GetFileMask(fileName);

            var standardsXmlFilePath = Utilities.GetStandardsXmlFilePath();
            var standardsXml = XElement.Load(standardsXmlFilePath);
            // FileMask is compared with ==, an exact case-sensitive ordinal match, and the
            // (string) cast turns a missing attribute into null instead of throwing.
            // FirstOrDefault keeps only the first matching Rule, so when two rules list the same
            // mask the later rule's levels are never returned.
            var xElements = standardsXml.Elements("Rules").Elements("Rule")
                .Where(xElement =>
                    xElement.Elements("Files").Elements("File").Any(xElement2 =>
                        (string)xElement2.Attribute("FileMask") == fileMask))
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            // No matching Rule leaves xElements null and the method returns an empty list; a
            // matching Rule without Levels gives an empty list from ToList, with the same outcome.
            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    // With includeInactive true every Level of the rule is added, otherwise only
                    // those whose Inactive parses to false. Both branches build the same
                    // LevelData, so a field added to one must be added to the other to keep the
                    // results alike.
                    if (includeInactive)
                    {
                        var levelData = new LevelData
                        {
                            LevelName = xElement.Attribute("LevelName").Value,
                            Description = xElement.Element("Description").Value,
                            SubGroup = xElement.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                        };
                        levels.Add(levelData);
                    }
                    else
                    {
                        // Inactive is parsed for every level here, including ones then skipped, so
                        // each Level in the rule still needs that element when filtering.
                        if (!XmlConvert.ToBoolean(xElement.Element("Inactive").Value))
                        {
                            var levelData = new LevelData
                            {
                                LevelName = xElement.Attribute("LevelName").Value,
                                Description = xElement.Element("Description").Value,
                                SubGroup = xElement.Element("SubGroup").Value,
                                IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                                IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                                IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                                Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                                Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                                Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                            };
                            levels.Add(levelData);
                        }
                    }
                }

            return levels;
        }
        
        /// <summary>
        /// This overload reads the given path instead of the configured standards file. As in the
        /// other overload, inactive levels are left out when includeInactive is false.
        /// </summary>
        public static List<LevelData> GetLevelsByFileName(string fileName, string standardsXmlFilePath, bool includeInactive = true)
        {
            var levels = new List<LevelData>();
            var fileMask = Files.GetFileMask(fileName);

            // The caller's path is loaded directly with XElement.Load; apart from where the path
            // comes from, rule selection and mapping follow the other overload, and the mask still
            // comes from Files.GetFileMask(fileName).
            var standardsXml = XElement.Load(standardsXmlFilePath);
            var xElements = standardsXml.Elements("Rules").Elements("Rule")
                .Where(xElement =>
                    xElement.Elements("Files").Elements("File").Any(xElement2 =>
                        (string)xElement2.Attribute("FileMask") == fileMask))
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    // When includeInactive is true the && short-circuits and Inactive is not read
                    // in this test; it is still parsed in the mapping below, so the element must
                    // exist either way.
                    if (!includeInactive && XmlConvert.ToBoolean(xElement.Element("Inactive").Value))
                        continue;
                    var levelData = new LevelData
                    {
                        LevelName = xElement.Attribute("LevelName").Value,
                        Description = xElement.Element("Description").Value,
                        SubGroup = xElement.Element("SubGroup").Value,
                        IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                        IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                        IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                        Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                        Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                        Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                    };
                    levels.Add(levelData);
                }

            return levels;
        }

        /// <summary>
        /// Finds one level in the lookup file by name, ignoring case through ToLower on both sides;
        /// a request for "a-wall" matches a LevelName of "A-Wall". Returns the first match in
        /// document order, or null when none matches.
        /// </summary>
        public static LevelData GetLevel(string levelName)
        {
			var standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
			var xElement = XElement.Load(standardsLookupXmlFilePath);
			// ToLower uses the current culture, so matching can vary with it. LevelName is read on
			// each Level until a match is found, so a Level lacking it before the match throws
			// NullReferenceException, as does a null levelName once any Level is tested. Only the
			// first match is mapped, so malformed fields on other levels are never read.
			var level = xElement.Elements("Levels").Elements("Level").Where(xElement1 => xElement1.Attribute("LevelName").Value.ToLower() == levelName.ToLower())
                .Select(xElement1 => new LevelData()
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
                }).FirstOrDefault();
            return level;

        }

        /// <summary>
        /// Same case-insensitive lookup over an already loaded CADDStandardsLookupXmlData, so no
        /// file is read. The result is a new LevelData filled from the matching entry, so setting
        /// its properties leaves standardsLookupXmlData unchanged.
        /// </summary>
        public static LevelData GetLevel(string levelName, CADDStandardsLookupXmlData standardsLookupXmlData)
        {
            // ToLower is called on each entry's LevelName until a match is found, so a null name
            // on an entry reached earlier throws NullReferenceException.
            var level = standardsLookupXmlData.Levels.LevelsList
                .Where(levels => levels.LevelName.ToLower() == levelName.ToLower())
                .Select(levels => new LevelData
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
		/// Returns lookup levels that define an MsLevel name. LevelName and LevelNumber are taken
		/// from the MsLevel child, while Description, SubGroup and the flags come from the
		/// enclosing Level, so the parent's own LevelName attribute is not carried over;
		/// LevelNumber stays as the element's text.
		/// </summary>
		public static List<MsLevelData> GetMsLevels(bool includeInactive = true)
		{
			var standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

			List<MsLevelData> levels;
			var xElement = XElement.Load(standardsLookupXmlFilePath);
			if (includeInactive)
			{
				// A Level whose MsLevel LevelName is the empty string is left out, but a Level
				// lacking the MsLevel element or its LevelName attribute throws
				// NullReferenceException instead of being skipped.
				levels = xElement.Elements("Levels").Elements("Level").Where(xElement1 => xElement1.Element("MsLevel").Attribute("LevelName").Value != "")
                .Select(xElement1 => new MsLevelData()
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
			else
			{

				// && tests Inactive first, so an inactive Level is dropped without its MsLevel
				// element being read, yet every Level still needs a parseable Inactive element.
				levels = xElement.Elements("Levels").Elements("Level").Where(xElement1 => XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false && xElement1.Element("MsLevel").Attribute("LevelName").Value != "")
				.Select(xElement1 => new MsLevelData()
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
			return levels;

		}

        /// <summary>
        /// Returns the MsLevel entries of the first Rule matching the file's mask, picking the rule
        /// the same way as GetLevelsByFileName.
        /// </summary>
        public static List<MsLevelData> GetMsLevelsByFileName(string fileName, bool includeInactive = true)
        {
            var levels = new List<MsLevelData>();
            var fileMask = Files.GetFileMask(fileName);

            var standardsXmlFilePath = Utilities.GetStandardsXmlFilePath();
            var standardsXml = XElement.Load(standardsXmlFilePath);
            var xElements = standardsXml.Elements("Rules").Elements("Rule")
                .Where(xElement =>
                    xElement.Elements("Files").Elements("File").Any(xElement2 =>
                        (string)xElement2.Attribute("FileMask") == fileMask))
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    // Together the if and else keep a level only when its MsLevel name is
                    // non-empty and, if includeInactive is false, its Inactive parses to false.
                    // Trace: with includeInactive true and an empty name the first test fails, the
                    // else runs, its name test fails too, and the level is skipped; with
                    // includeInactive false, Inactive "false" and name "X", the else adds it.
                    if (includeInactive && xElement.Element("MsLevel").Attribute("LevelName").Value != "")
                    {
                        var levelData = new MsLevelData
                        {
                            LevelName = xElement.Element("MsLevel").Attribute("LevelName").Value,
                            LevelNumber = xElement.Element("MsLevel").Element("LevelNumber").Value,
                            Description = xElement.Element("Description").Value,
                            SubGroup = xElement.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                        };
                        levels.Add(levelData);
                    }
                    else
                    {
                        // This branch parses Inactive even when includeInactive is true and the
                        // name is empty, so a malformed Inactive value throws FormatException for
                        // a level that would have been skipped.
                        if (
                            !XmlConvert.ToBoolean(xElement.Element("Inactive").Value) &&
                            xElement.Element("MsLevel").Attribute("LevelName").Value != "")
                        {
                            var levelData = new MsLevelData
                            {
                                LevelName = xElement.Element("MsLevel").Attribute("LevelName").Value,
                                LevelNumber = xElement.Element("MsLevel").Element("LevelNumber").Value,
                                Description = xElement.Element("Description").Value,
                                SubGroup = xElement.Element("SubGroup").Value,
                                IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                                IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                                IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                                Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                                Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                                Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                            };
                            levels.Add(levelData);
                        }
                    }
                }

            return levels;
        }

        /// <summary>
        /// ConnectLevel counterpart of GetMsLevels: keeps lookup levels whose ConnectLevel child
        /// has a non-empty LevelName, takes LevelName and LevelNumber from that child and every
        /// other field from the parent Level.
        /// </summary>
        public static List<ConnectLevelData> GetConnectLevels(bool includeInactive = true)
        {
            var standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            List<ConnectLevelData> levels;
            var xElement = XElement.Load(standardsLookupXmlFilePath);
            if (includeInactive)
            {
                // Every Level must have a ConnectLevel element with a LevelName attribute, or this
                // filter throws NullReferenceException.
                levels = xElement.Elements("Levels").Elements("Level").Where(xElement1 => xElement1.Element("ConnectLevel").Attribute("LevelName").Value != "")
                    .Select(xElement1 => new ConnectLevelData()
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

                // Inactive is tested before the ConnectLevel name, so an inactive Level is dropped
                // without its ConnectLevel element being read.
                levels = xElement.Elements("Levels").Elements("Level")
                    .Where(xElement1 => XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false && xElement1.Element("ConnectLevel").Attribute("LevelName").Value != "")
                    .Select(xElement1 => new ConnectLevelData()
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
            return levels;

        }
        /// <summary>
        /// Rule-scoped version of GetConnectLevels: the rule is chosen as in GetLevelsByFileName,
        /// and levels are kept under the same two-branch test as GetMsLevelsByFileName, applied to
        /// the ConnectLevel child.
        /// </summary>
        public static List<ConnectLevelData> GetConnectLevelsByFileName(string fileName, bool includeInactive = true)
        {
            var levels = new List<ConnectLevelData>();
            var fileMask = Files.GetFileMask(fileName);

            var standardsXmlFilePath = Utilities.GetStandardsXmlFilePath();
            var standardsXml = XElement.Load(standardsXmlFilePath);
            var xElements = standardsXml.Elements("Rules").Elements("Rule")
                .Where(xElement =>
                    xElement.Elements("Files").Elements("File").Any(xElement2 =>
                        (string)xElement2.Attribute("FileMask") == fileMask))
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    // An empty ConnectLevel name sends control to the else, whose own name test
                    // then rejects the level whatever includeInactive is.
                    if (includeInactive && xElement.Element("ConnectLevel").Attribute("LevelName").Value != "")
                    {
                        var levelData = new ConnectLevelData
                        {
                            LevelName = xElement.Element("ConnectLevel").Attribute("LevelName").Value,
                            LevelNumber = xElement.Element("ConnectLevel").Element("LevelNumber").Value,
                            Description = xElement.Element("Description").Value,
                            SubGroup = xElement.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                        };
                        levels.Add(levelData);
                    }
                    else
                    {
                        if (
                            !XmlConvert.ToBoolean(xElement.Element("Inactive").Value) &&
                            xElement.Element("ConnectLevel").Attribute("LevelName").Value != "")
                        {
                            var levelData = new ConnectLevelData
                            {
                                LevelName = xElement.Element("ConnectLevel").Attribute("LevelName").Value,
                                LevelNumber = xElement.Element("ConnectLevel").Element("LevelNumber").Value,
                                Description = xElement.Element("Description").Value,
                                SubGroup = xElement.Element("SubGroup").Value,
                                IsByLevelColor = XmlConvert.ToBoolean(xElement.Element("IsByLevelColor").Value),
                                IsByLevelWeight = XmlConvert.ToBoolean(xElement.Element("IsByLevelWeight").Value),
                                IsByLevelLineStyle = XmlConvert.ToBoolean(xElement.Element("IsByLevelLineStyle").Value),
                                Transparency = XmlConvert.ToInt32(xElement.Element("Transparency").Value),
                                Plot = XmlConvert.ToBoolean(xElement.Element("Plot").Value),
                                Inactive = XmlConvert.ToBoolean(xElement.Element("Inactive").Value)
                            };
                            levels.Add(levelData);
                        }
                    }
                }

            return levels;
        }
        
        /// <summary>
        /// Works only on preloaded objects: the mask comes from Files.GetFileMask with the lookup
        /// data, and rules and levels come from standardsXmlData, so no file is read. Selection and
        /// filtering follow the XML-reading overload, with flags and Transparency copied directly
        /// instead of parsed.
        /// </summary>
        public static List<ConnectLevelData> GetConnectLevelsByFileName(string fileName, CADDStandardsLookupXmlData standardsLookupXmlData, CADDStandardsXmlData standardsXmlData, bool includeInactive = true)
        {
            var levels = new List<ConnectLevelData>();
            var fileMask = Files.GetFileMask(fileName, standardsLookupXmlData);

            // The first rule whose FilesList holds an entry with an equal FileMask supplies
            // LevelsList; with no match FirstOrDefault gives null and an empty list is returned.
            // Here xElements and xElement hold these data objects, not XML nodes.
            var xElements = standardsXmlData.Rules.RulesList
                .Where(rules =>
                    rules.Files.FilesList.Any(files =>
                        files.FileMask == fileMask))
                .Select(rules => rules.Levels.LevelsList)
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    if (includeInactive && xElement.ConnectLevel.LevelName != "")
                    {
                        // LevelNumber goes through ToString because ConnectLevelData.LevelNumber
                        // takes text, the same way the XML-reading methods fill it from element
                        // text.
                        var levelData = new ConnectLevelData
                        {
                            LevelName = xElement.ConnectLevel.LevelName,
                            LevelNumber = xElement.ConnectLevel.LevelNumber.ToString(),
                            Description = xElement.Description,
                            SubGroup = xElement.SubGroup,
                            IsByLevelColor = xElement.IsByLevelColor,
                            IsByLevelWeight = xElement.IsByLevelWeight,
                            IsByLevelLineStyle = xElement.IsByLevelLineStyle,
                            Transparency = xElement.Transparency,
                            Plot = xElement.Plot,
                            Inactive = xElement.Inactive
                        };
                        levels.Add(levelData);
                    }
                    else
                    {
                        if (
                            !xElement.Inactive &&
                           xElement.ConnectLevel.LevelName != "")
                        {
                            var levelData = new ConnectLevelData
                            {
                                LevelName = xElement.ConnectLevel.LevelName,
                                LevelNumber = xElement.ConnectLevel.LevelNumber.ToString(),
                                Description = xElement.Description,
                                SubGroup = xElement.SubGroup,
                                IsByLevelColor = xElement.IsByLevelColor,
                                IsByLevelWeight = xElement.IsByLevelWeight,
                                IsByLevelLineStyle = xElement.IsByLevelLineStyle,
                                Transparency = xElement.Transparency,
                                Plot = xElement.Plot,
                                Inactive = xElement.Inactive
                            };
                            levels.Add(levelData);
                        }
                    }
                }

            return levels;
        }
        /// <summary>
        /// Tells whether levelName is listed in the first Rule matching the file's mask with a
        /// non-empty MsLevel name. The name test is an exact case-sensitive ==, unlike GetLevel,
        /// and Inactive is not read, so an inactive level can still give true.
        /// </summary>
        public static bool IsMsLevelValid(string fileName, string levelName)
        {
            var fileMask = Files.GetFileMask(fileName);

            var standardsXmlFilePath = Utilities.GetStandardsXmlFilePath();
            var standardsXml = XElement.Load(standardsXmlFilePath);
            var xElements = standardsXml.Elements("Rules").Elements("Rule")
                .Where(xElement =>
                    xElement.Elements("Files").Elements("File").Any(xElement2 =>
                        (string)xElement2.Attribute("FileMask") == fileMask))
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    // Both reads run for every Level visited up to a match, so each of those needs
                    // a LevelName attribute and an MsLevel element with a LevelName attribute;
                    // levels after the first match are never read.
                    var levelName2 = xElement.Attribute("LevelName").Value;
                    var msLevelName = xElement.Element("MsLevel").Attribute("LevelName").Value;

                    if (levelName2 == levelName && !string.IsNullOrEmpty(msLevelName))
                        return true;
                }

            // Reached when no rule matches the mask, the matching rule has no levels, or no level
            // passes both tests.
            return false;
        }

        /// <summary>
        /// ConnectLevel counterpart of IsMsLevelValid, with the same first-rule choice, exact name
        /// match and disregard of Inactive, testing the ConnectLevel child's name instead.
        /// </summary>
        public static bool IsConnectLevelValid(string fileName, string levelName)
        {
            var fileMask = Files.GetFileMask(fileName);

            var standardsXmlFilePath = Utilities.GetStandardsXmlFilePath();
            var standardsXml = XElement.Load(standardsXmlFilePath);
            var xElements = standardsXml.Elements("Rules").Elements("Rule")
                .Where(xElement =>
                    xElement.Elements("Files").Elements("File").Any(xElement2 =>
                        (string)xElement2.Attribute("FileMask") == fileMask))
                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    var levelName2 = xElement.Attribute("LevelName").Value;
                    var connectLevelName = xElement.Element("ConnectLevel").Attribute("LevelName").Value;

                    if (levelName2 == levelName && !string.IsNullOrEmpty(connectLevelName))
                        return true;
                }

            return false;
        }
        /// <summary>
        /// Same test as the XML-reading IsConnectLevelValid, but over preloaded
        /// CADDStandardsLookupXmlData and CADDStandardsXmlData, so no file is read and the mask
        /// comes from the lookup data.
        /// </summary>
        public static bool IsConnectLevelValid(string fileName, string levelName, CADDStandardsLookupXmlData standardsLookupXmlData, CADDStandardsXmlData standardsXmlData)
        {
            var fileMask = Files.GetFileMask(fileName, standardsLookupXmlData);

            var xElements = standardsXmlData.Rules.RulesList
                .Where(rules =>
                    rules.Files.FilesList.Any(files =>
                        files.FileMask == fileMask))
                .Select(rules => rules.Levels.LevelsList)
                .FirstOrDefault();

            if (xElements != null)
                foreach (var xElement in xElements)
                {
                    var levelName2 = xElement.LevelName;
                    var connectLevelName = xElement.ConnectLevel.LevelName;

                    // Example: for levelName "Road" an entry named "road" does not match because
                    // == is case-sensitive, and an entry "Road" whose ConnectLevel name is null or
                    // empty is passed over while the loop goes on to later entries.
                    if (levelName2 == levelName && !string.IsNullOrEmpty(connectLevelName))
                        return true;
                }

            return false;
        }

        /// <summary>
        /// Tells whether the lookup file has a Level with exactly this LevelName in which at least
        /// one of IsByLevelColor, IsByLevelWeight or IsByLevelLineStyle reads "true"; Inactive is
        /// not read.
        /// </summary>
        public static bool IsCriticalLevel(string levelName)
        {
            var standardsLookupXmlFilePath = Utilities.GetStandardsLookupXmlFilePath();
            var xElement = XElement.Load(standardsLookupXmlFilePath);

            // Each Select wraps the previous anonymous object in a new one as s, so in the filter
            // s.xElement4 is IsByLevelLineStyle, s.s.xElement3 IsByLevelWeight, s.s.s.xElement2
            // IsByLevelColor, and s.s.s.s holds the LevelName attribute and the Level. A Level
            // missing any of these is skipped, not an error. Flags are compared as raw text with
            // "true", so "1", "True" or padded text count as not set, though XmlConvert.ToBoolean
            // elsewhere accepts "1".
            var levels = xElement.Elements("Levels").Elements("Level")
                .Select(xElement1 => new
                {
                    xElement1
                        ,
                    xAttribute = xElement1.Attribute("LevelName")
                })
                .Select(s => new
                {
                    s,
                    xElement2 = s.xElement1.Element("IsByLevelColor")
                })
                .Select(s => new
                {
                    s,
                    xElement3 = s.s.xElement1.Element("IsByLevelWeight")
                })
                .Select(s => new
                {
                    s,
                    xElement4 = s.s.s.xElement1.Element("IsByLevelLineStyle")
                })
                .Where(s => s.s.s.xElement2 != null && s.s.xElement3 != null && s.xElement4 != null && s.s.s.s.xAttribute != null && (s.s.s.xElement2.Value == "true" || s.s.xElement3.Value == "true" || s.xElement4.Value == "true") && s.s.s.s.xAttribute.Value == levelName)
                .Select(s => s.s.s.s.xElement1);

            // The query is lazy and FirstOrDefault stops at the first qualifying Level, so
            // duplicate names do not change the answer. Example: a Level "X" with IsByLevelColor
            // "false" and IsByLevelWeight "true" gives true for "X", and one with all three
            // "false" gives false.
            var level = levels.FirstOrDefault();

            return level != null;
        }

    }
}
