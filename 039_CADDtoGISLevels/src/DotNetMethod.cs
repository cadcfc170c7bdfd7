using System.Collections.Generic;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace CADDtoGISLevels
{
    /// <summary>
    /// The DgnPlatformNET way of the level scan: a model loaded from a file that is not the active one.
    /// </summary>
    public static class DotNetMethod
    {
        /// <summary>
        /// The model's elements that lie on a level of the file that plots, leaving out the "_civil_construction"
        /// level, as the COM scan does.
        /// </summary>
        public static List<Element> ProcessModel(DgnFile dgnFile, DgnModel model)
        {
            List<Element> enabledLevelElements = new List<Element>();
            FileLevelCache levelCache = dgnFile.GetLevelCache();
            foreach (Element element in model.GetElements())
            {
                LevelHandle level = levelCache.GetLevel(element.LevelId);
                if (level != null && level.IsValid && level.Plot && level.Name.ToLower() != "_civil_construction")
                    enabledLevelElements.Add(element);
            }
            return enabledLevelElements;
        }
    }
}
