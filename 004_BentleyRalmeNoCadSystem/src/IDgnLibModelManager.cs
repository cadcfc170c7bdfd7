using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
    {
    /// <summary>
    /// Interface for DgnLibModelmanager
    /// </summary>
    public interface IDgnLibModelManager : IDgnLibConfigProvider
        {
        /// <summary>
        /// Loads specified ustation library model type into memory.
        /// If the files are already loaded, it may unload and reload the files if the loadType flags are different as permissions on the object space
        /// may change (but not for regular object space or propose object space).
        /// Can throw exceptions during the callback so stack should be checked up the caller if an exception should occur.
        /// </summary>
        /// <param name="forceLoading">if true files are forced into the object space even if they prohibit execution in the project</param>
        void LoadLibraryFiles(bool forceLoading);

        /// <summary> 
        /// Unloads the library files from memory
        /// </summary>
        void UnloadLibraryFiles();

        /// <summary>
        /// Returns true if the files are loaded
        /// </summary>
        bool IsLibraryFilesLoaded{get;}
        }
    }
