/*
 * Resolves level names to LevelIds and lists level names. It looks first in the active design
 * file's level cache and then in level libraries enumerated by DgnLibIterator. GetLevelByName and
 * GetLevelByNameCOM turn a null or empty name into the name of level number 0, and report failures
 * as LevelId.Invalid instead of throwing. DumpAllLevels and BuilldLayerList walk the active file
 * and libraries: one writes the names as status messages, the other merges them without duplicates
 * into a caller's list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using Bentley.MstnPlatformNET.InteropServices;
using DgnFile = Bentley.DgnPlatformNET.DgnFile;
using static Common.LogUtility;
namespace Common
{
    /// <summary>
    /// Contains various helper functions for dealing with 
    /// levels of the active dgn and dgn libraries.
    /// </summary>
    public static class LevelUtility
    {
        /// <summary>
        /// Dumps to output all levels of active dgn and dgn attachments
        /// </summary>
        public static void DumpAllLevels()
        {
            var dgnFile = Session.Instance.GetActiveDgnFile();
            using (var levelCache = dgnFile.GetLevelCache())
            {
                var levelCount = levelCache.GetLevelCount();
                // The second count passes true and is labelled in the message as including level
                // libraries.
                var levelCountWithData = levelCache.GetLevelCount(true);
                MessageCenter.Instance.StatusMessage
                    = $@"Levels in file: {levelCount}, levels including dgnlibs: {levelCountWithData}.";
                var levelNames = levelCache.GetHandles();
                foreach (var item in levelNames)
                {
                    MessageCenter.Instance.StatusMessage =
                        item.Name;
                }
            }

            // Each library selected by ElementStyles gets a message with its file name, followed
            // by one status message per level name.
            var libs = new DgnLibIterator(DgnLibSelector.ElementStyles);
            foreach (var item in libs)
            {
                using (var levelCache = item.GetLevelCache())
                {
                    MessageCenter.Instance.StatusMessage = $"DgnLib name: {Path.GetFileName(item.GetFileName())}.";
                    var levelNames = levelCache.GetHandles();
                    foreach (var item2 in levelNames)
                    {
                        MessageCenter.Instance.StatusMessage = 
                            item2.Name;
                    }
                }
            }
        }

        /// <summary>
        /// GetActiveDgnFile gets the activeDgnFile
        /// </summary>
        /// <returns></returns>
        public static DgnFile GetActiveDgnFile()
        {
            return Session.Instance.GetActiveDgnFile();
        }

        private static bool DgnAttachmentFilter(DgnAttachment attachment)
        {
            // Accepts an attachment only when its file is present.
            return (!(attachment.IsMissingFile));
        }

        /// <summary>
        /// Returns the LevelId of the specificed levelName
        /// </summary>
        /// <param name="levelName"></param>
        /// <returns></returns>
        public static LevelId GetLevelByName(string levelName)
        {
            try
            {
                // Only null and empty names trigger the level-0 fallback here; a whitespace-only
                // name is looked up as given.
                if (string.IsNullOrEmpty(levelName))
                {
                    LogUtility.Log("Function GetLevelByName:Level Name " + levelName + " could not be set.");
                    levelName = Utilities.ComApp.ActiveModelReference.DesignFile.Levels.FindByNumber(0).Name;
                    
                }
                //  Get a handle for the currently loaded design file. 
                var activeDgnFile = GetActiveDgnFile();
                var levelCache = activeDgnFile.GetLevelCache();
                // The active file's cache is tried before any library, so a name defined in both
                // resolves to the active file's level.
                var levelId = levelCache.GetLevelByName(levelName,true);

                if (levelId.Status == LevelCacheErrorCode.Success)
                {
                    return levelId.LevelId;
                }

                // The library loop reads lCache, so each library's own levels are looked up.
                var libs = new DgnLibIterator(DgnLibSelector.AttachmentLevels);
                // Libraries are chosen here with AttachmentLevels, while DumpAllLevels and
                // BuilldLayerList use ElementStyles, so the libraries searched may differ from
                // those listed.
                foreach (var item in libs)
                {
                    using (var lCache = item.GetLevelCache())
                    {
                        levelId = lCache.GetLevelByName(levelName, true);
                        if (levelId.Status == LevelCacheErrorCode.Success)
                        {
                            return levelId.LevelId;
                        }
                    }
                }

                // The name was found nowhere; callers test for LevelId.Invalid.
                return LevelId.Invalid;
            }
            catch (Exception ex)
            {
                LogEx(ex);
                return LevelId.Invalid;
            }
            

        }

        /// <summary>
        /// Returns the LevelId of the specificed levelName
        /// </summary>
        /// <param name="levelName"></param>
        /// <returns></returns>
        public static LevelId GetLevelByNameCOM(string levelName)
        {
            try
            {
                if (string.IsNullOrEmpty(levelName))
                {
                    LogUtility.Log("Function GetLevelByNameCOM:Level Name " + levelName + " could not be set.");
                    levelName = Utilities.ComApp.ActiveModelReference.DesignFile.Levels.FindByNumber(0).Name;

                }

                // Only the active design file is searched, through COM. Whether Find throws or
                // yields no level object, the catch turns the failure into LevelId.Invalid.
                var comLevel = Utilities.ComApp.ActiveDesignFile.Levels.Find(levelName, null);
                return (LevelId)comLevel.ID;
            }
            catch (Exception ex)
            {
                LogEx(ex);
                return LevelId.Invalid;
            }


        }


        /// <summary>
        /// building a list or array of layers. 
        /// </summary>
        /// <param name="layers">a list or array returns built layer strings</param>
        public static void BuilldLayerList (ref List<string> layers)
        {
            // Appends to the caller's list and keeps the entries already in it. A name is added
            // only when no exact, case-sensitive match is present, e.g. starting with ["A"] and
            // levels A, B and b gives ["A", "B", "b"].
            var dgnFile = GetActiveDgnFile();
            var lc = dgnFile.GetLevelCache();
            var e = lc.GetHandles().GetEnumerator();
            while (e.MoveNext())
            {
                var lh = (LevelHandle)e.Current;
                // For a list of strings, Find returns null on a miss, which is what this test
                // relies on.
                if (layers.Find(delegate (string x) { return (x.Equals(lh.Name)); }) == null)
                    layers.Add(lh.Name);

                
            }
            // Library levels are merged after the active file's, so the active file's names come
            // first among the added entries.
            var libs = new DgnLibIterator(DgnLibSelector.ElementStyles);
            foreach (var item in libs)
            {
                using (var flc = item.GetLevelCache())
                {
                    e = flc.GetHandles().GetEnumerator();
                    while (e.MoveNext())
                    {
                        var lh = (LevelHandle)e.Current;
                        if (layers.Find(delegate (string x) { return (x.Equals(lh.Name)); }) == null)
                            layers.Add(lh.Name);
                    }
                }
            }
            return;
        }

        

    }
}
