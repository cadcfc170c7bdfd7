/*
 * Finds levels by name in the active design file through the interop API. If the lookup throws, it
 * falls back to the level named "Default".
 */
using Bentley.DgnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using System;

namespace PavementMarkingTool
{
    public static class Levels
    {
        //These are DGN dependant levels
        public static LevelId GetLevelIdByName(string levelName)
        {
            try
            {
                return ((Bentley.DgnPlatformNET.LevelId)Program.microstation.ActiveDesignFile.Levels.Find(levelName, null).ID);             
            }
            catch
            {
                // Any exception from the lookup counts as not found: a message goes to the console
                // and the "Default" lookup follows. If "Default" is also missing, that second
                // lookup is outside the try, so its exception propagates.
                Console.WriteLine(string.Format("Level [{0}] not found. Setting element to level 0.", levelName));
            }
            return ((Bentley.DgnPlatformNET.LevelId)Program.microstation.ActiveDesignFile.Levels.Find("Default", null).ID);
        }

        /// <summary>
        /// Returns the interop Level object itself rather than its ID, with the same fallback.
        /// </summary>
        public static Level LevelFromName(string levelName)
        {
            try
            {
                return Program.microstation.ActiveDesignFile.Levels.Find(levelName, null);
            }
            catch
            {
                Console.WriteLine(string.Format("Level [{0}] not found. Setting element to level 0.", levelName));
            }
            return Program.microstation.ActiveDesignFile.Levels.Find("Default", null);
        }
    }
}
