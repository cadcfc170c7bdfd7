/*
 * Reads level definitions from the active MicroStation design file and from DgnLib libraries.
 * DumpAllLevels posts level counts and names as message center status text. GetLevelByName and
 * GetLevelByNameCOM turn a name into a LevelId, through the DgnPlatform level cache or through the
 * COM interop object model. BuilldLayerList gathers distinct level names into a caller's list.
 * Both lookups report failure as a LevelId of -1 instead of throwing, and log the cause through
 * LogUtility.
 */
using System;
using System.Collections.Generic;
using MSInterop = Bentley.Interop.MicroStationDGN;
using MSComApi = Bentley.MstnPlatformNET.InteropServices;

using MSDGN = Bentley.DgnPlatformNET;
using MSWnd = Bentley.Windowing;
using MSGeom = Bentley.GeometryNET;
using IO = System.IO;
using System.Windows;
using Dgn = Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;


namespace Common
{
    public static class LevelUtility
    {
        public static void DumpAllLevels()
        {
            // The using block disposes the active file's level cache once its names have been
            // posted.
            using (MSDGN.FileLevelCache file_levels = Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile().GetLevelCache())
            {
                uint level_count = file_levels.GetLevelCount();
                // Passing true also counts levels that come from attached DgnLibs, so the second
                // number covers more than the file's own levels.
                uint level_count_including_dgn_libs = file_levels.GetLevelCount(true);
                Bentley.MstnPlatformNET.MessageCenter.Instance.StatusMessage = string.Format("Levels in file: {0}, levels including dgnlibs: {1}.", level_count, level_count_including_dgn_libs);

                // Each level name is posted as its own status message, one after another.
                foreach (MSDGN.LevelHandle lh in file_levels.GetHandles())
                {
                    Bentley.MstnPlatformNET.MessageCenter.Instance.StatusMessage = lh.Name;
                }
            }

            // get only dgnlib levels
            foreach (MSDGN.DgnFile dlib in new MSDGN.DgnLibIterator(Bentley.MstnPlatformNET.DgnLibSelector.ElementStyles))
            {
                // Each ElementStyles DgnLib has its own level cache, which is disposed after its
                // names are posted.
                using (MSDGN.FileLevelCache flc = dlib.GetLevelCache())
                {
                    Bentley.MstnPlatformNET.MessageCenter.Instance.StatusMessage = string.Format("DgnLib name: {0}.", IO.Path.GetFileName(dlib.GetFileName()));

                    foreach (MSDGN.LevelHandle lh in flc.GetHandles())
                    {
                        Bentley.MstnPlatformNET.MessageCenter.Instance.StatusMessage = lh.Name;
                    }
                }
            }
        }
        public static MSDGN.DgnFile GetActiveDgnFile()
        {
            return Bentley.MstnPlatformNET.Session.Instance.GetActiveDgnFile();
        }
        /// <summary>
        /// Returns false for an attachment whose referenced file is missing, and true otherwise.
        /// </summary>
        private static bool DgnAttachmentFilter(MSDGN.DgnAttachment attachment)
        {
            if (attachment.IsMissingFile)
                return false;

            return true;
        }
        public static MSDGN.LevelId GetLevelByName(string levelName)
        {
            try
            {
                // A null or empty name falls back to the name of level number 0 in the active
                // design file, found through COM. The log line records the empty input before the
                // name is replaced.
                if (string.IsNullOrEmpty(levelName))
                {
                    LogUtility.Log("Function GetLevelByName:Level Name " + levelName + " could not be set.");
                    levelName = MSComApi.Utilities.ComApp.ActiveModelReference.DesignFile.Levels.FindByNumber(0).Name;
                }

                // The active file is searched first, and DgnLibs are searched only when that
                // lookup does not succeed.
                MSDGN.FileLevelCache file_levels = GetActiveDgnFile().GetLevelCache();
                MSDGN.LevelHandle lh = file_levels.GetLevelByName(levelName, true); //find HIDDEN levels also

                if (lh.Status == MSDGN.LevelCacheErrorCode.Success)
                    return lh.LevelId;

                // This search uses DgnLibs selected by DesignFilePurpose, not the ElementStyles
                // set used by DumpAllLevels and BuilldLayerList. The first library that holds the
                // name wins.
                foreach (var dgnattachment in new MSDGN.DgnLibIterator(Bentley.MstnPlatformNET.DgnLibSelector.DesignFilePurpose))
                {
                    using (MSDGN.FileLevelCache dlcache = dgnattachment.GetLevelCache())
                    {
                        lh = dlcache.GetLevelByName(levelName, true); //find HIDDEN levels also
                        if (lh.Status == MSDGN.LevelCacheErrorCode.Success)
                            return lh.LevelId;

                    }
                }

                // A value of -1 cast to LevelId means not found, so callers have to test for it.
                return (MSDGN.LevelId)(-1);
            }
            catch (Exception e)
            {
                // Any exception, including one from the level-0 fallback, is logged and reported
                // as -1.
                LogUtility.LogEx(e);
                return (MSDGN.LevelId)(-1);
            }
        }
        public static MSDGN.LevelId GetLevelByNameCOM(string levelName)
        {
            try
            {
                if (string.IsNullOrEmpty(levelName))
                {
                    LogUtility.Log("Function GetLevelByNameCOM:Level Name " + levelName + " could not be set.");
                    levelName = MSComApi.Utilities.ComApp.ActiveModelReference.DesignFile.Levels.FindByNumber(0).Name;
                }

                // Only the active design file's COM Levels collection is searched, with no
                // DgnLibs. Any exception from Find or from reading ID is logged, and -1 is
                // returned.
                return (MSDGN.LevelId)MSComApi.Utilities.ComApp.ActiveDesignFile.Levels.Find(levelName).ID;
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);
                return (MSDGN.LevelId)(-1);
            }
        }
        /// <summary>
        /// Adds every level name from the active file, and then from the ElementStyles DgnLibs, to
        /// layers in place. Names already present are skipped, including ones the caller put in.
        /// For example, layers [A] with file levels A and B gives [A, B].
        /// </summary>
        public static void BuilldLayerList(ref List<string> layers)
        {
            MSDGN.LevelHandleEnumerator e;

            e = (MSDGN.LevelHandleEnumerator)GetActiveDgnFile().GetLevelCache().GetHandles().GetEnumerator();

            while (e.MoveNext())
            {
                MSDGN.LevelHandle lh = e.Current;

                // Find with Equals is an exact, case-sensitive match, so two names that differ
                // only in case are both kept.
                if (layers.Find(x => x.Equals(lh.Name)) == null)
                    layers.Add(lh.Name);
            }

            // Load library levels
            foreach (var dgnattachment in new MSDGN.DgnLibIterator(Bentley.MstnPlatformNET.DgnLibSelector.ElementStyles))
            {
                using (MSDGN.FileLevelCache dlcache = dgnattachment.GetLevelCache())//acquire the levels to add to the cell library
                {
                    e = (MSDGN.LevelHandleEnumerator)dlcache.GetHandles().GetEnumerator();

                    while (e.MoveNext())
                    {
                        MSDGN.LevelHandle lh = e.Current;

                        if (layers.Find(x => x.Equals(lh.Name)) == null)
                            layers.Add(lh.Name);
                    }
                }
            }
        }
    }
}
