/*
 * Creates or edits a level in the active design file's level cache from a LevelData record. It
 * also switches two _USTN_CAPABILITY lines in a text file by adding or removing a ## prefix.
 * AddNewLevel and EditLevel follow the same path: get the level's edit handle, set its by-level
 * color, line style, weight, description and plot flag, turn off the four overrides, then call
 * Write on the cache so the changes are saved. UnlockLevels and LockLevels read the whole file,
 * replace exact text and write the result back.
 */
using System;
using System.IO;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using File = System.IO.File;

namespace LevelAddEdit
{
    public class AddEditLevel
    {
        /// <summary>
        /// Creates the level named by levelData.levelName and then fills it in. Every setting goes
        /// through the edit handle and is saved to the file only when fileLevelCache.Write runs at
        /// the end.
        /// </summary>
        public static LevelHandle AddNewLevel(LevelData levelData, bool plot)
        {
            DgnFile dgnfile = Session.Instance.GetActiveDgnFile();
            FileLevelCache fileLevelCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
            LevelHandle levelHandle = fileLevelCache.CreateLevel(levelData.levelName);
            EditLevelHandle eLevelHandle = levelHandle.GetEditHandle();
            LevelDefinitionColor levelColor = new LevelDefinitionColor(levelData.color, Session.Instance.GetActiveDgnFile());
            eLevelHandle.SetByLevelColor(levelColor);

            LevelDefinitionLineStyle levelLineStyleInfo =
                new LevelDefinitionLineStyle(levelData.lineStyleCode, null, dgnfile);
            eLevelHandle.SetByLevelLineStyle(levelLineStyleInfo);
            // Unlike EditLevel, this assigns the code without checking whether another level
            // already uses it.
            eLevelHandle.LevelCode = (LevelCode)levelData.levelCode;
            eLevelHandle.ByLevelWeight = levelData.lineWeight;
            eLevelHandle.Description = levelData.description;
            eLevelHandle.OverrideLineStyleOn = false;
            eLevelHandle.OverrideColorOn = false;
            eLevelHandle.OverrideMaterialOn = false;
            eLevelHandle.OverrideWeightOn = false;
            eLevelHandle.Plot = plot;
            fileLevelCache.Write();

            return levelHandle;
        }

        public static LevelHandle EditLevel(LevelData levelData, bool plot)
        {

            DgnFile dgnfile = Session.Instance.GetActiveDgnFile();
            FileLevelCache fileLevelCache = Session.Instance.GetActiveDgnFile().GetLevelCache();
            // A name that matches no level returns null before any edit is made.
            LevelHandle levelHandle = fileLevelCache.GetLevelByName(levelData.levelName, true);
            if (levelHandle == null || !levelHandle.IsValid)
            {
                return null;
            }
            EditLevelHandle eLevelHandle = levelHandle.GetEditHandle();
            LevelDefinitionColor levelColor = new LevelDefinitionColor(levelData.color, Session.Instance.GetActiveDgnFile());
            eLevelHandle.SetByLevelColor(levelColor);

            LevelDefinitionLineStyle levelLineStyleInfo =
                new LevelDefinitionLineStyle(levelData.lineStyleCode, null, dgnfile);
            eLevelHandle.SetByLevelLineStyle(levelLineStyleInfo);
     
            // The code is assigned only when no valid level already holds it. For example, with
            // levelCode 5 and another level already coded 5, this level keeps its current code,
            // but its other settings are still written.
            if (!fileLevelCache.GetLevelByCode((LevelCode)levelData.levelCode, true).IsValid)
            {
                eLevelHandle.LevelCode = (LevelCode)levelData.levelCode;
            }

            eLevelHandle.ByLevelWeight = levelData.lineWeight;
            eLevelHandle.Description = levelData.description;
            eLevelHandle.OverrideLineStyleOn = false;
            eLevelHandle.OverrideColorOn = false;
            eLevelHandle.OverrideMaterialOn = false;
            eLevelHandle.OverrideWeightOn = false;
            eLevelHandle.Plot = plot;
            fileLevelCache.Write();

            return levelHandle;
        }
        /// <summary>
        /// Leaves both capability lines prefixed with ##. The first Replace strips ## and the
        /// second adds it back to every match, so "##X" and "X" both end as "##X". The text must
        /// match exactly, including the space and the two tabs. The file is written after each
        /// line's change.
        /// </summary>
        public static void UnlockLevels(string path)
        {
            var lines = System.IO.File.ReadAllText(path);
            if (lines.Contains("_USTN_CAPABILITY"))
            {
                lines = lines.Replace("##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE", "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE").Replace("_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE", "##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE");
                System.IO.File.WriteAllText(path, lines);
                lines = lines.Replace("##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE", "_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE").Replace("_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE", "##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE");
                System.IO.File.WriteAllText(path, lines);
            }
        }
        /// <summary>
        /// Removes the ## prefix from both capability lines. It runs only when some
        /// ##_USTN_CAPABILITY text is present, and lines without the prefix are left as they are.
        /// </summary>
        public static void LockLevels(string path)
        {
            var lines = System.IO.File.ReadAllText(path);
            if (lines.Contains("##_USTN_CAPABILITY"))
            {
                lines = lines.Replace("##_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE", "_USTN_CAPABILITY \t\t= -CAPABILITY_LEVELS_CREATE");
                System.IO.File.WriteAllText(path, lines);
                lines = lines.Replace("##_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE", "_USTN_CAPABILITY \t\t> +CAPABILITY_ALLOW_LEVELS_DELETE");
                System.IO.File.WriteAllText(path, lines);
            }
        }
    }
}
