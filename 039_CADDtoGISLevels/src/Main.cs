/*
 * Defines data holders for the level export and registers the add-in; ErrorMessage records carry
 * per-sheet failures to the error grid.
 */
using Bentley.MstnPlatformNET;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace CADDtoGISLevels
{
    public class FileObject
    {
        private String fileName { get; set; }
        Dictionary<String, List<ModelObject>> models = new Dictionary<String, List<ModelObject>>();
    }
    public class ModelObject
    {
        private String modelName { get; set; }
        public List<String> levelNames = new List<String>();
    }
    /// <summary>
    /// One failed sheet: its composed file path, the requested model name and the exception
    /// message, shown as one grid row.
    /// </summary>
    public class ErrorMessage
    {
        public String fileName { get; set; }
        public String modelName { get; set; }
        public string message { get; set; }
    }

    class LevelInfo
    {
        public string fileName { get; set; }
        public string modelName { get; set; }
        public string levelName { get; set; }
    }


    /// <summary>
    /// MdlTaskID names the add-in task; Run does no work and returns 0.
    /// </summary>
    [AddInAttribute(MdlTaskID = "CADDtoGISLevels")]
    internal sealed class CADDtoGISAddin : Bentley.MstnPlatformNET.AddIn
    {
        protected override int Run(string[] commandLine)
        {

            return 0;
        }

        public CADDtoGISAddin(System.IntPtr mdlDescriptor)
            : base(mdlDescriptor)
        {

        }
    }
}
