namespace PlaceBlockGroup
{
    using System;
    using Bentley.DgnPlatformNET;
    using Bentley.Interop.MicroStationDGN;

    /// <summary>Level tools</summary>
    public static class Levels
    {
        /// <returns>
        ///     Returns level from level name, or the level "Default" if it cannot be found
        /// </returns>
        /// <param name="levelName">Name of a level</param>
        /// <remarks>If a level cannot be found in DGN file return the 'Default' level</remarks>
        public static Level LevelFromName(string levelName)
        {
            try
            {
                // If the named level is not found, the resulting exception is caught below and the
                // "Default" level is returned instead.
                return
                    Program.microstation.ActiveDesignFile.Levels.Find(levelName, null);
            }
            catch
            {
                Console.WriteLine("Level [" + levelName + "] not found. Setting element to level 0.");
            }

            // This lookup is not guarded, so an exception is thrown to the caller when the file
            // has no "Default" level either.
            return Program.microstation.ActiveDesignFile.Levels.Find("Default", null);
        }

        /// <summary>
        /// Get level line style settings
        /// </summary>
        /// <param name="levelName">level name</param>
        /// <returns>line style parameters from level name</returns>
        public static LevelDefinitionLineStyle LineStyleParamsFromLevelName(string levelName)
        {
            // No null check here, unlike LevelIdFromName, so an unknown level name ends in an
            // exception rather than a fallback.
            return Program.ActiveDgnFile.GetLevelCache().GetLevelByName(levelName, true).GetByLevelLineStyle();
        }

        /// <summary>
        /// Helper function returns the LevelId from a standard LevelCache
        /// </summary>
        /// <param name="levelName"></param>
        /// <returns></returns>
        public static LevelId LevelIdFromName(string levelName)
        {
            var level = Program.ActiveDgnFile.GetLevelCache().GetLevelByName(levelName, true);
            if (level != null)
            {
                return level.LevelId;
            }

            // Zero is the fallback id when the name is not found, so callers cannot tell a missing
            // level from level id 0.
            return (LevelId)0;
        }
    }
}
