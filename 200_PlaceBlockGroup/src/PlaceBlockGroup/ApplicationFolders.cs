using System.IO;

namespace PlaceBlockGroup
{
    /// <summary>
    /// Derives add-in folders from AssemblyLocation, which must be set to a file path first.
    /// </summary>
    public class ApplicationFolders
    {
        public ApplicationFolders()
        {

        }

        /// <summary>
        /// Gets or sets the assembly location.
        /// </summary>
        /// <value>
        /// The assembly location.
        /// </value>
        public string AssemblyLocation { get; set; }

        /// <summary>
        /// Gets the application resources.
        /// </summary>
        /// <value>
        /// The application resources.
        /// </value>
        public string AppResources
        {
            get
            {
               return AppExecutable + @"\Resources";
            }
        }

        
        /// <summary>
        /// For example, "C:\Addins\PBG.dll" gives "C:\Addins", and AppResources then gives
        /// "C:\Addins\Resources".
        /// </summary>
        public string AppExecutable
        {
            get
            {

               return Path.GetDirectoryName(AssemblyLocation);                            
            }
        }

    }
}
