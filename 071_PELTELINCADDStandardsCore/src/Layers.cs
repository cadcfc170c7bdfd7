/*
 * Reads level definitions from two XML files and turns them into LevelData lists or yes/no
 * answers. GetC3DLayers and IsCriticalLayer read the Levels/Level entries of the lookup file.
 * GetC3DLayersByFileName and IsC3DLayerValid first turn a file name into a mask with
 * Files.GetFileMask. They then find the first Rule in the standards file whose Files list holds
 * that mask and work on that rule's levels. Every call loads its XML file again, and no state is
 * kept between calls.
 */
using PELTELIN.CADD.Standards.Core.Domain;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;

namespace PELTELIN.CADD.Standards.Core {
    public class Layers {
        #region C3D Layers

        public static List<LevelData> GetC3DLayers(bool includeInactive = true) {

            string lookupFilePath = Utilities.GetStandardsLookupXmlFilePath();

            List<LevelData> levelData;
            // The path comes from Utilities, and XElement.Load throws if that file is missing or
            // is not well-formed XML. The returned element is the root, so "Levels" must be a
            // direct child of it.
            var xlookupDoc = XElement.Load(lookupFilePath);

            if (includeInactive) {

                // A level is kept only when its C3dLayer child has a non-empty LevelName
                // attribute. If that child or attribute is missing, the filter throws a
                // NullReferenceException instead of skipping the level. XmlConvert accepts "true",
                // "false", "1" and "0", and any other text throws FormatException.
                levelData = xlookupDoc
                                .Elements("Levels")
                                .Elements("Level")
                                .Where(xElement1 => xElement1.Element("C3dLayer").Attribute("LevelName").Value != "")
                                .Select(xElement1 => new LevelData {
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
            }
            else {

                // Inactive is tested first, and && short-circuits, so the C3dLayer check runs only
                // for active levels. The projection below is the same as in the other branch, so
                // both lists hold identical LevelData for a level that passes both filters.
                levelData = xlookupDoc
                                .Elements("Levels")
                                .Elements("Level")
                                .Where(xElement1 =>
                                    // Inactive = "false"
                                    !XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                    &&
                                    // Has a C3D layer
                                    xElement1.Element("C3dLayer").Attribute("LevelName").Value != "")
                                .Select(xElement1 => new LevelData {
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
            }

            // Exactly one branch assigns levelData, so the result is a list and never null; it is
            // empty when no level passes the filter.
            return levelData;
        }

        public static List<LevelData> GetC3DLayersByFileName(string fileName, bool includeInactive = true) {
            var layers = new List<LevelData>();

            // Find the Rule that contains the selected fileName
            var fileMask = Files.GetFileMask(fileName);

            // Load existing standards definitions
            var standardsFilePath = Utilities.GetStandardsXmlFilePath();
            // Only the first Rule in document order whose File has a matching FileMask is used, so
            // later rules with the same mask are ignored.
            var xdoc = XElement.Load(standardsFilePath);

            // Get the list of Levels for the selected FileType from the Standards
            List<XElement> xlevelsList = xdoc
                                            .Elements("Rules")
                                            .Elements("Rule")
                                            .Where(xElement => xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                            .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                            .FirstOrDefault();

            // Null means no Rule matched the mask. A matching rule with no Level children gives an
            // empty list rather than null.
            if (xlevelsList != null) {

                // With includeInactive true, the first branch takes every level that has a
                // C3dLayer name. A level without one falls to the else-if, which also needs a
                // name, so it is dropped. With includeInactive false, the first branch never runs
                // and only active levels with a name pass. For example, Inactive "true" with
                // C3dLayer "X" is kept only when includeInactive is true.
                foreach (var xlevel in xlevelsList) {

                    // Check if the listed item is valid or not
                    if (includeInactive && xlevel.Element("C3dLayer").Attribute("LevelName").Value != "") {

                        var levelData = new LevelData {
                            LevelName = xlevel.Attribute("LevelName").Value,
                            Description = xlevel.Element("Description").Value,
                            SubGroup = xlevel.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(xlevel.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(xlevel.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(xlevel.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(xlevel.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(xlevel.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(xlevel.Element("Inactive").Value)
                        };

                        layers.Add(levelData);
                    }
                    else if (!XmlConvert.ToBoolean(xlevel.Element("Inactive").Value)
                                && xlevel.Element("C3dLayer").Attribute("LevelName").Value != "") {

                        // The fields are built exactly as in the branch above, so a change to
                        // LevelData mapping must be made in both places and in GetC3DLayers.
                        var levelData = new LevelData {
                            LevelName = xlevel.Attribute("LevelName").Value,
                            Description = xlevel.Element("Description").Value,
                            SubGroup = xlevel.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(xlevel.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(xlevel.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(xlevel.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(xlevel.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(xlevel.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(xlevel.Element("Inactive").Value)
                        };

                        layers.Add(levelData);
                    }
                }
            }

            // The result is an empty list, not null, when no rule matches the mask.
            return layers;
        }

        /// <summary>
        /// The rule is looked up the same way as in GetC3DLayersByFileName, but Inactive is never
        /// read, so an inactive level still counts as valid.
        /// </summary>
        public static bool IsC3DLayerValid(string fileName, string layerName) {

            // Find the Rule that contains the selected fileName
            var fileMask = Files.GetFileMask(fileName);

            // Load existing standards definitions
            var filePaht = Utilities.GetStandardsXmlFilePath();
            var xdoc = XElement.Load(filePaht);

            // Get the list of Levels for the selected FileType from the Standards
            var xlevelsList = xdoc
                                .Elements("Rules")
                                .Elements("Rule")
                                .Where(xElement => xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask))
                                .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList())
                                .FirstOrDefault();

            // A file whose mask matches no Rule is reported as having no valid layer rather than
            // raising an error.
            if(xlevelsList == null) return false;

            foreach (XElement xlevel in xlevelsList) {

                string levelName = xlevel.Attribute("LevelName").Value;
                // This is read for every level before the name test. A level lacking a C3dLayer
                // element or its LevelName attribute throws, even when it comes before the level
                // being sought.
                string c3dLayerName = xlevel.Element("C3dLayer").Attribute("LevelName").Value;

                // Check if the selected layer belongs to appropriate file type and has a C3D layer
                if (levelName == layerName && !string.IsNullOrEmpty(c3dLayerName)) {
                    // The match is an ordinary case-sensitive string comparison of the level's
                    // LevelName attribute with layerName. The first level that matches and has a
                    // C3dLayer name ends the search.
                    return true;
                }
            }

            return false;
        }

        public static bool IsCriticalLayer(string layerName) {

            // Unlike the other methods, this one checks the lookup file, not the rule-specific
            // standards file, so the file name plays no part.
            var lookupFilePath = Utilities.GetStandardsLookupXmlFilePath();
            var xdoc = XElement.Load(lookupFilePath);

            // Each Select wraps the previous anonymous object in a new one, so s.s.s.s.Attribute
            // is the LevelName attribute from the first projection. s.IsByLevelLineStyle is from
            // the last projection. Missing elements or attributes are null-checked, so such levels
            // are skipped instead of throwing. The flags are compared with the literal "true", so
            // "True" or "1" do not count, unlike XmlConvert.ToBoolean elsewhere.
            var criticalLayer = xdoc.Elements("Levels").Elements("Level")
                                .Select(xElement1 => new { xElement1, Attribute = xElement1.Attribute("LevelName") })
                                .Select(s => new { s, IsByLevelColor = s.xElement1.Element("IsByLevelColor") })
                                .Select(s => new { s, IsByLevelWeight = s.s.xElement1.Element("IsByLevelWeight") })
                                .Select(s => new { s, IsByLevelLineStyle = s.s.s.xElement1.Element("IsByLevelLineStyle") })
                                .Where(s => s.s.s.IsByLevelColor != null &&
                                            s.s.IsByLevelWeight != null &&
                                            s.IsByLevelLineStyle != null &&
                                            s.s.s.s.Attribute != null &&
                                            s.s.s.IsByLevelColor.Value == "true" &&
                                            s.s.IsByLevelWeight.Value == "true" &&
                                            s.IsByLevelLineStyle.Value == "true" &&
                                            s.s.s.s.Attribute.Value == layerName)
                                .Select(s => s.s.s.s.xElement1)
                                .FirstOrDefault();

            // The result is true when at least one level has this name and all three ByLevel flags
            // set to "true".
            return criticalLayer != null;
        }

        #endregion
    }
}
