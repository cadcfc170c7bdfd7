namespace Common
{
    using Bentley.DgnPlatformNET;
    using Bentley.GeometryNET;
    using Bentley.GeometryNET.Extensions;
    using Bentley.Interop.MicroStationDGN;
    using Bentley.MstnPlatformNET;
    using Bentley.MstnPlatformNET.InteropServices;
    using System;
    using System.Collections.Generic;
    using System.IO;


    public static class LevelUtility
    {
        /// <summary>
        /// Dump File Level Cache and Library Level Caches
        /// </summary>
        /// <remarks>View level cache with Windows >> Dialog Boxes >> Level Manager</remarks>
        public static void DumpAllLevels()
        {
            // Prints the active file's levels to the status bar, then the levels of each
            // element-style dgnlib.
            using(FileLevelCache fileLevelCache = Session.Instance.GetActiveDgnFile().GetLevelCache())
            {
                uint levelCount = fileLevelCache.GetLevelCount();
                // The true argument also counts levels that come from dgnlibs.
                uint n = fileLevelCache.GetLevelCount(true);

                MessageCenter.Instance.StatusMessage = string.Format("Levels in file: {0}, levels including dgnlibs: {1}.", levelCount, n);

                foreach (LevelHandle i in fileLevelCache.GetHandles())
                {
                    MessageCenter.Instance.StatusMessage = i.Name;
                }
            }

            DgnLibIterator iter = new DgnLibIterator(DgnLibSelector.ElementStyles);
            foreach (DgnFile dgnLibFile in iter)
            {
                using (FileLevelCache cache = dgnLibFile.GetLevelCache())
                {
                    MessageCenter.Instance.StatusMessage = "DgnLib name: " + Path.GetFileName(dgnLibFile.GetFileName()) + ".";
                    foreach (LevelHandle i in cache.GetHandles())
                    {
                        MessageCenter.Instance.StatusMessage = i.Name;
                    }
                }
            }
        }


        /// <summary>
        /// Get active DgnFile.
        /// </summary>
        /// <returns>Returns active DgnFile.</returns>
        public static DgnFile GetActiveDgnFile()
        {
            return Session.Instance.GetActiveDgnFile();
        }

        /// <summary>
        /// Attachment Filter.  Acknowledges/Rejects Attachment as Valid
        /// </summary>
        /// <param name="attachment"></param>
        /// <returns>Returns true/false if an attachment is valid.</returns>
        private static bool DgnAttachmentFilter(DgnAttachment attachment)
        {
            // Accepts only attachments whose file was found.
            return (!attachment.IsMissingFile);
        }


        /// <summary>
        /// Find Level by name
        /// </summary>
        /// <param name="levelName"></param>
        /// <returns>Returns levelID if an identically named level exists.</returns>
        /// <remarks>The Level Manager contains File Level Cache and Library Level Cache.
        /// Before using a level from a library, it must be attached to the design file.</remarks>
        public static LevelId GetLevelByName(string levelName)
        {
            FileLevelCache fileLevelCache = LevelUtility.GetActiveDgnFile().GetLevelCache();
            LevelHandle levelHandle = fileLevelCache.GetLevelByName(levelName, true);
            if (levelHandle.Status == LevelCacheErrorCode.Success) { return levelHandle.LevelId; }

            DgnLibIterator iter = new DgnLibIterator(DgnLibSelector.Attached);
            foreach (DgnFile dgnLibFile in iter)
            {
                using (FileLevelCache levelCache = dgnLibFile.GetLevelCache())
                {
                    levelHandle = levelCache.GetLevelByName(levelName, true);
                    if (levelHandle.Status == LevelCacheErrorCode.Success) { return levelHandle.LevelId; }
                }
            }
            return (LevelId)(-1);
        }


        /// <summary>
        /// Find level by name using COM
        /// </summary>
        /// <param name="levelName"></param>
        /// <returns></returns>
        public static LevelId GetLevelByNameCOM(string levelName)
        {
            // Goes through COM; unlike GetLevelByName, it has no not-found return value and
            // depends on what Levels.Find gives for an unknown name.
            Bentley.Interop.MicroStationDGN.Level level = Utilities.ComApp.ActiveDesignFile.Levels.Find(levelName);
            return ((LevelId)level.ID);
        }

        /// <summary>
        /// Builds List of levels from a LevelCache that haven't been added yet.
        /// </summary>
        /// <param name="layers"></param>
        public static void BuilldLayerList(ref List<string> layers)
        {
            var handles = Common.LevelUtility.GetActiveDgnFile().GetLevelCache().GetHandles();
            foreach (LevelHandle lh in handles)
            {
                if (layers.Find(x => x.Equals(lh.Name)) == null) { layers.Add(lh.Name); }
            }

            DgnLibIterator iter = new DgnLibIterator(DgnLibSelector.ElementStyles);
            foreach (DgnFile dgnLib in iter)
            {
                using (FileLevelCache cache = dgnLib.GetLevelCache())
                {
                    handles = cache.GetHandles();
                    foreach (LevelHandle lh in handles)
                    {
                        if (layers.Find(x => x.Equals(lh.Name)) == null) { layers.Add(lh.Name); }
                    }
                }
            }
        }
    }
}
