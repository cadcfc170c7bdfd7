/*
 * Reads CAD level standards from XML and turns matching Level entries into LevelData objects or
 * yes/no answers. Two files are used: the lookup file, whose root holds Levels/Level directly,
 * serves GetC3DLayers and IsCriticalLayer. The standards file nests Levels inside Rules/Rule
 * entries that are keyed by Files/File FileMask, and serves the per-file methods. Each call loads
 * its file again, and no state is kept between calls. In the methods other than IsCriticalLayer, a
 * level counts as a Civil 3D layer only when the LevelName attribute on its C3dLayer child is
 * non-empty.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using PELTELIN.CADD.Standards.Data;

namespace PELTELIN.CADD.Standards;

public class Layers
{
    /// <summary>
    /// Returns every lookup-file level that has a non-empty C3dLayer name. With includeInactive
    /// false, it also drops levels whose Inactive parses as true. A missing child element makes
    /// .Value throw a NullReferenceException, and a flag or Transparency text that XmlConvert
    /// cannot parse throws a FormatException.
    /// </summary>
    public static List<LevelData> GetC3DLayers(bool includeInactive = true)
    {
        var filePath = Utilities.GetStandardsLookupXmlFilePath();
        List<LevelData> levelDataCollection;
        // The whole file is parsed on every call, so callers looping over many layers pay this
        // cost each time.
        var xElement = XElement.Load(filePath);

        if (includeInactive)
        {
            // Inactive is parsed in the Select only for levels the filter keeps, so a malformed
            // Inactive value on a level with an empty C3dLayer name is never read here.
            levelDataCollection = xElement.Elements("Levels").Elements("Level")
                .Where(xElement1 => xElement1.Element("C3dLayer").Attribute("LevelName").Value != "")
                .Select(xElement1 => new LevelData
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
            // Because && short-circuits left to right, Inactive is parsed before the C3dLayer
            // check. A malformed Inactive value therefore throws even on a level that would be
            // skipped for its empty C3dLayer name.
            levelDataCollection = xElement.Elements("Levels").Elements("Level")
                .Where(xElement1 =>
                    !XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) &&
                    xElement1.Element("C3dLayer").Attribute("LevelName").Value != "").Select(xElement1 =>
                    new LevelData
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

        return levelDataCollection;
    }


    /// <summary>
    /// Builds LevelData for the levels of the rule that applies to fileName. It returns an empty
    /// list, not null, when no rule matches.
    /// </summary>
    public static List<LevelData> GetC3DLayersByFileName(string fileName, bool includeInactive = true)
    {
        var levelDatas = new List<LevelData>();

        var fileMask = Files.GetFileMask(fileName);

        var filePath = Utilities.GetStandardsXmlFilePath();
        var xElement = XElement.Load(filePath);
        // A rule matches when any of its File entries has a FileMask equal to fileMask.
        // FirstOrDefault keeps only the first matching rule, so later rules with the same mask are
        // ignored. Null here means no rule matched; a matching rule with no levels gives an empty
        // list instead.
        var elements = xElement.Elements("Rules").Elements("Rule").Where(xElement =>
                xElement.Elements("Files").Elements("File").Where(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask).Any())
            .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList()).FirstOrDefault();

        if (elements != null)
        {
            foreach (var xElement1 in elements)
            {
                // With includeInactive true, any level with a C3dLayer name is added here. When
                // that test fails, the else-if still runs and parses Inactive. For example, with
                // includeInactive false and Inactive "true", neither branch adds the level.
                if (includeInactive && xElement1.Element("C3dLayer").Attribute("LevelName").Value != "")
                {
                    var levelData = new LevelData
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

                    levelDatas.Add(levelData);
                }
                else if (!XmlConvert.ToBoolean(xElement1.Element("Inactive").Value) &&
                         xElement1.Element("C3dLayer").Attribute("LevelName").Value != "")
                {
                    var levelData = new LevelData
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

                    levelDatas.Add(levelData);
                }
            }
        }

        return levelDatas;
    }

    /// <summary>
    /// Answers whether layerName appears, by exact case-sensitive match, as a level with a
    /// non-empty C3dLayer name in the rule for fileName. It uses the same first-matching-rule
    /// lookup as GetC3DLayersByFileName, and returns false when no rule matches.
    /// </summary>
    public static bool IsC3DLayerValid(string fileName, string layerName)
    {
        var fileMask = Files.GetFileMask(fileName);

        var filePath = Utilities.GetStandardsXmlFilePath();
        var xElement = XElement.Load(filePath);
        var elements = xElement.Elements("Rules").Elements("Rule").Where(xElement =>
                xElement.Elements("Files").Elements("File").Where(xElement2 => (string)xElement2.Attribute("FileMask") == fileMask).Any())
            .Select(xElement => xElement.Elements("Levels").Elements("Level").ToList()).FirstOrDefault();

        if (elements == null) return false;

        foreach (var xElement1 in elements)
        {
            var levelName = xElement1.Attribute("LevelName").Value;
            var c3dLayer = xElement1.Element("C3dLayer").Attribute("LevelName").Value;
            // Returns on the first matching level, so duplicate level names do not change the
            // result.
            if (levelName == layerName && !string.IsNullOrEmpty(c3dLayer)) return true;
        }

        return false;
    }

    /// <summary>
    /// Checks the lookup file, not any per-file rule. A layer is critical when a level named
    /// exactly layerName has all three ByLevel flags set.
    /// </summary>
    public static bool IsCriticalLayer(string layerName)
    {
        var filePath = Utilities.GetStandardsLookupXmlFilePath();
        var xElement = XElement.Load(filePath);

        var element = (from xElement1 in xElement.Elements("Levels").Elements("Level")
            let xAttribute = xElement1.Attribute("LevelName")
            let xElement2 = xElement1.Element("IsByLevelColor")
            let xElement3 = xElement1.Element("IsByLevelWeight")
            let xElement4 = xElement1.Element("IsByLevelLineStyle")
            where xElement2 is not null &&
                  xElement3 is not null &&
                  xElement4 is not null &&
                  xAttribute is not null &&
                  xElement2.Value == "true" &&
                  xElement3.Value == "true" &&
                  xElement4.Value == "true" &&
                  xAttribute.Value == layerName
            select xElement1).FirstOrDefault();

        // An unknown layer name and a known one without all three flags both give false.
        return element != null;
    }
}
