using Bentley.Interop.MicroStationDGN;
using static Bentley.MstnPlatformNET.InteropServices.Utilities;

namespace CADDtoGISLevels
{
    /// <summary>
    /// The COM way of the level scan for one file and model.
    /// </summary>
    public static class COMMethod
    {
        /// <summary>
        /// Makes the file active (read-only, when it is not already), activates the named model and writes its level
        /// CSV into the file's folder.
        /// </summary>
        public static void COMway(string fileName, string modelName)
        {
            if (ComApp.ActiveDesignFile.FullName != fileName)
                ComApp.OpenDesignFile(fileName, true, MsdV7Action.msdV7ActionReadOnly);
            foreach (ModelReference modelRef in ComApp.ActiveDesignFile.Models)
            {
                if (modelRef.Name.ToLower() == modelName.ToLower())
                {
                    modelRef.Activate();
                    KeyinCommands.ScanActiveModel(ComApp.ActiveDesignFile.FullName.Replace(ComApp.ActiveDesignFile.Name, ""));
                    return;
                }
            }
        }
    }
}
