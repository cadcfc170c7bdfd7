using System;
using System.Collections.Generic;
using System.Linq;

namespace PELTELIN.Bentley.MicroStation.Connect.Utilities
{
    /// <summary>
    /// Element helpers of the PELTELIN library: an element's level name, and the elements that lie on named levels.
    /// Inside PELTELIN.Bentley.* the name Bentley binds to this library, so the host's namespaces are reached through
    /// global::Bentley.
    /// </summary>
    public class PELTELINElementUtilities
    {
        /// <summary>The name of the element's level; empty when the element's file has no such level.</summary>
        public static string GetElementLevelName(global::Bentley.DgnPlatformNET.Elements.Element element)
        {
            global::Bentley.DgnPlatformNET.LevelHandle level = element.DgnModel.GetFileLevelCache().GetLevel(element.LevelId);
            return level.IsValid ? level.Name : string.Empty;
        }

        /// <summary>
        /// The elements on any of the named levels (names compared without regard to case, as the host compares level
        /// names): those of the active model, and with allModels those of every model of the active design file.
        /// </summary>
        public static List<global::Bentley.DgnPlatformNET.Elements.Element> FilterElementsByLevelName(List<string> levelNames, bool allModels)
        {
            List<global::Bentley.DgnPlatformNET.Elements.Element> found = new List<global::Bentley.DgnPlatformNET.Elements.Element>();
            global::Bentley.DgnPlatformNET.DgnModel activeModel = global::Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnModel();
            if (activeModel == null)
                return found;
            IEnumerable<global::Bentley.DgnPlatformNET.DgnModel> models = allModels
                ? global::Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile().GetModels()
                : new[] { activeModel };
            foreach (global::Bentley.DgnPlatformNET.DgnModel model in models)
                foreach (global::Bentley.DgnPlatformNET.Elements.Element element in model.GetElements())
                    if (levelNames.Contains(GetElementLevelName(element), StringComparer.OrdinalIgnoreCase))
                        found.Add(element);
            return found;
        }
    }
}
