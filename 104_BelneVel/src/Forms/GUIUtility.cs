/*
 * Static helpers around the Windows Forms save, open and folder-browse dialogs. Each returns the
 * chosen path, or an empty string when the user cancels. A suggested starting location is applied
 * only when it exists on disk.
 */
using System;

using System.Windows.Forms;

using System.IO;

namespace BelneVel.Forms
{
    public static class GUIUtility
    {
        /// <summary>
        /// Save file dialog
        /// </summary>
        /// <param name="title"></param>
        /// <param name="initDirectory"></param>
        /// <param name="filter"></param>
        /// <param name="defaultExtension"></param>
        /// <returns></returns>
        public static string SaveFile(string title, string initDirectory, string filter, string defaultExtension)
        {
            var dlg = new System.Windows.Forms.SaveFileDialog();
            dlg.Title = title;
            dlg.DefaultExt = defaultExtension;
            dlg.Filter = filter;
            dlg.AddExtension = true;
            // The initial directory is set only when it is non-empty and exists; otherwise the
            // dialog chooses its own starting folder.
            if (!string.IsNullOrEmpty(initDirectory))
            {
                if (Directory.Exists(initDirectory))
                    dlg.InitialDirectory = initDirectory;
            }

            // Cancel or closing the dialog yields string.Empty rather than null, so callers test
            // for an empty result.
            DialogResult result = dlg.ShowDialog();
            if (result == DialogResult.OK)
                return dlg.FileName;

            return string.Empty;
        }

        /// <summary>
        /// Open file dialog
        /// </summary>
        /// <param name="title"></param>
        /// <param name="path"></param>
        /// <param name="filter"></param>
        /// <returns></returns>
        public static string OpenFile(string title, string path, string filter, bool multiSelect = false)
        {
            var dlg = new System.Windows.Forms.OpenFileDialog();
            dlg.Title = title;
            dlg.Multiselect = multiSelect;
            // The path may name either a file or a folder. For an existing file its folder is
            // used, so C:\data\plan.dwg opens in C:\data; a path that exists as neither is
            // ignored.
            if (!string.IsNullOrEmpty(path))
            {
                if (File.Exists(path))
                    dlg.InitialDirectory = Path.GetDirectoryName(path);
                else if (Directory.Exists(path))
                    dlg.InitialDirectory = path;
            }
            dlg.Filter = filter;
            // RestoreDirectory puts the process's current directory back after the dialog closes,
            // so browsing does not change relative-path resolution elsewhere.
            dlg.RestoreDirectory = true;
            if(dlg.ShowDialog() == DialogResult.OK)
            {
                // With multiSelect set, FileName holds only the first selected file; the others
                // are not returned.
                return dlg.FileName;
            }
            return string.Empty;
        }

        public static string BrowseLocalFolder()
        {
            try
            {
                var browserDialog = new FolderBrowserDialog();
                browserDialog.RootFolder = Environment.SpecialFolder.MyComputer;

                var result = browserDialog.ShowDialog();
                if (result != DialogResult.OK)
                    return string.Empty;

                var folder = browserDialog.SelectedPath;
                // A trailing backslash is appended so callers can concatenate a file name
                // directly: C:\Signs becomes C:\Signs\, while a drive root such as C:\ is left
                // unchanged.
                if (folder.Length > 0 && folder[folder.Length - 1] != '\\')
                    folder = folder + "\\";

                return folder;
            }
            catch (System.Exception e)
            {
                // Any exception is logged, and the method falls through to return an empty string,
                // as it does on cancel.
                Common.LogUtility.LogEx(e);
            }
            return string.Empty;
        }
    }
}
