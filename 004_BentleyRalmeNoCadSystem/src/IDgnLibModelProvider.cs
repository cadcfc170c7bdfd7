using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Provider of application models loaded from dgn library files.
    /// </summary>

    public interface IDgnLibModelProvider : IDgnLibConfigProvider
        {
        /// <summary>
        /// Provide a file name and a model name to be loaded from that file.
        /// This method will be invoked when the MicroStation object manages loads application models for a requestd file.
        /// </summary>
        /// <param name="objectSpace">the object space into which the files are loaded</param>
        /// <param name="fileName">the file name as configured in mstn.cfg (e.g. application.dgnlib.map)</param>
        /// <param name="modelName">the model name to be loaded from that file</param>
        /// <returns>false if no values are specified in mstn.cfg, true otherwise</returns>
        bool LoadApplicationModel(IObjectSpace objectSpace, string fileName, string modelName);
    }
}
