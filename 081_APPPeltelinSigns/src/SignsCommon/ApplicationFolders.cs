using System;

namespace SignsCommon 
{
     /// <summary>
     /// Callback signatures for reporting timings and writing messages.
     /// </summary>
     public delegate void LogElapsedTimeDelegate(string name, TimeSpan elapsed);
     public delegate void WriteLineDelegate(string message);
}

namespace SignsCommon
{
    /// <summary>
    /// The plug-in's own folder, where its data files (SettingsDefault.xml, Peltelin.Signs.xml, SettingsLabel.xml,
    /// Blocks.txt, Cells.txt) ship (written from its callers). The folder is
    /// the one of the assembly at AssemblyLocation, this assembly's unless a caller sets it.
    /// </summary>
    public class ApplicationFolders
    {
        public string AssemblyLocation { get; set; } = typeof(ApplicationFolders).Assembly.Location;

        public string AppExecutable => System.IO.Path.GetDirectoryName(AssemblyLocation);

        /// <summary>
        /// The full name of the file in the plug-in's folder, or empty text when it is not there (said in a
        /// message box when asked).
        /// </summary>
        public string SetFilePath(string fileName, bool showMessageBox)
        {
            string path = System.IO.Path.Combine(AppExecutable, fileName);
            if (System.IO.File.Exists(path))
            {
                return path;
            }
            if (showMessageBox)
            {
                System.Windows.Forms.MessageBox.Show("The file " + path + " was not found.", "Peltelin Signs");
            }
            return string.Empty;
        }
    }
}
