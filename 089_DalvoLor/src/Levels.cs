/*
 * Looks up levels of the active design file by name. The COM object model serves Level objects,
 * and the managed level cache serves level ids and by-level line styles.
 */
using System;
using Bentley.Interop;
using Bentley.Interop.MicroStationDGN;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;

namespace DalvoLor
{
    public static class Levels
    {
        public static Level LevelFromName(String levelName)
        {
            Level comp;

            try
            {
                // When Find throws, the level named "Default" is used instead.
                comp = Program.microstation.ActiveDesignFile.Levels.Find(levelName);
            }
            catch
            {
                Console.WriteLine("Level [" + levelName + "] not found. Setting element to level 0.");
                comp = Program.microstation.ActiveDesignFile.Levels.Find("Default");
            }

            return comp;
        }

        public static LevelDefinitionLineStyle LineStyleParamsFromLevelName(string levelName)
        {
            FileLevelCache lvlChache = Program.ActiveDgnFile.GetLevelCache();
            LevelHandle lvlHandle = lvlChache.GetLevelByName(levelName, true);
            // A missing or invalid level yields the default value, which CreateElement treats as
            // no line style to apply.
            if (lvlHandle == null || !lvlHandle.IsValid)
                return default(LevelDefinitionLineStyle);
            return lvlHandle.GetByLevelLineStyle();
        }

        public static LevelId LevelIdFromName(string levelName) {
            var lvlChache = Program.ActiveDgnFile.GetLevelCache();
            LevelHandle lvlHandle = lvlChache.GetLevelByName(levelName, true);
            // An unknown name yields the default LevelId.
            if (lvlHandle != null)
                return lvlHandle.LevelId;
            else
                return default(LevelId);
        }
    }

}
