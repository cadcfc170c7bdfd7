/*
 * Reads layer definitions from XML standards files and turns them into LevelData lists or yes/no
 * answers. It uses two sources: a lookup file whose root holds Levels/Level elements, and a
 * standards file whose Rules/Rule elements each pair file masks with their own levels. Each public
 * method loads its file again from disk, so no state is shared between calls and they can be made
 * in any order. A level counts as a C3D layer only when its C3dLayer child carries a non-empty
 * LevelName attribute.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Domain;

namespace PELTELIN.CADD.Standards
{
    /// <summary>
    /// Holds only static methods. Every method reads the level elements Description, SubGroup,
    /// IsByLevelColor, IsByLevelWeight, IsByLevelLineStyle, Transparency, Plot and Inactive the
    /// same way, so a change to the level schema has to be made in each copy.
    /// </summary>
    public class Layers
    {



        #region GetC3DLayers
        /// <summary>
        /// Gets a list of CAD Standards C3D layers.
        /// </summary>
        /// <returns></returns>
        public static List<LevelData> GetC3DLayers(bool includeInactive = true)
        {
            // Levels come from the lookup file here, not from the per-file rules, so the result
            // does not depend on any drawing.
            var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            var xDoc = XElement.Load(xmlFilePath);

            // Both branches keep only levels whose C3dLayer LevelName attribute is non-empty. The
            // second branch also drops levels whose Inactive value parses as true. Each Level must
            // have a C3dLayer element with a LevelName attribute, or the query throws a
            // NullReferenceException when ToList runs it.
            var qLevels = includeInactive ?
                                (from xElement1 in from xElement1 in xDoc.Elements("Levels").Elements("Level")
                                                   where xElement1.Element("C3dLayer").Attribute("LevelName").Value != ""
                                                   select xElement1
                                 select new LevelData()
                                {
                                    // XmlConvert.ToBoolean accepts only "true", "false", "1" and
                                    // "0", after trimming whitespace, and throws a FormatException
                                    // otherwise. ToInt32 throws on non-integer text, so one
                                    // malformed level makes the whole call fail.
                                    LevelName = xElement1.Attribute("LevelName").Value,
                                    Description = xElement1.Element("Description").Value,
                                    SubGroup = xElement1.Element("SubGroup").Value,
                                    IsByLevelColor = XmlConvert.ToBoolean(xElement1.Element("IsByLevelColor").Value),
                                    IsByLevelWeight = XmlConvert.ToBoolean(xElement1.Element("IsByLevelWeight").Value),
                                    IsByLevelLineStyle = XmlConvert.ToBoolean(xElement1.Element("IsByLevelLineStyle").Value),
                                    Transparency = XmlConvert.ToInt32(xElement1.Element("Transparency").Value),
                                    Plot = XmlConvert.ToBoolean(xElement1.Element("Plot").Value),
                                    Inactive = XmlConvert.ToBoolean(xElement1.Element("Inactive").Value)
                                }).ToList() :
                                (from xElement1 in from xElement1 in xDoc.Elements("Levels").Elements("Level")
                                                   where
                                                       XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) == false &&
                                                       xElement1.Element("C3dLayer").Attribute("LevelName").Value != ""
                                                   select xElement1
                                 select new LevelData()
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
            
            var qLayers = qLevels;

            return qLayers;
        }

        /// <summary>
        /// Gets a list of CAD Standards C3D layers for the specified filename.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="includeInactive"></param>
        /// <returns></returns>
        public static List<LevelData> GetC3DLayersByFileName(string fileName, bool includeInactive = true)
        {
            var layerList = new List<LevelData>();

            // The mask is what ties the drawing name to a Rule. The rule's File elements must
            // carry exactly this string.
            string fileMask = Files.GetFileMask(fileName);
            var xmlFilePath = Utilities.GetStandardsXmlFilePath();

            var xDoc = XElement.Load(xmlFilePath);
            // Picks the first Rule with any File whose FileMask attribute equals the mask. A File
            // without the attribute casts to null and does not match. If rules A and B both list
            // mask X, only A's levels are returned. FirstOrDefault yields null when no rule
            // matches.
            var qLevels = (from xElement in xDoc.Elements("Rules").Elements("Rule")
                           where
                               xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                           select xElement.Elements("Levels").Elements("Level").ToList()).FirstOrDefault();

            // When no rule matches, the method returns an empty list rather than null.
            if (qLevels != null)
            {
                foreach (var element in qLevels)
                {
                    // Take includeInactive true with an empty C3D name: the else branch runs, but
                    // it repeats the non-empty check, so nothing is added. The else branch only
                    // adds layers when includeInactive is false.
                    if (includeInactive && element.Element("C3dLayer").Attribute("LevelName").Value != "")
                    {
                        var layer = new LevelData()
                        {
                            LevelName = element.Attribute("LevelName").Value,
                            Description = element.Element("Description").Value,
                            SubGroup = element.Element("SubGroup").Value,
                            IsByLevelColor = XmlConvert.ToBoolean(element.Element("IsByLevelColor").Value),
                            IsByLevelWeight = XmlConvert.ToBoolean(element.Element("IsByLevelWeight").Value),
                            IsByLevelLineStyle = XmlConvert.ToBoolean(element.Element("IsByLevelLineStyle").Value),
                            Transparency = XmlConvert.ToInt32(element.Element("Transparency").Value),
                            Plot = XmlConvert.ToBoolean(element.Element("Plot").Value),
                            Inactive = XmlConvert.ToBoolean(element.Element("Inactive").Value)
                        };

                        layerList.Add(layer);
                    }
                    else
                    {
                        // Here the level must be active, meaning Inactive parses as false, and
                        // must have a C3D name.
                        if (!XmlConvert.ToBoolean(element.Element("Inactive").Value) &&
                            element.Element("C3dLayer").Attribute("LevelName").Value != ""
                        )
                        {
                            var layer = new LevelData()
                            {
                                LevelName = element.Attribute("LevelName").Value,
                                Description = element.Element("Description").Value,
                                SubGroup = element.Element("SubGroup").Value,
                                IsByLevelColor = XmlConvert.ToBoolean(element.Element("IsByLevelColor").Value),
                                IsByLevelWeight = XmlConvert.ToBoolean(element.Element("IsByLevelWeight").Value),
                                IsByLevelLineStyle = XmlConvert.ToBoolean(element.Element("IsByLevelLineStyle").Value),
                                Transparency = XmlConvert.ToInt32(element.Element("Transparency").Value),
                                Plot = XmlConvert.ToBoolean(element.Element("Plot").Value),
                                Inactive = XmlConvert.ToBoolean(element.Element("Inactive").Value)
                            };

                            layerList.Add(layer);
                        }
                    }
                }


            }

            // Layers keep the document order of the matched rule's Level elements.
            return layerList;
        }

        /// <summary>
        /// For a given FileMask, Determine if the specified Layer is a valid C3D layer, return bool value
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="layerName"></param>
        /// <returns></returns>
        public static bool IsC3DLayerValid(string fileName, string layerName)
        {
            // Uses the same rule lookup as GetC3DLayersByFileName, so the same first-matching-rule
            // behaviour applies.
            string fileMask = Files.GetFileMask(fileName);
            var xmlFilePath = Utilities.GetStandardsXmlFilePath();

            var xDoc = XElement.Load(xmlFilePath);
            var qLevels = (from xElement in xDoc.Elements("Rules").Elements("Rule")
                           where
                               xElement.Elements("Files").Elements("File").Any(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask)
                           select xElement.Elements("Levels").Elements("Level").ToList()).FirstOrDefault();

            // A drawing whose mask matches no rule has no valid layers.
            if (qLevels == null) return false;

            foreach (var element in qLevels)
            {
                // The == comparison is ordinal and case-sensitive. "C-ROAD" does not match
                // "c-road".
                string znLayerName = element.Attribute("LevelName").Value;
                string c3dLayerName = element.Element("C3dLayer").Attribute("LevelName").Value;

                // The Inactive flag is not read here, so an inactive level with a C3D name still
                // counts as valid. The first matching level ends the search.
                if (znLayerName == layerName && !string.IsNullOrEmpty(c3dLayerName))
                {
                    return true;
                }
            }

            return false;
        }


        /// <summary>
        /// For a given layerName, Determine if the Layer is a critical layer, return bool value
        /// </summary>
        /// <param name="layerName"></param>
        /// <returns></returns>
        public static bool IsCriticalLayer(string layerName)
        {

            // Reads the lookup file, so whether a layer is critical does not depend on any drawing
            // or rule.
            var xmlFilePath = Utilities.GetStandardsLookupXmlFilePath();

            var xDoc = XElement.Load(xmlFilePath);
            // A level is critical only when all three IsByLevel elements have text that is exactly
            // "true". "1" or "True", which XmlConvert accepts elsewhere in this class, do not
            // count here. A level that lacks any of these elements or the LevelName attribute is
            // skipped rather than throwing. For example, color "true", weight "true" and line
            // style "1" give false.
            var xElement =
                (from xElement1 in xDoc.Elements("Levels").Elements("Level")
                 let xAttribute = xElement1.Attribute("LevelName")
                 let xElementIsByLevelColor = xElement1.Element("IsByLevelColor")
                 let xElementIsByLevelWeight = xElement1.Element("IsByLevelWeight")
                 let xElementIsByLevelLineStyle = xElement1.Element("IsByLevelLineStyle")
                 where xElementIsByLevelColor != null &&
                       xElementIsByLevelWeight != null &&
                       xElementIsByLevelLineStyle != null &&
                       xAttribute != null &&
                       (xElementIsByLevelColor.Value == "true" &&
                        xElementIsByLevelWeight.Value == "true" &&
                        xElementIsByLevelLineStyle.Value == "true" &&
                        xAttribute.Value == layerName)
                 select xElement1).FirstOrDefault();
        

            // True when at least one level with this name meets all three conditions.
            return xElement != null;
        }


        #endregion
    }
}
