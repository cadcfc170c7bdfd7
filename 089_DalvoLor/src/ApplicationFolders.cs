/*
 * Derives the program's folder and its Resources subfolder from AssemblyLocation, which must be
 * set first; both are recomputed on each read.
 */
using Bentley.Interop;
using System.IO;

namespace DalvoLor
{
    public class ApplicationFolders
    {
        public ApplicationFolders()
        {
        }

        #region Properties
        public string AssemblyLocation { get; set; }
        public string AppResources
        {
            get { return (AppExecutable + @"\Resources"); }
        }
        public string AppExecutable
        {
            get { return Path.GetDirectoryName(AssemblyLocation); }
        }
        #endregion
    }

}
